// Stand-in for the power board and the line modem behind it (a device, with the parser that serves it): it answers the
// XMLRequests that CommunicatorII writes to the power folder ({power}/powerfolder_InBox/*.req) with an XMLResponse in
// powerfolder_OutBox (*.resp) and a mark in powerfolder_Complete (*.complete), keeping what is written to it.
// Tables: PowerStatus, Alarms, DigitalInput, PowerBoard (version), Leds, LineModemStatus, LineModemIncomingCall,
// LineModemCall, LineModemEndCall, LineModemInitialParameters, ResetAlarms, TestBuzzerAndRelay.
// The line modem: a call (LineModemCall) is answered at once (status 4, connected) and an incoming call (Ring) shows status 5;
// each line modem status read while connected hands on the next key the operator pressed (Press), as the board codes them
// (0 is 10, * is 11, # is 12, nothing is 0). A table it does not know is answered with Result "Failure".
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;

namespace PowerBoardDevice
{
    public class PowerBoardStandIn : IDisposable
    {
        public const int Ready = 1, Connected = 4, IncomingCall = 5;
        private readonly string _inBox, _outBox, _complete;
        private FileSystemWatcher _watcher;
        private readonly object _sync = new object();

        /// <summary>The values the board reports, by table; set them to change what it reads.</summary>
        public readonly ConcurrentDictionary<string, Dictionary<string, string>> Tables = new ConcurrentDictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Every SET the board received: table, then its properties.</summary>
        public readonly ConcurrentQueue<KeyValuePair<string, Dictionary<string, string>>> Written = new ConcurrentQueue<KeyValuePair<string, Dictionary<string, string>>>();
        private readonly ConcurrentQueue<string> _keys = new ConcurrentQueue<string>();
        public volatile int ModemStatus = Ready;
        public string CalledNumber { get; private set; }

        public PowerBoardStandIn(string powerFolderBase)
        {
            _inBox = Path.Combine(powerFolderBase, "powerfolder_InBox");
            _outBox = Path.Combine(powerFolderBase, "powerfolder_OutBox");
            _complete = Path.Combine(powerFolderBase, "powerfolder_Complete");
            Tables["PowerStatus"] = new Dictionary<string, string> { { "battery_voltage", "13.2" }, { "mains_power_exist", "1" }, { "battery_status", "0" } };
            Tables["Alarms"] = new Dictionary<string, string> { { "alarms", "" } };
            Tables["DigitalInput"] = new Dictionary<string, string> { { "digitalinput", "0" } };
            Tables["PowerBoard"] = new Dictionary<string, string> { { "softwareversion", "16909060" } };
            Tables["VirtualTable"] = new Dictionary<string, string>();
        }

        public void Start()
        {
            foreach (var folder in new[] { _inBox, _outBox, _complete }) Directory.CreateDirectory(folder);
            _watcher = new FileSystemWatcher(_inBox, "*.req");
            _watcher.Created += (s, e) => ThreadPool.QueueUserWorkItem(_ => Serve(e.FullPath));
            _watcher.EnableRaisingEvents = true;
            foreach (var file in Directory.GetFiles(_inBox, "*.req")) Serve(file);
        }

        /// <summary>Someone calls the farm: the next status reads show an incoming call.</summary>
        public void Ring() { ModemStatus = IncomingCall; }

        /// <summary>Forgets the keys pressed and not read yet.</summary>
        public void ClearKeys()
        {
            string key;
            while (_keys.TryDequeue(out key)) { }
        }

        /// <summary>The operator presses keys on the phone (digits, * and #).</summary>
        public void Press(string keys)
        {
            foreach (char key in keys)
                _keys.Enqueue(key == '0' ? "10" : key == '*' ? "11" : key == '#' ? "12" : key.ToString());
        }

        private static XDocument Read(string path)
        {
            for (int attempt = 0; attempt < 20; attempt++)
            {
                try { return XDocument.Parse(File.ReadAllText(path)); }
                catch (Exception) { Thread.Sleep(50); }
            }
            return null;
        }

