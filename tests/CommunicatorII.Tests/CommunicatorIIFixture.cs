using System;
using System.Collections.Concurrent;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Speech.Synthesis;
using System.Text;
using System.Threading;
using CommunicatorIICommon;
using DalraZo.Contract.AlarmSystem;
using GatewayCommService;
using Microsoft.Win32;
using Newtonsoft.Json;
using ParserService;
using PowerBoardDevice;
using Xunit;

namespace CommunicatorII.Tests
{
    /// <summary>
    /// The service's surroundings in a new temporary folder: its configuration, the alarms database, the gateway stand-in and the
    /// parser service with one controller (7), the power board stand-in, and a web app that answers GetData and keeps what SetData sends.
    /// </summary>
    public sealed class CommunicatorIIFixture : IDisposable
    {
        public const string Controller = "7";
        public readonly string Root, DataFolder;
        public readonly ConfigContainer Container;
        public readonly PowerBoardStandIn Board;
        public readonly ConcurrentQueue<string> WebAppPosts = new ConcurrentQueue<string>();
        private readonly GatewayStandIn _gateway;
        private readonly ParserHost _parser;
        private readonly HttpListener _webApp = new HttpListener();

        public CommunicatorIIFixture()
        {
            Root = Path.Combine(Path.GetTempPath(), "communicatorii_" + Guid.NewGuid().ToString("N"));
            var output = AppDomain.CurrentDomain.BaseDirectory;
            var configFolder = Path.Combine(Root, "config");
            Directory.CreateDirectory(configFolder);
            Directory.CreateDirectory("C:/Program Files/Velvono");
            File.WriteAllText(Path.Combine(configFolder, ConfigContainer.FileName0),
                File.ReadAllText(Path.Combine(output, ConfigContainer.FileName0)).Replace("/tmp/velvono", Root));
            Container = new ConfigContainer(configFolder);
            ObjectFactory.Container = Container;
            AlarmsSqlCompactConnection.DataSource = Path.Combine(Root, AlarmsSqlCompactConnection.DbFileName);
            foreach (var group in new[] { Container.MyFolder, Container.ParserFolder, Container.SmsFolder, Container.EmailFolder, Container.PowerFolder, Container.PushNotificationFolder })
                group.CreateAll();
            Registry.SetValue(clsCryptoHelper.KeyPath, clsCryptoHelper.KeyName, "farm-test-key");
            SpeechSynthesizer.Program = "true";

            // The parser reads the farm's tables from its shipped metadata; the gateway keeps controller C's file F as {DataFolder}/C/F.bin.
            DataFolder = Path.Combine(Root, "controllers");
            Directory.CreateDirectory(Container.Parser_GwcmFolder);
            Directory.CreateDirectory(Container.ParserMDTFolderName);
            foreach (var file in Directory.GetFiles(Path.Combine(output, "mdt")))
                File.Copy(file, Path.Combine(Container.ParserMDTFolderName, Path.GetFileName(file)), true);
            File.WriteAllText(Path.Combine(Container.Parser_GwcmFolder, GatewayStandIn.ConfigFileName),
                "<gwcm_config><Directories><GWCM_Directories>" + Container.Parser_GwcmFolder + "</GWCM_Directories><InboxDir>" +
                Path.Combine(Container.Parser_GwcmFolder, "parser_InBox") + "</InboxDir></Directories></gwcm_config>");
            _gateway = new GatewayStandIn(Container.Parser_GwcmFolder, DataFolder);
            _gateway.Start();
            _parser = new ParserHost(Container);
            _parser.Start();
            SetController(3);
            ObjectFactory.CreateType<DbControllersIds>().Insert(new ControllersIDs { ControllerId = Controller });

            Board = new PowerBoardStandIn(Path.GetDirectoryName(Container.PowerFolder.InBox.Name));
            Board.Start();
            SyncConnector.Init();
            PowerSyncConnector.Init();
            LanguageTextDataTable.LoadDataTableFromCsv(Path.Combine(output, "Alarms_LanguageText_export.csv"), true);

            _webApp.Prefixes.Add("http://127.0.0.1:18481/Services/AllServices.svc/");
            _webApp.Start();
            new Thread(ServeWebApp) { IsBackground = true }.Start();
        }

