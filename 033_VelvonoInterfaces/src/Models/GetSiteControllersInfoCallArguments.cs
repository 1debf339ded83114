namespace Velvono.Interfaces.Models
{
    public class GetSiteControllersInfoCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int ClientLanguageIndex;
        public GetControllersSiteInfoCallback ResponseCallback;

        public GetSiteControllersInfoCallArguments(string RequestID, string TokenID,
                                int ClientLanguageIndex, GetControllersSiteInfoCallback ResponseCallback)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallback = ResponseCallback;
        }
    }
}
