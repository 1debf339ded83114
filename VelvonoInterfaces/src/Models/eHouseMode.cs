/*
 * House modes: seven occupancy modes from zero to six, then SelectedMode pinned at 7, followed by
 * Automatic, Debugging and RemoteDebugging at 8 to 10.
 */
namespace Velvono.Interfaces.Models
{
    public enum eHouseMode
    {
        FULL_HOUSE = 0,
        FIRST_BROOD,
        SECOND_BROOD,
        THIRD_BROOD,
        EMPTY_HOUSE,
        FULL_ROOM,
        EMPTY_ROOM,
        SelectedMode = 7,
        Automatic,
        Debugging,
        RemoteDebugging
    }
}
