/*
 * Scheduled task that has the gateway service update the server-gateway time gap, using the
 * manager passed to its constructor.
 */
using System;
using DalraZo.Contract;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskUpdateServerGatewayTimeGap:IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Update Server Gateway Time Gap"; }
        /// <summary>
        /// The interval is read from the manager on each access, so a null manager makes this
        /// property throw.
        /// </summary>
        public int TimerIntervalInSeconds { get => GatewayManagerObj.UpdateServerGatewayTimeGapIntervalInSeconds; }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }

        public clstskUpdateServerGatewayTimeGap(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            LastExecuteDT = System.DateTime.Now;
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public  void Execute()
        {
            try
            {
                clsSvc_RNBL_Gateway.UpdateServerGatewayTimeGap(GatewayManagerObj);
            }
            catch (Exception err)
            {
                // Errors are logged and not rethrown.
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "clstskUpdateServerGatewayTimeGap.Execute()", eLogActionType.General);
            }
        }
        #endregion
    }
}
