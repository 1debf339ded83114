/*
 * Carries one warning text string, the payload handed to warning-display callbacks.
 */
namespace Velvono.Interfaces.Models
{
    public class clsWarningStatus
    {
        public string WarningMsg;
    }
}
