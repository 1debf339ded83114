using System;
using System.Diagnostics;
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

        /// <summary>
        /// The README's start and stop: under mono-service, on an event source made before its first start, the service starts
        /// its jobs, threads and REST service; its stop (kill) ends the process.
        /// </summary>
        [Fact]
        public void TheServiceStartsUnderMonoServiceAndItsStopEndsTheProcess()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory, log = Path.Combine(bin, "CommunicatorII.log"), lockFile = Path.Combine(_farm.Root, "service.lock");
            string events = Path.Combine(_farm.Root, "eventlog");
            Directory.CreateDirectory(Path.Combine(events, "CommunicatorIILogs", "MySource"));
            File.Delete(log);
            var start = new ProcessStartInfo("mono-service", "-l:" + lockFile + " -m:CommunicatorII CommunicatorII.exe") { WorkingDirectory = bin, UseShellExecute = false };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            start.EnvironmentVariables["MONO_EVENTLOG_TYPE"] = "local:" + events;
            Process.Start(start).WaitForExit();
            WaitUntil(() => File.Exists(lockFile), 10);
            Process service = Process.GetProcessById(int.Parse(File.ReadAllText(lockFile).Trim()));
            try
            {
                // the end of its start: the initialisation task that runs beside the two threads started with it
                WaitUntil(() => File.Exists(log) && ReadShared(log).Contains("Get version from power board"), 120);
                Assert.Contains("Get version from power board", ReadShared(log));
                using (var client = new System.Net.WebClient())
                {
                    // its REST service answers a POST (of no reply) and goes on answering
                    client.Headers[System.Net.HttpRequestHeader.ContentType] = "application/json";
                    client.UploadString("http://127.0.0.1:" + _farm.Container.RESTPort + "/SetFarmName", "POST", "{\"name\":\"Service Farm\"}");
                    Assert.Equal("\"Service Farm\"", client.DownloadString("http://127.0.0.1:" + _farm.Container.RESTPort + "/GetFarmName"));
                }
                Process.Start("kill", service.Id.ToString()).WaitForExit();
                // mono-service runs it apart from this process, which sees it end in /proc
                WaitUntil(() => Ended(service.Id), 30);
                Assert.True(Ended(service.Id));
            }
            finally
            {
                if (!Ended(service.Id))
                    service.Kill();
            }
        }

        /// <summary>Gone from /proc, or a zombie there: an ended process that nothing has reaped yet (a sandbox's first process may not).</summary>
        private static bool Ended(int pid)
        {
            try { return File.ReadAllText("/proc/" + pid + "/stat").Contains(") Z "); }
            catch (IOException) { return true; }
        }

        private static string ReadShared(string path)
        {
            using (var reader = new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return reader.ReadToEnd();
        }

        private void WaitUntil(Func<bool> condition, int seconds)
        {
            for (int i = 0; i < seconds * 10 && !condition(); i++)
                Thread.Sleep(100);
        }

        /// <summary>
        /// The line modem from its start: a caller with a wrong PIN is refused after three tries; then an alarm makes it call the operator,
        /// and the service's stop during that call ends the call's polling of the line modem (at its exit Mono aborts that thread and
        /// waits for it, and a catch of the polling can keep it from the abort): a key pressed after the stop is not read.
        /// </summary>
        [Fact]
        public void LineModemRefusesAWrongPinThreeTimesThenCallsTheOperatorAboutAnAlarmUntilTheServiceStops()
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

            const string read = "LineModem received DTMF 1";
            WaitUntil(() => LineModemContext.Instance.GetState() is PlayVoice, 30);
            int before = ObjectFactory.CreateType<DbEvents>().Count(one => one.Text == read);
            new AlarmService().Stop();
            Thread.Sleep(1000);
            board.Press("1");
            WaitUntil(() => ObjectFactory.CreateType<DbEvents>().Count(one => one.Text == read) > before, 6);
            Assert.Equal(before, ObjectFactory.CreateType<DbEvents>().Count(one => one.Text == read));
            board.ClearKeys();
        }
    }
}
