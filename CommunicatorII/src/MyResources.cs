using System.Security;

namespace CommunicatorII
{
    /// <summary>
    /// The requests the service writes to the parser folder (controllers, through the parser) and to the power folder
    /// (the power board and its line modem), in the parser's XMLRequest form: a query of a type (GET, SET, COMMAND_ACTION)
    /// on one table of one controller, with the properties (name, value) to set. The replies are XMLResponses whose
    /// Result is Success, with the table's rows as Properties of Property (name, value).
    /// </summary>
    public static class MyResources
    {
        public enum LedsCommand { enLedOff = 0, enLedGreen = 1, enLedRed = 2, enLedOrange = 3 }

        public enum LedsValue { enLedOnAlarm = 0, enLedOnControllesConnected = 1, enLedOnConnectedServer = 2 }

        public enum BatteryStatus
        {
            BATTERY_GOOD = 0,
            BATTERY_CHARGING = 1,
            BATTERY_LOW = 2,
            BATTERY_NONE = 3,
            BATTERY_IN_TEST = 4,
            BATTERY_TEST_OK = 5,
            BATTERY_TEST_ERROR = 6,
            BATTERY_ERROR = 7
        }

        private static string Request(string type, string controller, string table, params string[] namesAndValues)
        {
            string properties = string.Empty;
            for (int i = 0; i + 1 < namesAndValues.Length; i += 2)
                properties += "<Property name=\"" + namesAndValues[i] + "\" value=\"" + SecurityElement.Escape(namesAndValues[i + 1]) + "\"/>";
            if (properties.Length > 0)
                properties = "<Properties>" + properties + "</Properties>";
            return "<XMLRequest Status=\"0\"><Queries><Query Type=\"" + type + "\"><Entities><Entity ID=\"" + SecurityElement.Escape(controller) +
                   "\" name=\"Controller\" allProperties=\"False\"><Entities><Entity ID=\"0\" name=\"" + table + "\">" + properties +
                   "</Entity></Entities></Entity></Entities></Query></Queries></XMLRequest>";
        }

        /// <summary>The devices the gateway sees (its virtual table: a row a controller).</summary>
        public static string ControllersRequest => Request("COMMAND_ACTION", "0", "VirtualTable");

        public static string PrepareRoomsRequest(string controller) => Request("GET", controller, "VirtualTableRooms");

        /// <summary>The active alarms of a controller (its Alarms table: the last property holds "type | attribute &lt;&lt; 8" comma separated).</summary>
        public static string PrepareAlarmRequest(string controller) => Request("GET", controller, "Alarms");

        public static string PrepareStatusRequest(string controller) => Request("GET", controller, "Statuses");

        /// <summary>Resets (acknowledges) the alarms of a controller; its id is put in for PutIDHere.</summary>
        public static string PrepareAlarmCommand(string controller) => Request("SET", "PutIDHere", "ResetAlarms", "Reset", "1");

        public static string PreparePowerStatusRequest() => Request("GET", "1", "PowerStatus");

        public static string PreparePowerBoardGetVersion() => Request("GET", "1", "PowerBoard");

        public static string PrepareDigitalInputRequest() => Request("GET", "1", "DigitalInput");

        public static string PrepareLedsCommand(LedsCommand command, LedsValue led) =>
            Request("SET", "1", "Leds", "Led", ((int)led).ToString(), "Command", ((int)command).ToString());

        public static string PrepareTestBuzzerAndRelay() => Request("COMMAND_ACTION", "1", "TestBuzzerAndRelay");

        public static string PrepareLineModemStatus() => Request("GET", "1", "LineModemStatus");

        public static string PrepareLineModemIncomingCallStatus() => Request("GET", "1", "LineModemIncomingCall");

        public static string PrepareLineModemCalling(string telNumber) => Request("SET", "1", "LineModemCall", "TelNumber", telNumber);

        public static string PrepareLineModemEndCall() => Request("SET", "1", "LineModemEndCall", "EndCall", "1");

        public static string PrepareLineModemInitialParameters(byte country, byte ringTimeout, byte rings, byte val4, byte dialTimeout, byte val6, string phoneNumber) =>
            Request("SET", "1", "LineModemInitialParameters", "Country", country.ToString(), "RingTimeout", ringTimeout.ToString(), "Rings", rings.ToString(),
                "Param4", val4.ToString(), "DialTimeout", dialTimeout.ToString(), "Param6", val6.ToString(), "TelNumber", phoneNumber ?? string.Empty);
    }
}
