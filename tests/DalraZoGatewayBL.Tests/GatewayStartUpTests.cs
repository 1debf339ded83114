using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.PushGateway;
using DalraZo.Core.Collect;
using DalraZo.GatewayBL.Collect;
using DalraZo.GatewayBL.ScheduledTasks;
using SelleTor.Model;
using SelleTor.Tests;
using DalraZo.Helpers.Services;
using DalraZoCore.Tests;
using DalraZo.Helpers.MultiLnaguages;
using Velvono.Interfaces.Models;
using Newtonsoft.Json.Linq;
using Xunit;

namespace DalraZo.GatewayBL.Tests
{
    /// <summary>
    /// The gateway as the web site starts it (InitializeGateway), its farm an AC2000 broiler at address 2 on the controller
    /// stand-in's serial line (socat pty) with its temperature curve (command 10) and a Platinum Pro at address 1, read through
    /// the classic engine.
    /// </summary>
    public sealed class StartedGateway : IDisposable
    {
        public const string GatewayName = "GATEWAY00002";
        public readonly ControllerLine Line = new ControllerLine();
        public readonly string CurveFile;
        public readonly clsMngIns_WebServerRequests_Gateway Gateway;
        public readonly PushNotificationService.PushNotificationStandIn Push = new PushNotificationService.PushNotificationStandIn();
        private readonly System.ServiceModel.ServiceHost pushHost;

        // ten days of a UInt16 day and three Singles (vent, heat, cool), big endian
        public static byte[] Curve(float prmHeat)
        {
            var bytes = new List<byte>();
            foreach (float[] day in new[] { new float[] { 1, 30, prmHeat, 32 } }.Concat(Enumerable.Repeat(new float[4], 9)))
            {
                bytes.AddRange(Enumerable.Reverse(BitConverter.GetBytes((ushort)day[0])));
                for (int i = 1; i < 4; i++) bytes.AddRange(Enumerable.Reverse(BitConverter.GetBytes(day[i])));
            }
            return bytes.ToArray();
        }

        public static void WaitFor(Func<bool> prmCondition)
        {
            for (int i = 0; i < 600 && !prmCondition(); i++) Thread.Sleep(100);
        }

