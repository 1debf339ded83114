namespace Element.Common.Models
{
    /*Device status defines*/
    public enum DeviceStatus
    {
        DS_UNKNOWN,
        DS_SET_DISCONNECTED,
        DS_DISCONNECTED,
        DS_CONNECTED,
        DS_SET_CONNECTED, // in processing while connection state
        DS_MAX_STATUS,
        // the states under the names the converters and the scan use
        Offline = DS_DISCONNECTED,
        Weak = DS_SET_DISCONNECTED,
        Connected = DS_CONNECTED,
    }
}
