using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using CommunicatorII.LineModem;
using CommunicatorIICommon;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using GeneratorSnmpAgent;
using Newtonsoft.Json;
using Xunit;

namespace CommunicatorII.Tests
{
    [Collection("CommunicatorII")]
    public class JobTests
    {
        private readonly CommunicatorIIFixture _farm;

        public JobTests(CommunicatorIIFixture farm)
        {
            _farm = farm;
            _farm.ClearTables();
        }

        private HousesTable House => ObjectFactory.CreateType<DbHouses>().First(one => one.ControllerID == 7);

        private static ActiveAlarmsTable[] ActiveAlarms(int type) =>
            ObjectFactory.CreateType<DbActiveAlarmsExtended>().Where(one => one.TypeId == type).ToArray();

        [Fact]
        public void ControllerJobSeesTheControllerThenRaisesDisconnectedWhenItGoes()
        {
            _farm.SetController(3);
            new ControllerJob().Execute(null);
            Assert.Equal(1, House.Status);
            Assert.Contains(_farm.Board.Written, w => w.Key == "Leds" && w.Value["Command"] == ((int)MyResources.LedsCommand.enLedGreen).ToString());

            _farm.SetController(2);
            new ControllerJob().Execute(null);
            Assert.Equal(0, House.Status);
            Assert.Single(ActiveAlarms(173), alarm => alarm.HouseId == House.ID && alarm.Attribute == 7);
            _farm.SetController(3);
        }

        [Fact]
        public void ADisabledAlarmTypeIsNotRaisedInsideItsWindowOnly()
        {
            _farm.SetController(3);
            new ControllerJob().Execute(null);
            var disabled = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
            var window = new DisabledTypesTable(173) { ID = 173, StartTime = DateTime.Now.AddHours(-1).ToString(), EndTime = DateTime.Now.AddHours(1).ToString() };
            disabled.Insert(window);
            try
            {
                _farm.SetController(2);
                new ControllerJob().Execute(null);
                Assert.Empty(ActiveAlarms(173));

                var past = new DisabledTypesTable(173) { ID = 173, StartTime = DateTime.Now.AddHours(-2).ToString(), EndTime = DateTime.Now.AddHours(-1).ToString() };
                ObjectFactory.CreateType<DbDisabledAlarmsExtended>().DeleteFromDisabledAlarms(173);
                ObjectFactory.CreateType<DbDisabledAlarmsExtended>().Insert(past);
                new ControllerJob().Execute(null);
                Assert.Single(ActiveAlarms(173));
            }
            finally
            {
                ObjectFactory.CreateType<DbDisabledAlarmsExtended>().DeleteFromDisabledAlarms(173);
                _farm.SetController(3);
            }
        }

        [Fact]
        public void AlarmJobListsTheControllersAlarmAndMovesItToHistoryWhenItClears()
        {
            _farm.SetController(3);
            new ControllerJob().Execute(null);
            _farm.SetControllerAlarms(1);
            new AlarmJob().Execute(null);
            Assert.Single(ActiveAlarms(1), alarm => alarm.HouseId == House.ID && alarm.Attribute == 1);

            _farm.SetControllerAlarms();
            new AlarmJob().Execute(null);
            Assert.Empty(ActiveAlarms(1));
            Assert.Contains(ObjectFactory.CreateType<DbHistory>(), one => one.Type == 1 && one.Attribute == 1);
        }

