/*
 * Connection state as an unsigned code: 0 disconnected, 1 connected.
 */
namespace Element.Common.Models
{
    public enum HouseConnectionStatus : uint
    {
        Disconnected = 0,
        Connected = 1
    }
}