        /// <summary>The gateway's device table: controller 7 (type 30, no rooms) with the given status (3 connected, 2 disconnected).</summary>
        public void SetController(byte status)
        {
            Directory.CreateDirectory(Path.Combine(DataFolder, "0"));
            Directory.CreateDirectory(Path.Combine(DataFolder, Controller));
            File.WriteAllBytes(Path.Combine(DataFolder, "0", (2u << 24) + ".bin"), new byte[] { 30, 7, status, 0, 1, 0, 0, 0 });
        }

        /// <summary>The controller's alarm table: each code is the alarm type | attribute &lt;&lt; 8 (kept the same in either byte order).</summary>
        public void SetControllerAlarms(params byte[] codes)
        {
            var data = new byte[18];
            data[0] = data[1] = (byte)codes.Length;
            for (int i = 0; i < codes.Length; i++)
                data[2 + 2 * i] = data[3 + 2 * i] = codes[i];
            File.WriteAllBytes(Path.Combine(DataFolder, Controller, (4u << 24) + ".bin"), data);
        }

        public string ResetFile => Path.Combine(DataFolder, Controller, (5u << 24) + ".bin");

        public OperatorsTable AddOperator(string name, string smsNumber, int resetMaster, string pinCode = "4321", int voice = 0)
        {
            var oper = new OperatorsTable
            {
                Name = name, PhoneNumber = "0" + smsNumber, SMSNumber = smsNumber, Email = name + "@farm.example", FromTime = "00:00", ToTime = "23:59",
                ResetMaster = resetMaster, StatusReportMember = 1, SendToTextMsg = 1, SendToVoiceMsg = voice, IsActive = 1, PinCode = pinCode,
                Day1 = true, Day2 = true, Day3 = true, Day4 = true, Day5 = true, Day6 = true, Day7 = true
            };
            ObjectFactory.CreateType<DbOperators>().Insert(oper);
            return ObjectFactory.CreateType<DbOperators>().First(one => one.Name == name);
        }

        public void ClearTables()
        {
            ObjectFactory.CreateType<DbOperators>().DeleteOperators();
            var alarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
            foreach (var alarm in alarms.ToList())
                alarms.Remove(alarm);
        }

        /// <summary>The files that appeared in a folder whose names start so, waiting up to ten seconds for one.</summary>
        public static string[] WaitForFiles(string folder, string prefix)
        {
            for (int i = 0; i < 100; i++)
            {
                var files = Directory.GetFiles(folder).Where(f => Path.GetFileName(f).StartsWith(prefix, StringComparison.OrdinalIgnoreCase)).ToArray();
                if (files.Length > 0)
                    return files;
                Thread.Sleep(100);
            }
            return new string[0];
        }

        private void ServeWebApp()
        {
            while (_webApp.IsListening)
            {
                HttpListenerContext context;
                try { context = _webApp.GetContext(); }
                catch (Exception) { return; }
                string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                var response = new clsAlarmSystemResponse();
                if (context.Request.Url.AbsolutePath.EndsWith("/GetData"))
                {
                    var settings = new DataTable("Settings");
                    settings.Columns.Add("Key");
                    settings.Columns.Add("Value");
                    settings.Rows.Add("FarmName", "Green Farm");
                    var dataSet = new DataSet();
                    dataSet.Tables.Add(settings);
                    response.DataStr = clsCryptoHelper.EncryptFromDataSet(dataSet);
                }
                else
                {
                    WebAppPosts.Enqueue(body);
                }
                byte[] answer = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(response));
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            _webApp.Stop();
            Board.Dispose();
            _parser.Dispose();
            _gateway.Dispose();
        }
    }

    [CollectionDefinition("CommunicatorII")]
    public class CommunicatorIICollection : ICollectionFixture<CommunicatorIIFixture>
    {
    }
}