        [Fact]
        public void AnAlarmIsTranslatedAndItsSmsIsWrittenToTheSmsFolder()
        {
            var oper = _farm.AddOperator("Dana", "501112222", 0);
            var messages = new AlarmsMessages();
            messages.Add(new ActiveAlarmsTable { HouseId = 0, TypeId = 174, Time = DateTime.Now.ToString() });
            // alarm 17 has no text of its own; its digits inside Alarm_List_172 must not lend it that text
            messages.Add(new ActiveAlarmsTable { HouseId = 0, TypeId = 17, Time = DateTime.Now.ToString() });
            messages.TranslateAndSendMessages(oper, false);
            new AsyncConectorJob().Execute(null);

            var file = Assert.Single(CommunicatorIIFixture.WaitForFiles(_farm.Container.SmsFolder.InBox, "sms$501112222$"));
            string text = File.ReadAllText(file);
            Assert.Contains("Phone line fault", text);
            Assert.Contains("Unknown Alarm received", text);
            Assert.DoesNotContain("All controllers disconnected", text);
            Assert.Contains("Alarms", text);
            File.Delete(file);
        }

        [Fact]
        public void EmailGoesToTheWebAppAndTheFarmNameComesFromIt()
        {
            while (_farm.WebAppPosts.TryDequeue(out _)) { }
            AsyncConectorJob.SendEmail("High temperature", "dana@farm.example");
            new AsyncConectorJob().Execute(null);
            var emailType = (int)eAlarmSystemDataTypes.SendEmailData;
            var request = new { prmAlarmSystemDataType = 0, prmEncDsDataStr = "" };
            for (int i = 0; i < 100 && request.prmAlarmSystemDataType != emailType; i++)
            {
                string post;
                if (_farm.WebAppPosts.TryDequeue(out post))
                    request = JsonConvert.DeserializeAnonymousType(post, request);
                else
                    Thread.Sleep(100);
            }
            Assert.Equal(emailType, request.prmAlarmSystemDataType);
            DataRow row = clsCryptoHelper.DecryptToDataSet(request.prmEncDsDataStr).Tables[0].Rows[0];
            Assert.Equal("dana@farm.example", row["Address"]);

            Assert.True(ClsConnectToWebApp.GetStartUpTablesFromWebAppAndUpdateDB());
            Assert.Equal("Green Farm", ObjectFactory.CreateType<DBFarmName>().FarmName);
        }

