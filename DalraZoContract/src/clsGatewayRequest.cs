/*
 * Generic request envelope that combines gateway metadata, a method name and a parameters object
 * whose type is set by TParams.
 */
namespace DalraZo.Contract
{
    public class clsGatewayRequest<TParams> : IGatewayRequest
    {
        public clsGatewayRequestMetadata GatewayRequestMetadata { get; set; }

        public string MethodName { get; set; }
        public TParams ParamsObj { get; set; }
    }
}
