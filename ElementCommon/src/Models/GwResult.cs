namespace Element.Common.Models
{
    public enum GwResult
    {
        GW_Ok,					// 0 no error
        GW_EXCEPTION,			// 1 slave exception
        GW_TIMEOUT,				// 2 slave not answering
        GW_TRANSFER_ERROR,		// 3 transfer malfunction
        GW_INVALID_DEVICE,		// 4 invalid device id
        GW_INVALID_HANDLE,		// 5 invalid handle. slot is empty.
        GW_NOT_CONNECTED,		// 6 device is disconnected
        GW_BAD_PARAM,			// 7 bad argument was passed
        GW_BUSY,				// 8 resource is busy
        GW_FAIL,				// 9 one or more controls in operation sequence had failed
        // The results the engine names for a request's outcome.
        SUCCESS,
        Timeout,
        Failed,
        CTRL,
        SocketError,
        InvalidParameter,
        NotAvailable,
    }
}
