/*
 * Scheduled task that asks the server whether it sees this gateway's SignalR connection, and
 * reconnects when it does not. Execute runs only when the gateway has internet and web
 * communication is enabled. It sends the gateway's name, token and activation time. On a negative
 * answer it logs the active network adapters, then calls ReolveConnectGatewayToWeb.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using DalraZo.Core;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskGetServer_GatewayCommunicationStatus:IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Get Server SignalR Communication status of this Gateway"; }
        /// <summary>
        /// Reads from GatewayManagerObj, so the task needs a non-null manager even though Execute
        /// itself checks for null.
        /// </summary>
        public int TimerIntervalInSeconds { get => GatewayManagerObj.CheckGatewayCommunicationStatusIntervalInSeconds; }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }

        public clstskGetServer_GatewayCommunicationStatus(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            LastExecuteDT = System.DateTime.Now;
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public void Execute()
        {
            try
            {
                if (GatewayManagerObj != null && GatewayManagerObj.GatewayData.GatewayData_UserSettings.GatewayInternetConnection == eGateway_InternetConnection.Connected && !GatewayManagerObj.GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
                {
                    //call the server:
                    clsCommunicationStatus reqComStat = new clsCommunicationStatus();
                    reqComStat.GatewayName = GatewayManagerObj.GatewayData.GatewayData_UserSettings.GatewayName;
                    reqComStat.GatewayToken = GatewayManagerObj.GatewayData.GatewayData_UserSettings.GatewayToken;
                    reqComStat.ActivationDT = GatewayManagerObj.GatewayData.GatewayData_UserSettings.ActivationDT;
                    // The call returns the status object carrying the server's answer; a null
                    // result triggers nothing.
                    reqComStat = clsSvc_RNBL_Gateway.GetGatewayCommunicationStatus(reqComStat);
                    if (reqComStat != null && !reqComStat.Response_IsSignalRConnected)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToAllLogs("Unrecognized SignalR Connection At The Server, Reconnecting ...");
                        addNetworkProviderStateToLog();

                        //try reconnect 
                        GatewayManagerObj.ReolveConnectGatewayToWeb();
                    }
                }
            }
            catch (Exception err)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "clstskUpdateServerGatewayTimeGap.Execute()", eLogActionType.General);
            }
        }

        #endregion

        /// <summary>
        /// Logs one line listing every adapter whose status is Up: its name, its comma-joined
        /// default gateway addresses (printed under the label IP), and its IPv4 bytes received and
        /// sent. With no active adapters, the line ends right after the prefix.
        /// </summary>
        private void addNetworkProviderStateToLog()
        {
            List<NetworkInterface> lstActiveAdapters = NetworkInterface.GetAllNetworkInterfaces().Where(adapter => adapter.OperationalStatus == OperationalStatus.Up).ToList();
            string adaptersTxt = "";
            foreach (NetworkInterface adapter in lstActiveAdapters)
            {
                string gatewayAddresses = string.Join(",", adapter.GetIPProperties().GatewayAddresses.Select(gatewayAddress => gatewayAddress.Address.ToString()));
                adaptersTxt += string.Format("NetworkAdapter => Name: {0}, IP: {1}, BytesReceived: {2}, BytesSent: {3} ; ", adapter.Name, gatewayAddresses, adapter.GetIPv4Statistics().BytesReceived, adapter.GetIPv4Statistics().BytesSent);
            }
            clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToAllLogs("AllActiveNetworkProviders: " + adaptersTxt);
        }
    }
}
