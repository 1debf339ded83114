/*
 * Contract for a timed task: a name, an interval in seconds, a settable last-run time and
 * executing flag, and Execute.
 */
using System;

namespace DalraZo.Helpers.ScheduledTasks
{
    public interface IExecutableTask
    {
        string TaskName { get; }
        int TimerIntervalInSeconds { get; }
        DateTime LastExecuteDT { get; set; }
        bool IsExecuting { get; set; }

        void Execute();
    }

    /// <summary>
    /// Handler type taking the task and the exception it raised.
    /// </summary>
    public delegate void TaskExceptionHandler(IExecutableTask prmTask, Exception prmException);
}
