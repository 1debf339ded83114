/*
 * Four system states, from IDLE at 0 through TABLE_READING at 3.
 */
namespace DalnoMex
{
    public enum SystemGeneralState
    {
        IDLE,
        SCANNING,
        MAIN_SCREEN,
        TABLE_READING
    }
}
