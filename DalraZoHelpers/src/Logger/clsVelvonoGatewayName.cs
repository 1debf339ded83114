/*
 * Plain data holder pairing a gateway's name and alias with its SignalR connection id; nothing
 * validates them.
 */
using System.Net.NetworkInformation;
using DalraZo.Helpers.Data;


namespace DalraZo.Helpers.Logger
{
    public class clsVelvonoGatewayName
    {
        public string GatewaySignalRConnectionId { get; set; }
        public string GatewayName { get; set; }
        public string GatewayAliasName { get; set; }
    }
}
