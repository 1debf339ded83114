/*
 * Assembly-internal event codes with explicit, gapped values; FULL_HOUSE takes 175, one past
 * EMPTY_HOUSE, and the gaps name nothing.
 */
namespace Element.Common.Models
{
    enum HistoryEvent
    {
        UNKNOW_EVENT,
        POWER_OFF,
        POWER_ON,
        COLD_START,
        RESET_ALARM = 6,
        SYSTEM_EVENT = 8,
        TABLE_UPDATE = 13,
        LOAD_SETTINGS = 15,
        CHANGE_SWITCH = 61,
        NEW_GROUP = 171,
        EMPTY_HOUSE = 174,
        FULL_HOUSE,
    }
}