        public StartedGateway()
        {
            // the site's folder (its GeneralResources), as the web site hosts the gateway
            string site = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(site, "DalraZoWebSite"))) site = Path.GetDirectoryName(site.TrimEnd('/'));
            AppDomain.CurrentDomain.SetData(".appPath", Path.Combine(site, "DalraZoWebSite", "src") + "/");
            Line.AddUnit(2, "AC2000Broiler");
            // house 1: a Platinum Pro whose main screen (261) has the alarm flag raised (byte 86) and whose active alarms (7) hold alarm 12 on day 5 at 14:05
            Line.AddUnit(1, "PlatinumPro");
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "261.bin"), new byte[1024].Select((e, i) => (byte)(i == 86 ? 1 : 0)).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "7.bin"), new short[] { 12, 1, 5, 14 << 11 | 5 << 5, 0, 0, 0, 0 }.SelectMany(BitConverter.GetBytes).ToArray());
            // its alarm history (header 340: signatures, last record 2; records 87: day, index, alarm, state, DOS time), a day's production
            // (315: floor eggs 120), a UNI_IO card of 2 channels (14) whose drive fans (257: fan, no device, type) are 1 and 2, the web
            // weights (312: four series of 128 Shorts, the first 1500), the cards' counters (326: card 1 counts 7) and power meters (334: card 1 uses 250 now)
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "340.bin"), new[] { 0x5D8F5000, 0x5D8F5100, 2 }.SelectMany(BitConverter.GetBytes).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "87.bin"), new[] { 1, 2 }.SelectMany(n => new short[] { (short)(4 + n), (short)n, 12, 1, 14 << 11 | 5 << 5, 0 }).SelectMany(BitConverter.GetBytes).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "315.bin"), new[] { 120 }.Concat(new int[32]).SelectMany(BitConverter.GetBytes).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "14.bin"), new byte[] { 0, 0, 0, 0, (byte)DalnoMex.CARD_KIND.UNI_IO_CARD, 1, 0, 2, 2 }.Concat(new byte[1015]).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "257.bin"), new[] { 1, 2 }.SelectMany(n => BitConverter.GetBytes((short)n).Concat(BitConverter.GetBytes(16776960)).Concat(BitConverter.GetBytes((short)(n - 1)))).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "312.bin"), new short[512].Select((e, i) => (short)(i == 0 ? 1500 : 0)).SelectMany(BitConverter.GetBytes).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "326.bin"), new ushort[] { 7 }.Concat(new ushort[9]).SelectMany(BitConverter.GetBytes).ToArray());
            File.WriteAllBytes(Path.Combine(Line.Folder, "farm", "1", "334.bin"), new float[25].Select((e, i) => i == 0 ? 250f : 0f).SelectMany(BitConverter.GetBytes).ToArray());
            CurveFile = Path.Combine(Line.Folder, "farm", "2", "10.bin");
            File.WriteAllBytes(CurveFile, Curve(28));
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.IsConnectToWeb = false;
            clsMngStat_AppSettings.LorviNorPath = Path.GetTempPath();
            clsMngStat_AppSettings.GatewayDBFolder = Path.Combine(Line.Folder, "db");
            clsMngStat_AppSettings.RNBLWorkingFolder = Path.Combine(Line.Folder, "work");
            clsMngStat_AppSettings.GlobalFolderAvailbleForWritingFiles = Path.Combine(Line.Folder, "files"); // the engine's history files, as Gateway.config gives them
            clsMngStat_AppSettings.CommunicatorServiceExeName = Path.Combine(Line.Folder, "no_communication_service.exe");
            clsMngStat_AppSettings.LogFileName = Path.Combine(Line.Folder, "gateway.txt");
            clsMngStat_AppSettings.MaxLogFileSizeInMegabytes = 5;
            clsMngStat_AppSettings.LogDetailsMode = "Normal";
            clsMngStat_AppSettings.ThreadSleepMilliseconds = 50;
            clsMngStat_AppSettings.MaxWaitForControllerToGetReadyInSeconds = 30;
            clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds = 30;
            clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds = 30;
            var log = new clsMngIns_Log();
            log.Init();
            clsRNBLAPI_Gateway.LogManagerObj = log;
            clsMngStat_GatewayDB.LoadDB();
            string languageFile = Path.Combine(Line.Folder, "MultiLanguage.csv");
            File.WriteAllText(languageFile, "MsgTag\tENGLISH\nAP_Web_Main_Screen_ScanForHousesStarted\tScan for houses started:\n");
            clsMngStat_AppSettings.MultiLanguagePath = languageFile; // the site's language file, whose keys the collector's XML names its elements by
            // as the site starts gateway mode (clsGlobals): the users' language and the dashboard's fields
            clsFarmUser.MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(languageFile, "ENGLISH");
            clsMngIns_CommandHelpers.LoadComparisonDisplayFields();
            Gateway = new clsMngIns_WebServerRequests_Gateway("1.0.0.0", log, clsFarmUser.MultiLanguageManagerObj, null, new Dictionary<string, string>());
            clsSvc_RNBL_Gateway.ActivateGateway(new clsGatewayInfo() { GatewayName = GatewayName, GatewayAliasName = "North" });
            var settings = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings;
            settings.ComPort = Line.HostPty;
            settings.Baudrate = 9600;
            settings.DicHousesToScan = new Dictionary<int, string>() { { 1, "" }, { 2, "" } };
            settings.GatewayInternetConnection = eGateway_InternetConnection.Connected;
            // the farmer gets the alarms pushed, through the push service's stand-in
            settings.IsPushEnabled = true;
            settings.LstPushUsers = new List<DalraZo.Core.VelvonoUsers.ServiceContract.clsPushUser> { new DalraZo.Core.VelvonoUsers.ServiceContract.clsPushUser { EmailAddress = "farmer@example.com" } };
            var probe = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            probe.Start();
            clsPushGateway.ServiceUrl = "http://127.0.0.1:" + ((System.Net.IPEndPoint)probe.LocalEndpoint).Port + "/PushNotificationService";
            probe.Stop();
            pushHost = PushNotificationService.PushNotificationStandIn.Open(Push, clsPushGateway.ServiceUrl);

            Gateway.InitializeGateway();
            WaitFor(() => clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(1) && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(2));
        }

        public void Dispose()
        {
            Gateway.CloseSignalRConnection();
            // the engine shut down as the site's end does, and disposed as the gateway does before another (DalraZoCore)
            clsRNBLAPI_Gateway.Shutdown();
            clsRNBLAPI_Gateway.RNBLObj?.Dispose();
            pushHost.Close();
            Line.Dispose();
        }
    }

    public class GatewayStartUpTests : IClassFixture<StartedGateway>, IClassFixture<LocalFtpServer>
    {
        private static readonly clsGatewayRequest<object> request = new clsGatewayRequest<object> { GatewayRequestMetadata = new clsGatewayRequestMetadata { UserAccessType = eAccessType.Admin } };
        private readonly StartedGateway started;
        private readonly LocalFtpServer ftp;

        public GatewayStartUpTests(StartedGateway prmStarted, LocalFtpServer prmFtp)
        {
            started = prmStarted;
            ftp = prmFtp;
        }

        [Fact]
        public void ACollectOfBothHousesAsksThePlatinumForItsHistoryTablesAndUploadsEveryExport()
        {
            clsSvc_Collect.Init(clsRNBLAPI_Gateway.LogManagerObj);
            clsSvc_Collect.SaveCollect(new clsCollectSettings()
            {
                FarmName = "North", FtpHostAddress = "127.0.0.1", FtpPortNumber = ftp.Port, FtpUserName = LocalFtpServer.User, FtpPassword = LocalFtpServer.Password, FtpTargetFolder = "upload",
                ExportTypes = new List<ExportTypeEnum> { ExportTypeEnum.MainScreenText, ExportTypeEnum.Excel, ExportTypeEnum.xml, ExportTypeEnum.json, ExportTypeEnum.xmlSydaNix },
                DeliveryTypes = new List<DeliveryTypeEnum> { DeliveryTypeEnum.Ftp }, SelectedHousesForMainScreenCollection = new List<int> { 1, 2 },
                IsAutoCollect = true, IntervalInMin = 0, IsActiveAlarm = true, IsCollectActiveAlarms = true, IsVFD = true
            }, false);

            Assert.True(clsSvc_Collect.StartCollect());
            StartedGateway.WaitFor(() => clsSvc_Collect.QueLogRecords.Any(e => e.Message == "Collection Process Has Ended."));

            // the Platinum's main screen, alarm history, active alarms, feed quality, drive fans, silos, power meter and (for the Sydanix export) web weights
            var collect = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj;
            Assert.Equal(new[] { 0, 87, 7, 315, 257, 326, 334, 312 }, collect.SelectedHistoryTablesByHouses[1].Keys);
            string[] uploaded = Directory.GetFiles(ftp.UploadFolder).Select(Path.GetFileName).ToArray();
            foreach (string extension in new[] { ".txt", ".xml", ".json" })
                Assert.Contains(uploaded, e => e.EndsWith("_HOUSE_1_RoomNumber_0" + extension));
            // the rows laid in the Platinum's tables, in its export
            JToken export = JObject.Parse(File.ReadAllText(Path.Combine(ftp.UploadFolder, uploaded.Single(e => e.EndsWith("_HOUSE_1_RoomNumber_0.json")))))["XMLExport"];
            Assert.Equal(new[] { "5", "6" }, export["AlarmHistory"].Children<JProperty>().Select(e => (string)e.Value["Day"]));
            Assert.Equal("120", (string)export["FDQ"]["FDQ_FloorEggs"]);
            Assert.Equal(new[] { "1", "2" }, export["JalberaDriveFans"].Children<JProperty>().Select(e => (string)e.Value["JalberaDrive_FanID"]));
            Assert.Equal("7", (string)export["SSC"]["ssc1"]);
            Assert.Equal("250", (string)export["PowerMeter"]["row1"]["PowerMeter_InstantPower"]);
            Assert.StartsWith("1500,", (string)export["WebWeight"]["row1"]["WebWeight1"]);
            // the active alarm read from the Platinum, in its workbook's sheet
            using (var workbook = new ClosedXML.Excel.XLWorkbook(Path.Combine(ftp.UploadFolder, uploaded.Single(e => e.StartsWith("H1_") && e.EndsWith(".xlsx")))))
                Assert.Contains("Alarm_List_12", workbook.Worksheet("ActiveAlarm").Row(2).Cells().Select(e => e.GetString()));
            // the gateway's collect log and its last file of each house
            Assert.Contains(clsSvc_Collect.QueLogRecords, e => e.Message == "Collection process started.");
            Assert.Equal(new[] { 1, 2 }, collect.DicLastCollectFiles.Keys.OrderBy(e => e));
        }

        [Fact]
        public void TheGatewayScansItsHouseAndAChangedCurveValueIsCheckedSavedAndReadBack()
        {
            Assert.IsType<RNBLEngine.clsRNBLEngine>(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[2]);
            // the classic engine cannot stop a scan
            Assert.Throws<NotSupportedException>(() => started.Gateway.CancelHouseScan());

            // a user's connection on the gateway, whose tables the gateway keeps for its later checks and saves
            started.Gateway.AddUserConnection(new clsUserConnection() { SignalrConnectionId = "t-1", FarmUser = new clsFarmUser() { UserName = "farmer", UserToken = "u-1" } });
            clsResponseError error;
            clsResponseCommandData data = clsSvc_RNBL_Gateway.GetCommandData(new GetTableCallArguments("r-1", "t-1", 2, 0, 10, 0, null, false), false, 1, false, null, out error, request);
            Assert.Equal("28", data.dsData.Tables["Data"].Rows[0]["Heat"].ToString());
            clsNumricMinMaxValueObject minMax = clsSvc_RNBL_Gateway.GetMinMaxValue(new GetMinMaxCallArguments("t-1", 2, 10, 0, 0, null, 0), "Heat", null, request);
            Assert.Equal(new[] { "0", "30" }, new[] { minMax.MinValue, minMax.MaxValue });
            clsResponseCommandData checkedData = clsSvc_RNBL_Gateway.CheckValidition(new CheckValidationCallArguments("t-1", 2, 10, "27.5", 0, 0, null, 0), "Heat", null, request);
            Assert.Equal("27.5", checkedData.dsData.Tables["Data"].Rows[0]["Heat"].ToString());

            var change = new clsSaveCommandDataGridChange() { RowNum = 0, FieldName = "Heat", FieldValue = "27.5" };
            clsResponseSaveData saved = clsSvc_RNBL_Gateway.SaveCommandData(new SaveCallArguments(null, "t-1", 2, 0, 10, null, 0), new Dictionary<string, clsSaveCommandDataGridChange>() { { "Heat", change } }, false, false, null, null, out error, request);

            Assert.True(saved.IsSucceed);
            Assert.Equal(StartedGateway.Curve(27.5f), File.ReadAllBytes(started.CurveFile));
            data = clsSvc_RNBL_Gateway.GetCommandData(new GetTableCallArguments("r-2", "t-1", 2, 0, 10, 0, null, false), false, 1, false, null, out error, request);
            Assert.Equal("27.5", data.dsData.Tables["Data"].Rows[0]["Heat"].ToString());
        }

        [Fact]
        public void TheScheduledStatusUpdateHandsTheStatusOfAHouseAUserLooksAtToTheUsersPages()
        {
            var statuses = new System.Collections.Concurrent.BlockingCollection<clsControllerStatusResponse>();
            clsMngIns_WebServerRequests_Gateway.OnControllerStatusChanged += (house, room, status, helpers) => statuses.Add(status);
            started.Gateway.AddUserConnection(new clsUserConnection() { SignalrConnectionId = "t-2", ConnectedHouseNumber = 2, FarmUser = new clsFarmUser() { UserName = "farmer", UserToken = "u-2" } });
            // a table read takes the house off its main screen, where the status comes with the main screen
            clsResponseError error;
            clsSvc_RNBL_Gateway.GetCommandData(new GetTableCallArguments("r-3", "t-2", 2, 0, 10, 0, null, false), false, 1, false, null, out error, request);

            new clstskUpdateControllerStatus(started.Gateway).Execute();

            clsControllerStatusResponse response;
            Assert.True(statuses.TryTake(out response, 20000));
            Assert.Equal(2, response.HouseNumber);
        }

        [Fact]
        public void ThePlatinumsActiveAlarmReadByTheGatewayIsPushedToItsPushUsers()
        {
            started.Gateway.UpdateUnifiedDashboard_ScheduledTask(); // the houses' main screens, if the scan's read had not yet come
            StartedGateway.WaitFor(() => started.Push.Received.Count > 0);

            var received = started.Push.Received.Single();
            Assert.Equal("farmer@example.com", received.UserId);
            Assert.Contains("House Number: 1", received.Message);
        }
    }
}
