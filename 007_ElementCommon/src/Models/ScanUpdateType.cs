namespace Element.Common.Models
{
    public enum ScanUpdateType
    {
        PING,                                                       //                  "Ping"
        ANALYZE,                                                    //                  "Analyze"
        LOAD_CONTROLLER_CONFIG,                                     //                  "Load Controller Config"
        LOAD_CONTROLLER_DATA,                                       //                  "Load Controller Data"
    }
}
