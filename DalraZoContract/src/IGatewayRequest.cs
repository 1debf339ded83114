namespace DalraZo.Contract
{
    /// <summary>What gateway requests and responses share: the metadata of the request.</summary>
    public interface IGatewayRequest
    {
        clsGatewayRequestMetadata GatewayRequestMetadata { get; set; }
    }
}
