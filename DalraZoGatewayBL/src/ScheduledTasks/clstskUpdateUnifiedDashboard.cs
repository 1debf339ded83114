/*
 * Scheduled task that updates the unified dashboard through the gateway manager, at an interval
 * the manager supplies.
 */
using System;
using DalraZo.Contract;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskUpdateUnifiedDashboard:IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Update Unified Dashboard"; }
        /// <summary>
        /// Reads from the manager whenever the property is read, so GatewayManagerObj must be set
        /// first.
        /// </summary>
        public int TimerIntervalInSeconds { get => GatewayManagerObj.UnifiedDashboardSyncIntervalInSeconds; }
        public DateTime LastExecuteDT { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }
        public bool IsExecuting { get; set; }

        public clstskUpdateUnifiedDashboard(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            LastExecuteDT = System.DateTime.Now;
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public void Execute()
        {
            try
            {
                GatewayManagerObj.UpdateUnifiedDashboard_ScheduledTask();
            }
            catch (Exception err)
            {
                // Errors are logged and not rethrown.
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "clstskUpdateUnifiedDashboard.Execute()", eLogActionType.General);
            }
        }
        #endregion
    }
}
