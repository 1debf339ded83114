/*
 * Scheduled task that asks the gateway manager to check for an available system upgrade, at an
 * interval set in hours.
 */
using System;
using DalraZo.Contract;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskCheckAvailableLorviNors: IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Check For Available Online System Upgrades For Commbox"; }
        /// <summary>
        /// Converts hours to seconds; for example, 24 hours gives 86,400.
        /// </summary>
        public int TimerIntervalInSeconds { get => clsMngStat_AppSettings.CheckAvailableLorviNorsIntervalInHours * 60 * 60; }
        
        /// <summary>
        /// Not set in the constructor, so it starts at DateTime.MinValue, unlike the other tasks
        /// here that set it to DateTime.Now.
        /// </summary>
        public DateTime LastExecuteDT { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }

        public bool IsExecuting { get; set; }

        public clstskCheckAvailableLorviNors(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public void Execute()
        {
            try
            {
                GatewayManagerObj.CheckNewVersionAvailable();
            }
            catch (Exception err)
            {
                // Failures are logged and not rethrown.
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "clstskCheckAvailableLorviNors.Execute()", eLogActionType.General);
            }
        }
        #endregion
    }
}
