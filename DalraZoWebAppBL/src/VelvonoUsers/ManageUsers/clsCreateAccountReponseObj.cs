/*
 * Holds the outcome of creating an account: the new account's id, a response type and a message.
 */
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public class clsCreateAccountReponseObj
    {
        public int CreatedAccountID { get; set; }
        public eCreateAccountResponseType CreateAccountResponseType { get; set; }
        public string CreateAccountResponseMessage { get; set; }
    }
}
