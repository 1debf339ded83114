using Element.Common.Models.Enums;
using System;

namespace Element.Common.Models
{
    /// <summary>
    /// System notification is relevant to hardcoded Menu items. do not confuse with Controller notification
    /// </summary>
    public class SystemNotification
    {
        /// <summary>
        /// Gets or sets the notification type.
        /// </summary>
        /// <value>The type of the notification.</value>
        public NotificationType NotificationType { get; set; }

        /// <summary>
        /// Gets or sets the err code.
        /// </summary>
        /// <value>The err code.</value>
        public SystemError ErrCode { get; set; }

        /// <summary>
        /// Gets or sets the notification message.
        /// </summary>
        /// <value>The notification message.</value>
        public String NotificationMessage { get; set; }
    }
}
