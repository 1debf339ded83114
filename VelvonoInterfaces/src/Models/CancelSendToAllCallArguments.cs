/*
 * Carries what is needed to cancel a send-to-all for one house; the constructor stores its
 * TargetHouseNumber parameter in HouseNumber and leaves TargetRoomNumber at 0.
 */
namespace Velvono.Interfaces.Models
{
    public class CancelSendToAllCallArguments
    {
        public string TokenID;
        public int HouseNumber;
        public int TargetRoomNumber = 0;
        public int MenuID;
        public int ClientLanguageIndex;

        public CancelSendToAllCallArguments(string TokenID, int TargetHouseNumber, int MenuID, int ClientLanguageIndex)
        {
            this.TokenID = TokenID;
            this.HouseNumber = TargetHouseNumber;
            this.MenuID = MenuID;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
