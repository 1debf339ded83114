namespace CommunicatorII.LineModem
{
    /// <summary>The line modem's state as the power board reports it (property "modemstatus").</summary>
    public enum ModemStatus
    {
        L_MDM_NONE = 0,
        L_MDM_READY = 1,
        L_MDM_DIALING = 2,
        L_MDM_WAITING_ANSWER = 3,
        L_MDM_DIAL_CONNECT = 4,
        L_MDM_INCOMMING_CALL = 5,
        L_MDM_ERROR = 6,
        L_MDM_IN_TEST = 7
    }
}
