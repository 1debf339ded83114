/*
 * Names one house controller to lock for a client; TargetRoomNumber is not a constructor parameter
 * and stays 0 unless assigned afterward.
 */
namespace Velvono.Interfaces.Models
{
    public class LockControllerCallArguments
    {
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;

        public LockControllerCallArguments(string TokenID, int TargetHouseNumber, int ClientLanguageIndex)
        {
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
