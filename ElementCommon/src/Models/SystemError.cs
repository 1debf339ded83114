namespace Element.Common.Models
{
    public enum SystemError
    {
        ErrExecutingRequest                                             = -999977, //  "Error executing request"

        // Controller
        ErrControllerLoadFailed                                         = -999980, //  "Controller load failed"
        ErrControllerNotFound                                           = -999981, //  "Controller not found"
        ErrFaildToCreateCommunicationLayer                              = -999982, //  "Faild to create communication layer"
        ErrEstablisConnection                                           = -999983, //   "Error establish connection"

        // Protocol errors
        ErrProtocolStart                                                = -999984, //   "Protocol start error"
        ErrProtocolTimeout                                              = -999985, //   "Protocol timeout"
        ErrProtocolRange                                                = -999986, //   "Protocol range"
        ErrProtocolVersion                                              = -999987, //   "Protocol version error"
        ErrProtocolGeneral                                              = -999988, //   "Protocol general error"
        ErrProtocolEnd                                                  = -999989, //   "Protocol end"

        // Communication errors
        ErrComStart                                                     = -999990, //   "Communication start"
        ErrCommGeneral                                                  = -999991, //   "Communication general error"
        ErrCommPortNotDefined                                           = -999979, //   "Communication port not defined"
        ErrCommPortNotFound                                             = -999992, //   "Communication port not found"
        ErrCommPortClose                                                = -999993, //   "Communication port close"
        ErrCommBaudrate                                                 = -999994, //   "Communication baudrate error"
        ErrComEnd                                                       = -999995, //   "Communication end"

        // Tables metadata File
        ErrTablesMetadataFileNotFound                                   = -22, //   "Tables Metadata file not found"

        // data transmission / query errors
        ErrDataStart                                                    = -999996, //   "Data transmission start"
        ErrDataBlockFailed                                              = -999997, //   "Data block failed"
        ErrDataGeneral                                                  = -999998, //   "Data general error"

        // Program Error is the Error for the exception of the program
        ErrProgram                                                      = -999999, //   "Program error"
        ErrDataEnd                                                      = -1000000, //   "Data end"
        ErrNONE                                                         = 0,       //   "No Error"

        LoadProgressMessage                                             = -1,      //    "WaitForGeneralUI" for progress message during load.
    };
}
