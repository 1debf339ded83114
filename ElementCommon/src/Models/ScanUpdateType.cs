namespace Element.Common.Models
{
    public enum ScanUpdateType
    {
        PING,                                                       //                  "Ping"
        ANALYZE,                                                    //                  "Analyze"
        LOAD_CONTROLLER_CONFIG,                                     //                  "Load Controller Config"
        LOAD_CONTROLLER_DATA,                                       //                  "Load Controller Data"
        // the steps under the names the engine reports them: the farm search, a house, a table
        Scan = PING,
        House = ANALYZE,
        Table = LOAD_CONTROLLER_DATA,
    }
}
