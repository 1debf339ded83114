/*
 * Site-wide request with no house or room target: it carries only the request and token
 * identifiers, the client language, and the callback through which
 * IRNBLEngine.GetSiteControllersInfo delivers its result.
 */
namespace Velvono.Interfaces.Models
{
    public class GetSiteControllersInfoCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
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
