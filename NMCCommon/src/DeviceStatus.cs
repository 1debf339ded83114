/*
 * Device connection states; Unknown comes first, so it is the default value.
 */
namespace NMCCommon
{
    public enum DeviceStatus
    {
        Unknown,
        SetDisconnected,
        Disconnected,
        Connected,
        SetConnected
    }
}
