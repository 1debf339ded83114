/*
 * Kinds of request, all with implicit values from Search at zero to Cache at fourteen, so moving a
 * member changes the numbers of those after it.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eRequestKind
    {
        Search,
        SearchRange,
        Table,
        ControllerMenuLayout,
        ControllersMenuLayout,
        Save,
        SiteControllersInfo,
        StopSiren,
        LockController,
        UnlockController,
        ControllerStatus,
        SendToAll,
        SystemLocked,
        SystemUnLock,
        Cache
    }
}
