/*
 * Kinds of SignalR client that connect, with None at zero as default.
 */
namespace Velvono.Interfaces.Enums
{
     public enum eSignalRClientType
    {
        None = 0,
        Contorller_Browser = 1,
        Gatway_Server = 2,
        Gatway_Browser = 3,
        Web_Browser = 4
    }
}
