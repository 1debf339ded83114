/*
 * Four connection states, numbered 0 to 3 in listed order.
 */
namespace Element.Common.Models
{
    public enum ConnectionStatus
    {
        Offline,
        Connected,
        Disconnected,
        Unknown
    }
}
