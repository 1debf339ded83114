/*
 * Watchdog task that forces a SignalR reconnect once the hub connection has stayed down longer
 * than a configured number of seconds since its last recorded error.
 */
using System;
using DalraZo.Contract;
using DalraZo.Helpers.ScheduledTasks;
using Microsoft.AspNet.SignalR.Client;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskSignalRConnectionWatchDog : IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Check SignalR connection and initialize it if the is an error for X Secconds"; }
        public int TimerIntervalInSeconds { get => clsMngStat_AppSettings.SignalRConnectionWatchDogIntervalInSeconds; }
        public DateTime LastExecuteDT { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }
        public bool IsExecuting { get; set; }

        public clstskSignalRConnectionWatchDog(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            LastExecuteDT = System.DateTime.Now;
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public void Execute()
        {
            try
            {
                // A threshold of zero or less turns the watchdog off.
                if(clsMngStat_AppSettings.SignalRConnectionWatchDogForceInitConnectionInSeconds > 0)
                {
                    // Acts only on an existing hub that is not connected and that has both
                    // connected once and recorded an error; DateTime.MinValue in either timestamp
                    // means that has not happened yet.
                    if(GatewayManagerObj.HubConnection != null && GatewayManagerObj.HubConnection.State != ConnectionState.Connected && GatewayManagerObj.LastSignalRConnectionSuccessfullDT != DateTime.MinValue && GatewayManagerObj.LastSignalRConnectionErrorDT != DateTime.MinValue)
                    {
                        double totalSecondsFromConnectionLost = DateTime.Now.Subtract(GatewayManagerObj.LastSignalRConnectionErrorDT).TotalSeconds;
                        // The comparison is strictly greater. With a threshold of 60 and the error
                        // at 12:00:00, a check at 12:00:45 waits and a check at 12:01:05
                        // reconnects.
                        if (totalSecondsFromConnectionLost > clsMngStat_AppSettings.SignalRConnectionWatchDogForceInitConnectionInSeconds)
                        {
                            string mgsTxt = string.Format("--- clstskSignalRConnectionWatchDog.ResetSignalR Communication");
                            clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(mgsTxt, eLogActionType.WatchDogAction, GatewayManagerObj.GatewayData, GatewayManagerObj.HubConnection.ConnectionId);
                            GatewayManagerObj.ReolveConnectGatewayToWeb();
                        }
                    }

                }
            }
            catch (Exception err)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "clstskSignalRConnectionWatchDog.Execute()", eLogActionType.General);
            }
        }
        #endregion
    }
}
