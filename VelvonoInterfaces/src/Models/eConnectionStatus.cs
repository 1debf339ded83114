/*
 * Connection states with implicit values, Offline at zero being the default.
 */
namespace Velvono.Interfaces.Models
{
    public enum eConnectionStatus
    {
        Offline,
        Connected,
        Disconnected,
        Unknown

    }
}