        [Fact]
        public void AnOperatorIsOnDutyOnlyInsideHisShiftAcrossMidnight()
        {
            var valid = typeof(AlarmsSendToOperators).GetMethod("IsOperatorWillBeValidInFuture", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            Func<string, string, DateTime, bool> onDuty = (from, to, time) => (bool)valid.Invoke(null, new object[] { new OperatorsTable
            {
                FromTime = from, ToTime = to, Day1 = true, Day2 = true, Day3 = true, Day4 = true, Day5 = true, Day6 = true, Day7 = true
            }, time });
            // a night shift, after its midnight; a day shift, at night after the next midnight
            Assert.True(onDuty("22:00", "06:00", DateTime.Today.AddHours(1)));
            Assert.False(onDuty("08:00", "17:00", DateTime.Today.AddDays(1).AddHours(2)));
        }

        private void WriteSmsRequest(string kind, string phone) =>
            File.WriteAllText(_farm.Container.MyFolder.InBox.FullFileName(kind + "$" + phone + "$" + CommunicatorIIFixture.Controller + "$SmsSender"), string.Empty);

        [Fact]
        public void SmsStatusRequestIsAnsweredAndResetIsDoneOnlyForAResetMaster()
        {
            _farm.SetController(3);
            new ControllerJob().Execute(null);
            _farm.AddOperator("Master", "502223333", 1);
            _farm.AddOperator("Helper", "503334444", 0);
            File.Delete(_farm.ResetFile);
            ObjectFactory.CreateType<DbActiveAlarmsExtended>().Insert(new ActiveAlarmsTable { ID = 1, HouseId = House.ID, TypeId = 2, Time = DateTime.Now.ToString() });
            int temperature = ObjectFactory.CreateType<DbStatusTypes>().TypeId("Temperature");
            if (!ObjectFactory.CreateType<DbActiveStatusesExtended>().Any(one => one.HouseId == House.ID))
                ObjectFactory.CreateType<DbActiveStatusesExtended>().Insert(new ActiveStatusesTable { HouseId = House.ID, Type = temperature, Time = DateTime.Now.ToString(), Value = "24.5" });

            // not a reset master: refused, the controller is not touched and its alarm stays
            WriteSmsRequest("CommIIcommand", "0503334444");
            new RequestJob().Execute(null);
            Assert.False(File.Exists(_farm.ResetFile));
            Assert.Single(ActiveAlarms(2));

            // a reset master: the controller's alarms are reset; his status request is answered
            WriteSmsRequest("CommIIcommand", "0502223333");
            WriteSmsRequest("sms", "0502223333");
            new RequestJob().Execute(null);
            Assert.True(File.Exists(_farm.ResetFile));
            Assert.Empty(ActiveAlarms(2));
            new AsyncConectorJob().Execute(null);
            var answer = Assert.Single(CommunicatorIIFixture.WaitForFiles(_farm.Container.SmsFolder.InBox, "sms$0502223333$"));
            Assert.Contains("Controller: 7", File.ReadAllText(answer));
            Assert.Contains("Temperature = 24.5", File.ReadAllText(answer));
            File.Delete(answer);
        }

        [Fact]
        public void PowerBoardStatusesAndAlarmsAreKept()
        {
            _farm.Board.Tables["PowerStatus"] = new System.Collections.Generic.Dictionary<string, string> { { "battery_voltage", "13.1" }, { "mains_power_exist", "1" }, { "battery_status", "0" } };
            _farm.Board.Tables["Alarms"] = new System.Collections.Generic.Dictionary<string, string> { { "alarms", "5" } };
            new PowerStatusJob().Execute(null);
            DataRow board = ObjectFactory.CreateType<DbPowerBoards>().GetDataTable().Rows[0];
            Assert.Equal("13.1", board["Battery_Voltage"]);
            Assert.Equal("50", Convert.ToString(board["Battery_Percentage"]));

            new PoweBoardAlarmJob().Execute(null);
            Assert.Single(ActiveAlarms(5), alarm => alarm.HouseId == 0);
            _farm.Board.Tables["Alarms"] = new System.Collections.Generic.Dictionary<string, string> { { "alarms", "" } };
            new PoweBoardAlarmJob().Execute(null);
            Assert.Empty(ActiveAlarms(5));
        }

        [Fact]
        public void GeneratorIsReadOverSnmpAndItsAlarmBitsBecomeAlarms()
        {
            var settings = ObjectFactory.CreateType<DbAlarmSettings>();
            if (settings.Count() == 0)
                settings.Insert(new AlarmSettings { Callout = 30, DelayUser = 30, MessageRepeat = 5, Time = "disabled", GeneratorIpAddress = "127.0.0.1" });
            using (var agent = new Agent())
            {
                agent.Values[Agent.Base + "60.20.0"] = new byte[] { 0x80, 0, 0, 0, 0, 0, 0, 0 };
                new GeneratorSNMPJob().Execute(null);
            }
            Assert.Equal("80", Convert.ToString(ObjectFactory.CreateType<DbGeneratorProfile>().GetDataTable().Rows[0]["FuelLevel"]));
            Assert.Single(ActiveAlarms(1000));
            Assert.True(GeneratorAlarms.Instance().IsGeneratorAlarmExist());
        }

        [Fact]
        public void ClearDbJobBacksUpTheDatabaseWhenItHoldsMoreThanAThousandEvents()
        {
            var events = ObjectFactory.CreateType<DbEvents>();
            for (int i = 0; events.Count() <= 1000 && i < 1100; i++)
                events.AddToTable("event " + i);
            string backups = Path.Combine(Path.GetDirectoryName(AlarmsSqlCompactConnection.DataSource), "DataBaseBackUp");
            new ClearDbJob().Execute(null);
            Assert.NotEmpty(Directory.GetFiles(backups, "Alarms*.sdf"));
        }
    }
}
