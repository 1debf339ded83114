/*
 * Counterpart of LockTableCallArguments with the same fields and constructor, identifying one menu
 * table on one house to release; TargetRoomNumber keeps its default of 0.
 */
namespace Velvono.Interfaces.Models
{
    public class UnlockTableCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int HouseNumber;
        public int MenuID;
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        public UnlockTableCallArguments(string RequestID, string TokenID, int HouseNumber, int MenuID, int ClientLanguageIndex)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.HouseNumber = HouseNumber;
            this.MenuID = MenuID;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
