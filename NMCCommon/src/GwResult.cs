using System.Linq;

namespace NMCCommon
{
    public enum GwResult
    {
        GW_Ok = 0,
        GW_EXCEPTION,        // while processing request
        GW_TIMEOUT,         // waiting for command reult
        GW_TRANSFER_ERROR,  // error transfering the command or state to the world
        GW_INVALID_DEVICE,  // invalid device id
        GW_INVALID_HANDLE,  
        GW_NOT_CONNECTED,   // try to call API to a disconnected device
        GW_BAD_PARAM,       // one of the APIs has invalid parameter
        GW_BUSY,            // an other operation ongoing in this handle
        GW_FAIL,            // some error sending data to (or receiving it from) the device

        // The results named by the parser's request layer (CFControllerRequestBL) and the gateway folder wrapper (NETWrapper).
        GW_TimeOut = 10,
        GW_OutOfSequence,
        GW_NAK,
        GW_BadArg,
        GW_RequestStateError,
        GW_BusyTimeOut,
        GW_UnsupportedVersion,
        GW_BadResponse,
        DataMismatch,       // the answer's size differs from the size asked for
        WrapperInitFail,    // no answer came in time
        UI,                 // dumped without an $ERRnnn number
        Ok = GW_Ok,
        Fail = GW_FAIL
    };    

    public static class GwResultMethods  {
        public static bool Ok(this GwResult result) {
            return (result == GwResult.GW_Ok);
        }
    }
}
