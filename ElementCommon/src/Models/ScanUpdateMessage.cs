namespace Element.Common.Models
{
    public enum ScanUpdateMessage
    {
        NONE,                                                           //         =   "",

        // Ping
        UNABLE_TO_READ_CONTROLLER_VERSION,                              //         =   "Unable To Read Controller Version",
        CONTROLLER_VERSION_IS_NOT_SUPPORTED,                            //         =   "Controller Version Is Not Supported"


        // Analyze
        LOADING_PASSWORD_FAILED,                                        //          =   "Loading Password Faild",
        LOADING_CONTROLLERS_CONFIG_FAILED_ON_SUCCEDED,                  //         =   "Loading Controller’s Config Failed On Succeded",
        LOADING_CONTROLLERS_CONFIG_FAILED_ON_DONE,                      //         =   "Loading Controller’s Config Failed On Done",
        CONTROLLER_OF_TYPE_IS_NOT_SUPPORTED,                            //         =   "Controller Of Type ‘%s’ Is Not Supported",
        LOADING,                                                        //         =   "Loading...",

        // Load Download Configuration
        LOADING_CONTROLLER_DATA_FAILED,                                 //          =   "Loading Controller Data Failed",
        CONTROLLER_NOT_FOUND,                                           //         =   "Controller not found",
        TIMEOUT,                                                        //         =   "Time Out"

        // the same messages under the names the engine uses
        Success = NONE,
        CostumeMessage = NONE,
        Searching = LOADING,
        InitializeNetscan = LOADING,
        Failed = CONTROLLER_NOT_FOUND,
        Timeout = TIMEOUT,
    }
}
