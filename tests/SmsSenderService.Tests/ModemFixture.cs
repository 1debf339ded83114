using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlServerCe;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using CommunicatorIICommon;
using Xunit;

namespace SmsSenderService.Tests
{
    /// <summary>
    /// The SMS sender as the service runs it (SMSSenderManager), its configuration pointed at a folder of its own,
    /// and the GSM modem stand-in plugged in on a socat pseudo-terminal pair.
    /// </summary>
    public class ModemFixture : IDisposable
    {
        // The configuration is read lower-cased, so every path in it is lower case.
        public const string Root = "/tmp/smssendertests";
        public const string OwnNumber = "+15550001111";
        public static readonly string ModemPort = Root + "/modem";
        private static readonly string DevicePort = Root + "/device";
        private static readonly string MessagesFile = Root + "/messages.txt";

        public readonly FolderGroup SmsFolder = new FolderGroup(Root + "/smsfolder", ConfigXmlFolder.SmsFolderName);
        public readonly SMSSenderManager Manager;
        private Process _socat, _device;
        private int _key;

        public ModemFixture()
        {
            // The folder defaults check for the install folder, which on Linux is a path relative to the working folder.
            Directory.CreateDirectory("C:/Program Files/Velvono");
            if (Directory.Exists(Root))
                Directory.Delete(Root, true);
            Directory.CreateDirectory(Root);
            string baseFolder = AppDomain.CurrentDomain.BaseDirectory;
            string config = File.ReadAllText(Path.Combine(baseFolder, ConfigContainer.FileName0))
                .Replace("/tmp/velvono", Root).Replace("/dev/ttyS0", ModemPort);
            File.WriteAllText(Path.Combine(baseFolder, ConfigContainer.FileName), config);
            AlarmsSqlCompactConnection.DataSource = Path.Combine(Root, AlarmsSqlCompactConnection.DbFileName);
            SmsFolder.CreateAll(); // as Communicator II does at its start

            PlugModem(18);
            Manager = new SMSSenderManager();
            WaitFor(() => ModemState("Sms") == "True");
        }

        public void PlugModem(int signalStrength)
        {
            File.Delete(ModemPort);
            File.Delete(DevicePort);
            _socat = Start("socat", $"pty,raw,echo=0,link={ModemPort} pty,raw,echo=0,link={DevicePort}");
            WaitFor(() => File.Exists(ModemPort) && File.Exists(DevicePort));
            string device = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GsmModemDevice.exe");
            _device = Start("mono", $"{device} {DevicePort} {MessagesFile} {OwnNumber} {signalStrength}");
        }

        public void UnplugModem()
        {
            foreach (Process process in new[] { _device, _socat })
            {
                process.Kill();
                process.WaitForExit();
            }
            File.Delete(ModemPort);
        }

        private static Process Start(string fileName, string arguments)
        {
            return Process.Start(new ProcessStartInfo(fileName, arguments) { UseShellExecute = false });
        }

        /// <summary>
        /// Drops a message file into the SMS folder's InBox as Communicator II writes it; returns its name.
        /// </summary>
        public string DropMessage(string kind, string number, string text)
        {
            string name = kind + "$" + number + "$" + Interlocked.Increment(ref _key) + "$CommunicatorII";
            string temporary = Path.Combine(Root, name);
            File.WriteAllText(temporary, text);
            File.Move(temporary, SmsFolder.InBox.FullFileName(name));
            return name;
        }

        /// <summary>
        /// What the modem stand-in was asked to send: "number\ttext" lines, CR and LF written as \r and \n.
        /// </summary>
        public List<string> SentByModem()
        {
            return File.Exists(MessagesFile) ? File.ReadAllLines(MessagesFile).ToList() : new List<string>();
        }

        public List<string> Events()
        {
            return new DbEvents().Select(row => row.Text).ToList();
        }

        /// <summary>
        /// The modem's state as Communicator II reads it: a column (Sms, modem_quality, ModemNumber) of the alarms database's HardwareProfile row.
        /// </summary>
        public string ModemState(string column)
        {
            var table = new DataTable();
            lock (AlarmsSqlCompactConnection.Singleton)
                new SqlCeDataAdapter(new SqlCeCommand("SELECT " + column + " FROM HardwareProfile", AlarmsSqlCompactConnection.Singleton)).Fill(table);
            return table.Rows.Count == 0 ? null : Convert.ToString(table.Rows[0][0]);
        }

        public static void WaitFor(Func<bool> condition, int seconds = 60)
        {
            DateTime deadline = DateTime.Now.AddSeconds(seconds);
            while (!condition())
            {
                Assert.True(DateTime.Now < deadline, "Timed out waiting");
                Thread.Sleep(200);
            }
        }

        public void Dispose()
        {
            Manager.ClosePhoneClientPort();
            UnplugModem();
        }
    }
}