        private void Serve(string path)
        {
            lock (_sync)
            {
                if (!File.Exists(path)) return;
                var request = Read(path);
                try { File.Delete(path); } catch (IOException) { }
                if (request == null) return;
                var query = request.Descendants("Query").First();
                string type = (string)query.Attribute("Type");
                var controller = query.Descendants("Entity").First();
                var table = controller.Descendants("Entity").First();
                string name = (string)table.Attribute("name");
                var written = table.Descendants("Property").ToDictionary(p => (string)p.Attribute("name"), p => (string)p.Attribute("value"));
                Dictionary<string, string> row = Answer(type, name, written);

                var properties = new XElement("Properties", (row ?? new Dictionary<string, string>()).Select(p => new XElement("Property", new XAttribute("name", p.Key), new XAttribute("value", p.Value))));
                var response = new XElement("XMLResponse", new XAttribute("GatewayID", 1), new XAttribute("Result", row != null ? "Success" : "Failure"),
                    new XElement("Queries", new XElement("Query", new XAttribute("Type", type), new XElement("Entities",
                        new XElement("Entity", new XAttribute("ID", (string)controller.Attribute("ID")), new XAttribute("name", "Controller"),
                            new XElement("Entities", new XElement("Entity", new XAttribute("name", name), new XElement("Entities", new XElement("Entity", properties)))))))));
                string baseName = Path.GetFileNameWithoutExtension(path);
                File.WriteAllText(Path.Combine(_outBox, baseName + ".resp"), response.ToString());
                File.WriteAllText(Path.Combine(_complete, baseName + ".complete"), response.ToString());
            }
        }

        private Dictionary<string, string> Answer(string type, string table, Dictionary<string, string> written)
        {
            if (type != "GET")
                Written.Enqueue(new KeyValuePair<string, Dictionary<string, string>>(table, written));
            switch (table)
            {
                case "LineModemIncomingCall":
                    return new Dictionary<string, string> { { "ModemStatus", ModemStatus.ToString() } };
                case "LineModemStatus":
                    string key = "0";
                    if (ModemStatus == Connected || ModemStatus == IncomingCall)
                        _keys.TryDequeue(out key);
                    return new Dictionary<string, string> { { "ModemStatus", ModemStatus.ToString() }, { "KeyPressed", key ?? "0" } };
                case "LineModemCall":
                    CalledNumber = written.ContainsKey("TelNumber") ? written["TelNumber"] : null;
                    ModemStatus = Connected;
                    return new Dictionary<string, string> { { "ModemStatus", ModemStatus.ToString() } };
                case "LineModemEndCall":
                    ModemStatus = Ready;
                    return new Dictionary<string, string> { { "ModemStatus", ModemStatus.ToString() } };
                case "Leds":
                case "LineModemInitialParameters":
                case "ResetAlarms":
                case "TestBuzzerAndRelay":
                    Tables[table] = written;
                    return written;
                default:
                    Dictionary<string, string> row;
                    return Tables.TryGetValue(table, out row) ? new Dictionary<string, string>(row) : null;
            }
        }

        public void Dispose()
        {
            if (_watcher != null) _watcher.Dispose();
        }
    }

    public static class Program
    {
        // PowerBoardDevice.exe <power folder base, as powerfolder in CommunicatorIIConfig.xml>
        // Then on its console: "ring" for an incoming call, "press 1234*" for keys, "alarms 5,6" for the board's alarms.
        public static void Main(string[] args)
        {
            var board = new PowerBoardStandIn(args.Length > 0 ? args[0] : "/tmp/velvono/powerfolder");
            board.Start();
            Console.WriteLine("Power board serving " + (args.Length > 0 ? args[0] : "/tmp/velvono/powerfolder"));
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                var parts = line.Trim().Split(new[] { ' ' }, 2);
                if (parts[0] == "ring") board.Ring();
                else if (parts[0] == "press" && parts.Length > 1) board.Press(parts[1]);
                else if (parts[0] == "alarms") board.Tables["Alarms"] = new Dictionary<string, string> { { "alarms", parts.Length > 1 ? parts[1] : "" } };
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
