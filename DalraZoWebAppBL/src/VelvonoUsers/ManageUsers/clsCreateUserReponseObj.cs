/*
 * Holds the outcome of creating a user as a response type plus a message, without an id.
 */
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public class clsCreateUserReponseObj
    {
        public eCreateUserResponseType CreateUserResponseType { get; set; }
        public string CreateUserResponseMessage { get; set; }
    }
}
