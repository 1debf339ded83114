/*
 * Generic response envelope with the same metadata type and interface as the request class, an
 * error object and a results object whose type is set by TResults.
 */
using DalraZo.Helpers.Services;

namespace DalraZo.Contract
{
    public class clsGatewayResponse<TResults> : IGatewayRequest
    {
        public clsGatewayRequestMetadata GatewayRequestMetadata { get; set; }

        public clsResponseError ErrorObj { get; set; }
        public TResults ResultsObj { get; set; }
    }
}
