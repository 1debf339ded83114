using System;
using System.Threading;
using DalraZo.Helpers.ScheduledTasks;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class ScheduledTasksTests
    {
        private class clsTask : IExecutableTask
        {
            public int Runs;
            public bool IsFailing;
            public string TaskName { get { return "test task"; } }
            public int TimerIntervalInSeconds { get; set; }
            public DateTime LastExecuteDT { get; set; }
            public bool IsExecuting { get; set; }

            public void Execute()
            {
                Interlocked.Increment(ref Runs);
                if (IsFailing)
                {
                    throw new InvalidOperationException("task failed");
                }
            }
        }

        private static void waitFor(Func<bool> prmCondition)
        {
            for (int i = 0; i < 100 && !prmCondition(); i++)
            {
                Thread.Sleep(50);
            }
        }

        [Fact]
        public void DueTasksRunAndTheirExceptionsAreReported()
        {
            var due = new clsTask { TimerIntervalInSeconds = 60, LastExecuteDT = DateTime.Now.AddMinutes(-2) };
            var notDue = new clsTask { TimerIntervalInSeconds = 60, LastExecuteDT = DateTime.Now };
            var failing = new clsTask { TimerIntervalInSeconds = 1, LastExecuteDT = DateTime.MinValue, IsFailing = true };
            Exception reported = null;
            var manager = new clsManager_ScheduledTasks(3600, null);
            manager.OnException += (task, ex) => reported = ex;
            manager.Add(due);
            manager.Add(notDue);
            manager.Add(failing);

            manager.Start();
            waitFor(() => reported != null && due.Runs == 1 && !due.IsExecuting);
            manager.Stop();

            Assert.Equal(1, due.Runs);
            Assert.True(due.LastExecuteDT > DateTime.Now.AddMinutes(-1));
            Assert.Equal(0, notDue.Runs);
            Assert.Equal("task failed", reported.Message);
            Assert.False(failing.IsExecuting);
        }
    }
}
