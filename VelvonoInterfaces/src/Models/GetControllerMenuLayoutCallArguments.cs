/*
 * Requests the menu and layout of one house's controller; the answer comes through
 * ResponseCallback or the engine's events, because IRNBLEngine.GetControllerLayout returns void.
 */
namespace Velvono.Interfaces.Models
{
    public class GetControllerMenuLayoutCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int HouseNumber;
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public GetControllerMenuAndLayoutCallback ResponseCallback;

        public GetControllerMenuLayoutCallArguments(string RequestID, string TokenID, int HouseNumber,
            int ClientLanguageIndex, GetControllerMenuAndLayoutCallback ResponseCallback = null)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.HouseNumber = HouseNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallback = ResponseCallback;
        }
    }
}
