using System;
using DalraZo.Helpers.ScheduledTasks;

namespace DalraZo.WebSite.ScheduledTasks
{
    /// <summary>Every mode: keeps the newest log files (clsGlobals.ClearOldLogFiles), once a day.</summary>
    public class clstskClearOldLogFiles : IExecutableTask
    {
        public string TaskName { get { return "Clear Old Log Files"; } }
        public int TimerIntervalInSeconds { get { return 24 * 60 * 60; } }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }

        public void Execute()
        {
            clsGlobals.ClearOldLogFiles();
        }
    }
}
