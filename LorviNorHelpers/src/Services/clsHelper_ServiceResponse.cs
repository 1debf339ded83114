// LorviNor copy of the DalraZo.Helpers class of the same name, as the updater's callers name it.
namespace LorviNor.Helpers.Services
{
    public class clsHelper_ServiceResponse<TReponse>
    {
        public TReponse reponseObj { get; set; }

        public clsResponseError ErrorObj { get; set; }
        
        [Newtonsoft.Json.JsonProperty] // set when a client reads the response back
        public string exceptionMessage { get; private set; }

        [Newtonsoft.Json.JsonProperty] // set when a client reads the response back
        public bool isInSession { get; private set; }

        [Newtonsoft.Json.JsonProperty] // set when a client reads the response back
        public bool isAuthorize { get; private set; }

        public bool isSucceed
        {
            get
            {
                return string.IsNullOrWhiteSpace(exceptionMessage) && isAuthorize && isInSession;
            }
        }

        private clsHelper_ServiceResponse()
        { }

        private clsHelper_ServiceResponse(TReponse prmReponseObj)
        {
            this.isInSession = true;
            this.isAuthorize = true;

            this.reponseObj = prmReponseObj;
            this.ErrorObj = new clsResponseError();
        }

        public class Factory
        {
            public clsHelper_ServiceResponse<TReponse> CreateResponse(TReponse prmResponse)
            {
                return new clsHelper_ServiceResponse<TReponse>(prmResponse);
            }

            public clsHelper_ServiceResponse<TReponse> CreateNotInSessionResponse(string prmMessage)
            {
                clsHelper_ServiceResponse<TReponse> returned = new clsHelper_ServiceResponse<TReponse>()
                {
                    isInSession = false,
                    isAuthorize = false,
                    exceptionMessage = prmMessage
                };

                return returned;
            }

            public clsHelper_ServiceResponse<TReponse> CreateNotAuthorizeResponse(string prmMessage)
            {
                clsHelper_ServiceResponse<TReponse> returned = new clsHelper_ServiceResponse<TReponse>()
                {
                    isInSession = true,
                    isAuthorize = false,
                    exceptionMessage = prmMessage
                };

                return returned;
            }

            public clsHelper_ServiceResponse<TReponse> CreateExceptionResponse(int prmErrorCode, string prmMessage)
            {
                clsHelper_ServiceResponse<TReponse> returned = new clsHelper_ServiceResponse<TReponse>()
                {
                    isInSession = true,
                    isAuthorize = true,

                    ErrorObj = new clsResponseError(prmErrorCode, prmMessage),
                    exceptionMessage = prmMessage
                };

                return returned;
            }
        }
    }
}
