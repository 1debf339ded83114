using System;
using CommunicatorIICommon;
using Quartz;

namespace CommunicatorII
{
    /// <summary>
    /// Runs each job once at a time; RepeatableJobListener schedules its next run when it has run.
    /// </summary>
    public class ScheduleManager
    {
        private readonly IScheduler _scheduler;

        public ScheduleManager(IScheduler scheduler)
        {
            _scheduler = scheduler;
        }

        public void ScheduleAccurateOneTimeJob<T>(DateTimeOffset time) where T : IJob
        {
            IJobDetail job = JobBuilder.Create<T>().WithIdentity(typeof(T).Name + "$" + Guid.NewGuid()).Build();
            ITrigger trigger = TriggerBuilder.Create().StartAt(time).Build();
            _scheduler.ScheduleJob(job, trigger);
        }

        public void ScheduleOneTimeJob<T>(TimeSpan delay) where T : IJob
        {
            ScheduleAccurateOneTimeJob<T>(DateTimeOffset.UtcNow + delay);
        }

        public void ScheduleOneTimeJob<T>() where T : IJob
        {
            ScheduleOneTimeJob<T>(TimeSpan.Zero);
        }

        public void Start()
        {
            _scheduler.Start();
        }
    }

    /// <summary>How often the status job runs: the configured minutes.</summary>
    public static class TimeStamp
    {
        public static TimeSpan StatusJobSpan => TimeSpan.FromMinutes(Math.Max(1, ObjectFactory.Container.StatusJobFrequencyMinutes));
    }
}
