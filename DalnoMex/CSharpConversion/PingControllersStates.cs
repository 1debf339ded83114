/*
 * Names seven ping process states, numbered 0 to 6 from IDLE to DONE.
 */
namespace DalnoMex
{
    public enum PingControllersStates
    {
        IDLE,      
        START,   
        SET_NEXT_CONTROLER_PING_TARGET,  
        PING_CONTROLLER,  
        PING_CONTROLLER_OK,
        PING_CONTROLLER_FAILED,
        DONE,
    }
}
