/*
 * Scheduled task that starts an automatic data collection when the user's collect settings allow
 * it and enough time has passed since the last one.
 */
using System;
using DalraZo.Core;
using DalraZo.Contract;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.GatewayBL.Collect;

namespace DalraZo.GatewayBL.ScheduledTasks
{
    public class clstskCollect : IExecutableTask
    {
        #region IExecutableTask
        public DateTime LastExecuteDT { get; set; }

        public string TaskName { get => "Collect"; }
        //By Configuration -  gets from        clsMngStat_AppSettings.CollectIntervalsInSeconds
        public int TimerIntervalInSeconds { get => clsMngStat_AppSettings.CollectIntervalsInSeconds; }    

        public bool IsExecuting {get; set;}
        #endregion
        
        #region clstskCollectToServer public members
        public void Execute()
        {
            // GatewayData is null during an upgrade, and no new collection starts while one is
            // already running.
            if (!clsSvc_Collect.IsRunning  &&  clsMngStat_GatewayDB.GatewayData != null)//null on upgrade
            {
                if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsAutoCollect)
                {
                    int? intervalInMin = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IntervalInMin;
                    // Starts only when IsAutoCollect is on, IsAllowChangeData is off, and the
                    // elapsed minutes reach IntervalInMin; with a null interval the >= compare is
                    // already false. Example: last collect at 10:00 with an interval of 30, it
                    // skips at 10:29 and starts at 10:30.
                    if (((System.DateTime.Now).Subtract(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.LastTaskCollectDT).TotalMinutes >= intervalInMin)
                        && intervalInMin != null && !clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsAllowChangeData)
                    {
                        clsSvc_Collect.StartCollect();
                        // The timestamp is taken after StartCollect returns and becomes the base
                        // for the next interval check. Execute has no try/catch, so errors reach
                        // the caller.
                        clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.LastTaskCollectDT = DateTime.Now;
                    }

                }
            }
        }
        #endregion
    }
}
