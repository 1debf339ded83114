/*
 * Contract for a named unit of work with an interval in seconds, a writable last-execution time
 * and an Execute call, plus a callback type that receives the failing task and its exception.
 */
using System;

namespace LorviNor.Helpers.ScheduledTasks
{
    public interface IExecutableTask
    {
        string TaskName { get; }
        int TimerIntervalInSeconds { get; }
        DateTime LastExecuteDT { get; set; }
        void Execute();
    }

    public delegate void TaskExceptionHandler(IExecutableTask prmTask, System.Exception prmException);
}
