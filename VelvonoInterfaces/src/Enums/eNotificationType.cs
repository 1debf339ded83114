/*
 * Notification kinds with fixed values: message, error and warning at zero to two, then system
 * signals from three to seven.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eNotificationType
    {
        NT_Message  = 0,
        NT_Error    = 1,
        NT_Warning      = 2,
        ColdStart       = 3,
        DisconnectionComplete = 4,
        KeepAliveSignal = 5,
        ItemReset = 6,
        ResetAll = 7
    }
}
