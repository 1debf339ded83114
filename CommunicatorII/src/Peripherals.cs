using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using CommunicatorII.LineModem;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>The power board's LEDs: each change is sent to the board once (the last value of each LED is kept).</summary>
    public class ServerCommunicateWithPowerBoard
    {
        public static ServerCommunicateWithPowerBoard Instance { get; } = new ServerCommunicateWithPowerBoard();
        private readonly Dictionary<MyResources.LedsValue, MyResources.LedsCommand> _sent = new Dictionary<MyResources.LedsValue, MyResources.LedsCommand>();

        public void LedsControll(MyResources.LedsCommand command, MyResources.LedsValue led)
        {
            lock (_sent)
            {
                MyResources.LedsCommand last;
                if (_sent.TryGetValue(led, out last) && last == command)
                    return;
                try
                {
                    PowerSyncConnector.Send("Leds$1", MyResources.PrepareLedsCommand(command, led));
                    _sent[led] = command;
                }
                catch (Exception e)
                {
                    ErrorHandler.ErrorMessage("Get exception when try to send request to update Leds in power " + e);
                }
            }
        }
    }

    /// <summary>
    /// Calls the operators who take voice messages when new alarms come in: each new set of alarms is read
    /// to each of them once, on the line modem.
    /// </summary>
    public static class AlarmCallToVoiceModem
    {
        public static TimeSpan Cycle = TimeSpan.FromSeconds(10);

        public static void CallOperatorToPlayTheAlarm()
        {
            var called = new HashSet<string>();
            while (true)
            {
                try
                {
                    called = CallOnce(called);
                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
                Thread.Sleep(Cycle);
            }
        }

        /// <summary>Calls about the active alarms not in <paramref name="alreadyCalled"/>; returns the alarms now active.</summary>
        public static HashSet<string> CallOnce(HashSet<string> alreadyCalled)
        {
            var active = ObjectFactory.CreateType<DbActiveAlarmsExtended>().ToList();
            var now = new HashSet<string>(active.Select(a => a.HouseId + "/" + a.TypeId + "/" + a.Attribute));
            if (!now.Except(alreadyCalled).Any())
                return now;
            var messages = new AlarmsMessages();
            foreach (var alarm in active.Where(a => a.TypeId <= 999))
                messages.Add(alarm);
            Dictionary<string, string> byController;
            if (!messages.BuildMessagesDividedToControllers(out byController))
                return now;
            foreach (OperatorsTable oper in ObjectFactory.CreateType<DbOperators>())
            {
                if (oper.SendToVoiceMsg > 0 && !string.IsNullOrEmpty(oper.PhoneNumber))
                    LineModemContext.Instance.CreatePhoneCall(oper.PhoneNumber, byController, oper);
            }
            return now;
        }
    }

    /// <summary>The generator's alarms of the last SNMP read (their positions in its 64-bit alarm word).</summary>
    public class GeneratorAlarms
    {
        private static readonly GeneratorAlarms TheInstance = new GeneratorAlarms();
        private List<int> _positions = new List<int>();

        public static GeneratorAlarms Instance()
        {
            return TheInstance;
        }

        public void ClearAlarms()
        {
            lock (this) _positions = new List<int>();
        }

        public void BuildGeneratorAlarmString(List<int> positions)
        {
            lock (this) _positions = new List<int>(positions);
        }

        public bool IsGeneratorAlarmExist()
        {
            lock (this) return _positions.Count > 0;
        }

        /// <summary>The generator alarms in the operator's language column (the alarm texts of types 1000 + position).</summary>
        public string GetAlarmsOfGenerator(int nColPosition)
        {
            var message = new GeneralMessage("0", DateTime.Now.ToString(), "Header_Generator");
            lock (this)
                foreach (int position in _positions)
                    message.AddAlarm(new RawAlarmRecord(1000 + position, 0));
            message.BuildStringByIDs(nColPosition);
            return message.MessageString;
        }
    }

    /// <summary>What the operators were last told: a new alarm is one that is active and not in it.</summary>
    public class AlarmHistoryManager
    {
        private readonly HashSet<string> _told = new HashSet<string>();
        private bool _alarmAdded;

        private static string Key(ActiveAlarmsTable alarm)
        {
            return alarm.HouseId + "/" + alarm.TypeId + "/" + alarm.Attribute;
        }

        public void DeleteAllAlarms()
        {
            _told.Clear();
        }

        public bool IsEmpty()
        {
            return _told.Count == 0;
        }

        public void AddAlarmToOperator(ActiveAlarmsTable alarm)
        {
            _told.Add(Key(alarm));
        }

        public bool IsNewAlarmAdded(IEnumerable<ActiveAlarmsTable> activeAlarms)
        {
            _alarmAdded = activeAlarms.Any(alarm => !_told.Contains(Key(alarm)));
            return _alarmAdded;
        }

        /// <summary>Whether the last IsNewAlarmAdded found a new alarm.</summary>
        public bool GetValueAlarmAdded()
        {
            return _alarmAdded;
        }
    }

    /// <summary>The tests the web app asks for: a test call on the line modem, a test SMS, e-mail or push, the buzzer and relay.</summary>
    public class ClsTestImplementation
    {
        public static ClsTestImplementation Instance { get; } = new ClsTestImplementation();

        private static string Value(System.Data.DataSet dataSet, string column)
        {
            if (dataSet == null || dataSet.Tables.Count == 0 || dataSet.Tables[0].Rows.Count == 0)
                return string.Empty;
            var table = dataSet.Tables[0];
            if (table.Columns.Contains(column))
                return Convert.ToString(table.Rows[0][column]);
            // a Key / Value table
            if (table.Columns.Contains("Key") && table.Columns.Contains("Value"))
                foreach (System.Data.DataRow row in table.Rows)
                    if (Convert.ToString(row["Key"]) == column)
                        return Convert.ToString(row["Value"]);
            return string.Empty;
        }

        private static string TestText()
        {
            return "Header_Test_Msg " + ObjectFactory.CreateType<DBFarmName>().FarmName + " " + DateTime.Now;
        }

        public bool ImplementCreatePhoneCall(System.Data.DataSet dataSet)
        {
            string number = Value(dataSet, "PhoneNumber");
            if (string.IsNullOrEmpty(number))
                return false;
            new Thread(() => LineModemContext.Instance.CreateTestCall(number)) { IsBackground = true }.Start();
            return true;
        }

        public bool ImplementSendSMS(System.Data.DataSet dataSet)
        {
            string number = Value(dataSet, "SMSNumber");
            if (string.IsNullOrEmpty(number))
                return false;
            AsyncConectorJob.SendSms(TestText(), number);
            return true;
        }

        public bool ImplementSendEmail(System.Data.DataSet dataSet)
        {
            string email = Value(dataSet, "Email");
            if (string.IsNullOrEmpty(email))
                return false;
            AsyncConectorJob.SendEmail(TestText(), email);
            return true;
        }

        public bool ImplementSendPush(System.Data.DataSet dataSet)
        {
            string email = Value(dataSet, "Email");
            if (string.IsNullOrEmpty(email))
                return false;
            AsyncConectorJob.SendPushNotification(TestText(), email);
            return true;
        }

        /// <summary>Sounds the buzzer and switches the relay of the power board.</summary>
        public void ImplementSendTestMsg()
        {
            AsyncConectorJob.SendPowerCommand(MyResources.PrepareTestBuzzerAndRelay());
        }
    }
}

namespace CommunicatorII.SyncWithPeripheral
{
    /// <summary>Tells the power board which controllers the user searches for (the saved controller ids), at the start.</summary>
    public class ServerCommunicateWithPeripherals
    {
        public ServerCommunicateWithPeripherals()
        {
            try
            {
                cLastDataSentToPowerBoard.Instance.LoadControllersFromDb();
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
    }
}

namespace Bootstrapper
{
    using CommunicatorII;

    /// <summary>The power board's digital inputs: one byte, a bit an input (input 1 the highest bit).</summary>
    public class PowerDigitalIn
    {
        public string GetDigitalInputValue()
        {
            var reply = PowerSyncConnector.Send("DigitalInput$1", MyResources.PrepareDigitalInputRequest());
            foreach (System.Xml.XmlNode properties in reply.GetElementsByTagName("properties"))
                foreach (System.Xml.XmlNode node in properties.ChildNodes)
                    if (node.Attributes?["name"]?.InnerText == "digitalinput")
                        return node.Attributes["value"].InnerText;
            throw new Exception("No digital input in the reply of the power board");
        }
    }
}
