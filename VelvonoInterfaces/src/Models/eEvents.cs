/*
 * Event names numbered implicitly from OnDataReady at zero to OnUnitsChanged at fourteen, so
 * inserting a member mid-list would renumber every event after it.
 */
namespace Velvono.Interfaces.Models
{
    public enum eEvents
    {
        OnDataReady = 0,
        OnSystemStateChanged, 
        OnTouchReady,
        OnAlarmChanged,
        OnMenuChange,
        OnControllerLockChanged,
        OnSystemNotification,
        OnScanProgress,
        OnSiteControllersReady,
        OnHousesFound,
        OnTempReminderMsgShow,
        OnSwitchesChanged,
        OnSystemLockedOK,
        OnSystemUnLockedOK,
        OnUnitsChanged
    }
}
