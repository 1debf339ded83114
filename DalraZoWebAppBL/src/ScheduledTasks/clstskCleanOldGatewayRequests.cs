/*
 * A scheduled task that asks the shared web gateway-requests manager to clean out old gateway
 * requests. Its run interval comes from application settings, and any exception is logged and not
 * rethrown, so a failed run does not reach the task runner.
 */
using System;
using DalraZo.Contract;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers;
using DalraZo.Helpers.ScheduledTasks;
namespace DalraZo.WebAppBL.ScheduledTasks
{
    public class clstskCleanOldGatewayRequests : IExecutableTask
    {
        public String TaskName { get { return "Clean Old Gateway Requests"; } }
        /// <summary>
        /// Read from settings on every access, so a changed setting applies the next time the
        /// interval is queried.
        /// </summary>
        public int TimerIntervalInSeconds{ get { return clsMngStat_AppSettings.CleanOldGatewayRequestsIntervalInSeconds; } }
        public DateTime LastExecuteDT { get; set; }
        public Boolean IsExecuting { get; set; }
        public clsGatewayConnections GatewayObj { get; set; }
        
        public void Execute()
        {
            #region Code

            try
            {
                clsMngIns_GatewaysRequests_Web.Instace.CleanOldGatewayRequests();
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "clstskCleanOldGatewayRequests.Execute()", eLogActionType.Exception);
            }

            #endregion
        }
    }
}
