namespace DalraZo.Core
{
    public class clsGatewayServerNavigationUrl
    {
        public string RegionCode { get; set; }
        public string GatewayVersion { get; set; }
        public string UrlSuffix { get; set; }
    }
}
