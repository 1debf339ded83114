/*
 * Lists fifteen main screen states numbered 0 to 14 from IDLE. Because the numbers follow
 * declaration order, inserting a member shifts every later value.
 */
namespace DalnoMex
{
    public enum MainScreenStatus
    {
        IDLE,      
        RUNNING,    
        DONE_OK,    
        DONE_FAILED,    
        TRY_RECONNECT_CONTROLLERS,   
        RECONNECTING,  
        FREEZE,  
        START_READ_ALARMS,  
        READING_ALARMS,  
        READ_ALARMS_DONE,  
        NETWORK_FAILURE,  
        COMMUNICATION_FAILURE,  
        SEARCH_CONTROLLERS,
        REQUEST_TO_DISCONNECT,
        REQUEST_TO_DISCONNECT_BY_USER
    };
}
