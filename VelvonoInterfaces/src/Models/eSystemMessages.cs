/*
 * System message kinds with fixed values from one to five; no member is zero.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSystemMessages
    {
        msgControllerFound = 1,
        msgControllerInfo = 2,
        msgSaveDataSucceded =3,
        msgGeneralMessage =4,
        msgControllersFoundDone = 5
    }

}
