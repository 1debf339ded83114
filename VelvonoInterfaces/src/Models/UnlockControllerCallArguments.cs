/*
 * Names one house controller to unlock and carries the requesting clsUser by reference;
 * TargetRoomNumber stays 0 because the constructor never sets it.
 */
namespace Velvono.Interfaces.Models
{
    public class UnlockControllerCallArguments
    {
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        public clsUser ClientUser;
        public UnlockControllerCallArguments(string TokenID, int TargetHouseNumber, int ClientLanguageIndex, clsUser ClientUser)
        {
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ClientUser = ClientUser;
        }
    }
}
