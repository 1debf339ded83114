using System;
using DalraZo.Contract;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.WebSite.ScheduledTasks
{
    /// <summary>Web mode: a gateway whose SignalR connections are all gone while its info still says connected is set disconnected.</summary>
    public class clstskCheckDisconnectedGateways : IExecutableTask
    {
        public string TaskName { get { return "Check Disconnected Gateways"; } }
        public int TimerIntervalInSeconds { get { return clsMngStat_AppSettings.CheckGatewayCommunicationStatusIntervalInSeconds; } }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }

        public void Execute()
        {
            var gatewaysManager = clsMngIns_GatewaysRequests_Web.Instace;
            var lstGatewayConnections = gatewaysManager == null || gatewaysManager.WebDBObj == null ? null : gatewaysManager.WebDBObj.GetAllGatewayConnections();
            if (lstGatewayConnections == null)
            {
                return;
            }

            foreach (clsGatewayConnections gatewayConnection in lstGatewayConnections)
            {
                if (!gatewayConnection.IsConnected && gatewayConnection.CommandHelpers != null &&
                    gatewayConnection.CommandHelpers.GatewayInfo != null && gatewayConnection.CommandHelpers.GatewayInfo.IsConnected)
                {
                    gatewaysManager.SetGatewayDisconnected(gatewayConnection.CommandHelpers.GatewayInfo, null);
                }
            }
        }
    }
}
