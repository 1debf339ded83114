namespace Velvono.Interfaces.Models
{
    public enum eScanUpdateMessage
    {
        NONE = 0,
        UNABLE_TO_READ_CONTROLLER_VERSION, //PingProcessFail
        CONTROLLER_VERSION_IS_NOT_SUPPORTED, //PingProcessDone - UnSupportVersion
        LOADING_PASSWORD_FAILED, //PingProcessDone - GettingPasswordFailed
        LOADING_CONTROLLERS_CONFIG_FAILED_ON_SUCCEDED , // eScanUpdateType.ANALYZE (After OnSuccess)
        LOADING_CONTROLLERS_CONFIG_FAILED_ON_DONE, //// eScanUpdateType.ANALYZE (After OnDone->FlushAll Success)
        CONTROLLER_OF_TYPE_IS_NOT_SUPPORTED, // eScanUpdateType.ANALYZE (OnFail)
        LOADING,
        LOADING_CONTROLLER_DATA_FAILED,
        CONTROLLER_NOT_FOUND,
        TIMEOUT 
    }
}
