/*
 * Asks for the current status of one house's controller; the result reaches the caller through
 * ResponseCallBack or the engine's events, because IRNBLEngine.GetControllerStatus returns void.
 */
namespace Velvono.Interfaces.Models
{
    public class GetControllerStatusCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public GetControllerStatusCallback ResponseCallBack;

        public GetControllerStatusCallArguments(string RequestID, string TokenID, int TargetHouseNumber, int ClientLanguageIndex,
                GetControllerStatusCallback ResponseCallBack)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallBack = ResponseCallBack;
        }
    }
}
