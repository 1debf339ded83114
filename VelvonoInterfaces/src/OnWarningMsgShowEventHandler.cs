/*
 * Sets the callback signature for showing a warning: it receives the sender, house and room
 * numbers, and the warning object.
 */
using Velvono.Interfaces.Models;

namespace Velvono.Interfaces
{
    public delegate void OnWarningMsgShowEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsWarningStatus WarningMsg);
}
