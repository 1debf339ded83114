/*
 * Names preference sections. All is -1, outside the 0-based run, which starts at COMM_ALL 0 and
 * ends at GENERAL_DEBUG 11.
 */
namespace DalnoMex
{
    public enum Preferences_Parts
    {
        All = -1,
        COMM_ALL = 0,
        COMM_COMMON,
        COMM_LOCAL,
        COMM_MODEM,
        COMM_INTERNET,
        GENERAL_ALL,
        GENERAL_ALL_SYSTEM,
        GENERAL_MAINSCREEN,
        GENERAL_HISTORY,
        GENERAL_COMMUNICATOR,
        GENERAL_SEARCH,
        GENERAL_DEBUG
    }
}
