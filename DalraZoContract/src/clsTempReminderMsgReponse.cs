/*
 * Reply carrying the temperature reminder status of one house and room.
 */
using Velvono.Interfaces.Models;

namespace DalraZo.Contract
{
    public class clsTempReminderMsgReponse
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public clsTempReminderStatus TempReminderStatus { set; get; }
    }
}
