using System;
using System.Collections.Concurrent;
using System.Threading.Tasks;
using DalraZo.Helpers.Logger;

namespace DalraZo.Helpers.ScheduledTasks
{
    /// <summary>
    /// Runs the added tasks on a timer: each tick, every task whose own interval has passed since it last ran
    /// (and that is not running yet) is executed on the thread pool. A task's exception goes to OnException and the log.
    /// </summary>
    public class clsManager_ScheduledTasks
    {
        private readonly ConcurrentDictionary<IExecutableTask, bool> _tasks = new ConcurrentDictionary<IExecutableTask, bool>();
        private readonly System.Timers.Timer _timer;
        private readonly clsHelperMngBase_Log _logManagerObj;

        public event TaskExceptionHandler OnException;

        public clsManager_ScheduledTasks(int prmIntervalInSeconds, clsHelperMngBase_Log prmLogManagerObj)
        {
            _logManagerObj = prmLogManagerObj;
            _timer = new System.Timers.Timer(Math.Max(1, prmIntervalInSeconds) * 1000);
            _timer.Elapsed += (sender, e) => ExecuteDueTasks();
        }

        public void Add(IExecutableTask prmTask)
        {
            _tasks.TryAdd(prmTask, true);
        }

        /// <summary>Starts the timer; with prmIsExecuteDueTasksNow the tasks that are due run at once too.</summary>
        public void Start(bool prmIsExecuteDueTasksNow = true)
        {
            _timer.Start();
            if (prmIsExecuteDueTasksNow)
            {
                ExecuteDueTasks();
            }
        }

        public void Stop()
        {
            _timer.Stop();
        }

        public void ExecuteDueTasks()
        {
            foreach (var task in _tasks.Keys)
            {
                lock (task)
                {
                    if (task.IsExecuting || (DateTime.Now - task.LastExecuteDT).TotalSeconds < task.TimerIntervalInSeconds)
                    {
                        continue;
                    }
                    task.IsExecuting = true;
                }
                Task.Factory.StartNew(() => execute(task));
            }
        }

        private void execute(IExecutableTask prmTask)
        {
            try
            {
                prmTask.Execute();
            }
            catch (Exception ex)
            {
                if (_logManagerObj != null)
                {
                    _logManagerObj.AddExceptionMessageToLog(ex, "Scheduled task: " + prmTask.TaskName);
                }
                if (OnException != null)
                {
                    OnException(prmTask, ex);
                }
            }
            finally
            {
                prmTask.LastExecuteDT = DateTime.Now;
                prmTask.IsExecuting = false;
            }
        }
    }
}
