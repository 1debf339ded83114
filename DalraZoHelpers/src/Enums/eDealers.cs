namespace DalraZo.Helpers.Enums
{
    /// <summary>The dealer a gateway was sold by (clsGatewayInfo.Dealer); the callers name no dealer.</summary>
    public enum eDealers
    {
    }
}
