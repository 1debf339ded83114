/*
 * Names eleven reconnect states numbered 0 to 10, with RECONNECT_SUCCEED at 8 and RECONNECT_FAILED
 * at 9 just before DONE.
 */
namespace DalnoMex
{
    public enum ReconnectStates
    {
        IDLE,
        IN_PROCESS,      
        PING,  
        GET_VERSION,  
        CHECK_PASSWORD,  
        ASK_PASSWORD_FROM_USER,  
        GET_RECEIVE_ONCE_DATA,  
        RELOAD_CONTROLLER_DATA,  
        RECONNECT_SUCCEED,  
        RECONNECT_FAILED,  
        DONE
    }
}
