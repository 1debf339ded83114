/*
 * Scheduled task that has the gateway manager update the controller status at an interval from app
 * settings.
 */
using System;
using DalraZo.Core;
using DalraZo.Contract;
using Velvono.Interfaces.Models;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskUpdateControllerStatus:IExecutableTask
    {
        #region IExecutableTask
        public string TaskName { get => "Update Controller Status In Gateway"; }
        public int TimerIntervalInSeconds { get => clsMngStat_AppSettings.UpdateControllerStatusIntervalInSeconds; }
        public DateTime LastExecuteDT { get; set; }
        public clsMngIns_WebServerRequests_Gateway GatewayManagerObj { get; set; }

        public bool IsExecuting { get; set; }

        public clstskUpdateControllerStatus(clsMngIns_WebServerRequests_Gateway prmGatewayManagerObj)
        {
            // The manager is stored for Execute; the interval comes from app settings, not from
            // the manager.
            LastExecuteDT = System.DateTime.Now;
            GatewayManagerObj = prmGatewayManagerObj;
        }
        public void Execute()
        {
            try
            {
                // Reports only an Online or Collecting controller; any other state skips the
                // update on this run.
                if(clsRNBLAPI_Gateway.ControllerStatus == eSystemStates.Online  || clsRNBLAPI_Gateway.ControllerStatus == eSystemStates.Collecting)
                {
                    GatewayManagerObj.UpdateControllerStatus_ScheduledTask();
                }
            }
            catch (Exception err)
            {
                // Errors are logged and not rethrown.
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err,"clstskUpdateControllerStatus.Execute()", eLogActionType.General);
            }
        }
        #endregion
    }
}
