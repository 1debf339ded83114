namespace LorviNor.Contract
{
    public class clsOnlineLorviNorLogItem
    {
        public string SessionID { get; set; }
        public string GatewayCode { get; set; }
        public Enums.eUpgradeActionTypes ActionType { get; set; }
        public string Version { get; set; }
        public string InstalledVersion { get; set; }
        public string ConnectedFromCountry { get; set; }
    }
}
