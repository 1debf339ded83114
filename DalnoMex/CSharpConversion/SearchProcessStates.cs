/*
 * Five search process states, from IDLE at 0 through WAIT_FOR_CONTROLLERS_TO_LOAD at 4.
 */
namespace DalnoMex
{
    public enum SearchProcessStates
    {
        IDLE,
        START,         
        PING_CONTROLLERS_PROCESS,
        OFFLINE_SIMULATE_CONTROLLERS,
        WAIT_FOR_CONTROLLERS_TO_LOAD,
    }
}
