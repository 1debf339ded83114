using Velvono.Interfaces.Enums;

namespace Velvono.Interfaces.Models
{
    public class clsSystemNotification
    {
        public eNotificationType NotificationType { get; set; } = eNotificationType.NT_Message;
        public eSystemError ErrCode { get; set; } = eSystemError.ErrNONE;
        public string NotificationMessage { get; set; } = string.Empty;
    }
}
