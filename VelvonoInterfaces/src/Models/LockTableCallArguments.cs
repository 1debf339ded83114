/*
 * Identifies one menu table on one house to lock, tagged with RequestID and TokenID. No callback
 * is attached, and TargetRoomNumber, declared last here, keeps its default of 0.
 */
namespace Velvono.Interfaces.Models
{
    public class LockTableCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int HouseNumber;
        public int MenuID;
        public int ClientLanguageIndex;
        public int TargetRoomNumber = 0;

        public LockTableCallArguments(string RequestID, string TokenID, int HouseNumber, int MenuID, int ClientLanguageIndex)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.HouseNumber = HouseNumber;
            this.MenuID = MenuID;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
