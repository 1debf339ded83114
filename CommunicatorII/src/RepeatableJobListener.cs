/*
 * Makes Quartz jobs repeat by chaining them: after each run, JobWasExecuted schedules the same job
 * type once more. Periodic jobs take their next time from the scheduled fire time plus their
 * period, so late runs do not add up. When that time has already passed, they use
 * ScheduleOneTimeJob with no argument instead of an exact time. Other jobs wait a fixed delay
 * after finishing. A job type not listed is not scheduled again.
 */
using System;
using CommunicatorIICommon;
using Quartz;

namespace CommunicatorII
{
    public class RepeatableJobListener : IJobListener
    {


        /// <summary>
        /// Delay for RequestJob and the boundary StatusJob times are rounded up to.
        /// </summary>
        private static readonly TimeSpan _oneMinuteSpan = TimeSpan.FromMinutes(1);
        private static readonly TimeSpan _ThreeMinuteSpan = TimeSpan.FromMinutes(3);
        /// <summary>
        /// Delay between AsyncConectorJob runs.
        /// </summary>
        private static readonly TimeSpan _tenSecondsSpan = TimeSpan.FromSeconds(10);
        private ScheduleManager Manager { get; }
        /// <summary>
        /// The alarm frequency is read from here on every call.
        /// </summary>
        private readonly ConfigContainer _configContainer = ObjectFactory.Container;
        /// <summary>
        /// Static, so every listener instance serializes its rescheduling through one lock.
        /// </summary>
        private static readonly object _syncObject = new object();


        public RepeatableJobListener(ScheduleManager manager)
        {
            Manager = manager;
        }

        public void JobToBeExecuted(IJobExecutionContext context)
        {
        }

        /// <summary>
        /// Only logs; nothing here schedules the vetoed job again.
        /// </summary>
        public void JobExecutionVetoed(IJobExecutionContext context)
        {
            ErrorHandler.DebugRareMessage("Should never reach this point");

        }

        public string Name => "CommunicatorII";
        /// <summary>
        /// Rounds up to a whole multiple of span in clock ticks and keeps the offset: 12:00:30 with
        /// one minute gives 12:01:00, while 12:01:00 stays as it is.
        /// </summary>
        private static DateTimeOffset Ceil(DateTimeOffset date, TimeSpan span)
        {
            return new DateTimeOffset((date.Ticks + span.Ticks - 1) / span.Ticks * span.Ticks, date.Offset);
        }
        /// <summary>
        /// Runs after every job whether it threw or not; jobException is not looked at, so a failed
        /// run is still scheduled again.
        /// </summary>
        public void JobWasExecuted(IJobExecutionContext context, JobExecutionException jobException)
        {
            lock (_syncObject)
            {
                TimeSpan alarmJobFrequency = TimeSpan.FromSeconds(_configContainer.AlarmsJobFrequencySeconds);
                TimeSpan statusJobFrequency = TimeStamp.StatusJobSpan;

                if (context.JobDetail.JobType == typeof(AlarmJob))
                {
                    // Uses the scheduled time, not the end of the run. With a 30 s frequency and a
                    // run scheduled for 10:00:00, the next one is at 10:00:30. If the run ended at
                    // 10:00:45, that time is past and the no-time overload is used.
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + alarmJobFrequency;
                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<AlarmJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<AlarmJob>(time);
                    }
                }
                else if (context.JobDetail.JobType == typeof(StatusJob))
                {
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + statusJobFrequency;
                    
                    
                    // Status runs always land on a whole minute. With a 5-minute span, a run
                    // scheduled for 10:00:00 gives 10:05:00. If it ran until 10:06:20, the next
                    // one is at 10:07:00.
                    if (time <= DateTime.UtcNow)
                    {
                        time = Ceil(DateTime.UtcNow, _oneMinuteSpan);

                    }
                    else
                    {
                        time = Ceil(time, _oneMinuteSpan);
                    }
                    Manager.ScheduleAccurateOneTimeJob<StatusJob>(time);
                }
                else if (context.JobDetail.JobType == typeof(ControllerJob))
                {
                    // Uses the shorter frequency: 30 s for alarms and 5 min for statuses gives 30
                    // s.
                    TimeSpan span = alarmJobFrequency < statusJobFrequency ? alarmJobFrequency : statusJobFrequency;
                    Manager.ScheduleOneTimeJob<ControllerJob>(span);
                }
                else if (context.JobDetail.JobType == typeof(AsyncConectorJob))
                {
                    Manager.ScheduleOneTimeJob<AsyncConectorJob>(_tenSecondsSpan);
                }
                else if (context.JobDetail.JobType == typeof(RequestJob))
                {
                    Manager.ScheduleOneTimeJob<RequestJob>(_oneMinuteSpan);
                }

                else if (context.JobDetail.JobType == typeof(PoweBoardAlarmJob))
                {
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + alarmJobFrequency;

                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<PoweBoardAlarmJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<PoweBoardAlarmJob>(time);
                    }
                }
            
                else if (context.JobDetail.JobType == typeof(PowerStatusJob))
                {
                    // The same pattern as AlarmJob with fixed periods: 3 s here, then 24 h, 2 min
                    // and 15 s for the jobs below.
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + TimeSpan.FromSeconds(3);

                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<PowerStatusJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<PowerStatusJob>(time);
                    }
                }
                else if (context.JobDetail.JobType == typeof(ClearDbJob))
                {
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + TimeSpan.FromHours(24);

                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<ClearDbJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<ClearDbJob>(time);
                    }
                }
                else if (context.JobDetail.JobType == typeof(GeneratorSNMPJob))
                {
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + TimeSpan.FromMinutes(2);

                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<GeneratorSNMPJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<GeneratorSNMPJob>(time);
                    }
                }
                else if (context.JobDetail.JobType == typeof(DigitalInputJob))
                {
                    DateTimeOffset time = context.ScheduledFireTimeUtc.Value + TimeSpan.FromSeconds(15);

                    if (time <= DateTime.UtcNow)
                    {
                        Manager.ScheduleOneTimeJob<DigitalInputJob>();
                    }
                    else
                    {
                        Manager.ScheduleAccurateOneTimeJob<DigitalInputJob>(time);
                    }
                }
            }
        }
    }
}
