/*
 * Converts a system notification to clsSystemNotification. Notification type and error code are
 * cast by numeric value into the Velvono enums, and the message is copied. A null input yields an
 * empty clsSystemNotification.
 */
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class SystemNotificationInterfaceConverter : BaseConverter<SystemNotification, clsSystemNotification> {

        public override clsSystemNotification Convert(SystemNotification entityFrom) {
            if (entityFrom == null)
                return new clsSystemNotification();

         

            return new clsSystemNotification() {
                NotificationType = (Velvono.Interfaces.Enums.eNotificationType)entityFrom.NotificationType,
                ErrCode = (eSystemError)entityFrom.ErrCode,
                NotificationMessage = entityFrom.NotificationMessage
                
            };
        }
    }
}
