/*
 * Result codes of a login check, where zero means LoginOk.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eCheckLoginResultCode
    {
        LoginOk = 0,
        LoginFailed =1,
        GatewayNotActivated = 2,
    }
}
