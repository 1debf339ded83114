using System;
using System.IO;
using System.Linq;
using System.Threading;
using CommunicatorII.LineModem;
using CommunicatorIICommon;
using Quartz;
using Quartz.Impl;
using Xunit;

namespace CommunicatorII.Tests
{
    [Collection("CommunicatorII")]
    public class ServiceTests
    {
        private readonly CommunicatorIIFixture _farm;

        public ServiceTests(CommunicatorIIFixture farm)
        {
            _farm = farm;
            _farm.ClearTables();
        }

        [Fact]
        public void TheSchedulerRunsAJobAgainWhenItHasRun()
        {
            IScheduler scheduler = new StdSchedulerFactory().GetScheduler();
            var manager = new ScheduleManager(scheduler);
            scheduler.ListenerManager.AddJobListener(new RepeatableJobListener(manager));
            AsyncConectorJob.SendSms("first", "506667777");
            manager.ScheduleOneTimeJob<AsyncConectorJob>();
            manager.Start();
            try
            {
                Assert.Single(CommunicatorIIFixture.WaitForFiles(_farm.Container.SmsFolder.InBox, "sms$506667777$"));
                AsyncConectorJob.SendSms("second", "507778888");
                string[] second = new string[0];
                for (int i = 0; i < 3 && second.Length == 0; i++)
                    second = CommunicatorIIFixture.WaitForFiles(_farm.Container.SmsFolder.InBox, "sms$507778888$");
                Assert.Single(second);
            }
            finally
            {
                scheduler.Shutdown();
                foreach (var file in Directory.GetFiles(_farm.Container.SmsFolder.InBox)) File.Delete(file);
            }
        }

        private void WaitUntil(Func<bool> condition, int seconds)
        {
            for (int i = 0; i < seconds * 10 && !condition(); i++)
                Thread.Sleep(100);
        }

        /// <summary>The line modem from its start: a caller with a wrong PIN is refused after three tries; then an alarm makes it call the operator.</summary>
        [Fact]
        public void LineModemRefusesAWrongPinThreeTimesThenCallsTheOperatorAboutAnAlarm()
        {
            const string wrong = "LineModem In Confirm password state wrong password inserted";
            _farm.AddOperator("Voice", "508889999", 1, "4321", voice: 1);
            var board = _farm.Board;
            board.ModemStatus = PowerBoardDevice.PowerBoardStandIn.Ready;
            LineModemContext.Instance.InitializeModem();
            WaitUntil(() => LineModemContext.Instance.GetState() is Ready, 10);

            board.Press("1111*1111*1111*");
            board.Ring();
            WaitUntil(() => board.Written.Any(w => w.Key == "LineModemEndCall"), 120);
            Assert.Contains(board.Written, w => w.Key == "LineModemEndCall");
            Assert.Equal(3, ObjectFactory.CreateType<DbEvents>().Count(one => one.Text == wrong));
            Assert.Null(LineModemContext.Instance.GetOperator());

            WaitUntil(() => LineModemContext.Instance.GetState() is Ready, 30);
            ObjectFactory.CreateType<DbActiveAlarmsExtended>().Insert(new ActiveAlarmsTable { ID = 3, HouseId = 0, TypeId = 174, Time = DateTime.Now.ToString() });
            new Thread(() => AlarmCallToVoiceModem.CallOnce(new System.Collections.Generic.HashSet<string>())) { IsBackground = true }.Start();
            WaitUntil(() => board.CalledNumber != null, 60);
            Assert.Equal("0508889999", board.CalledNumber);
            Assert.Equal("Voice", LineModemContext.Instance.GetOperator().Name);
            board.Press("0");
        }
    }
}
