/*
 * Notification kinds numbered 0 to 2: message, error, warning.
 */
namespace Element.Common.Models
{
    public enum NotificationType
    {
        NT_Message,
        NT_Error,
        NT_Warning
    }
}
