using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Web;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.Collect;
using DalraZo.GatewayBL;
using DalraZo.GatewayBL.Collect;
using DalraZo.GatewayBL.Communicator;
using DalraZo.GatewayBL.ScheduledTasks;
using DalraZo.TestCommbox.BL.Tests;
using Microsoft.Win32;
using Newtonsoft.Json;
using SelleTor.Model;
using Xunit;

namespace DalraZo.GatewayBL.Tests
{
    /// <summary>The gateway's jobs against stand-ins on 127.0.0.1: the central site's AllServices.svc, Communicator II's alarm service, an FTP server.</summary>
    public class GatewayJobsTests : IDisposable
    {
        private readonly LocalHttpServer webSite;
        private readonly List<string> paths = new List<string>();

        public GatewayJobsTests()
        {
            webSite = new LocalHttpServer((path, body) =>
            {
                lock (paths) paths.Add(path);
                if (path.EndsWith("/RegisterGatewayToWeb")) return "{\"objID\":31,\"lstValidationNotifications\":[]}";
                if (path.EndsWith("/GetGatewayAccounts")) return "[{\"AccountID\":5,\"AccountName\":\"North farm\"}]";
                if (path.EndsWith("/GetServerDate")) return DateTime.Now.AddHours(1).Ticks.ToString();
                if (path.EndsWith("/SetAlarmSystemNotification")) return "{\"LstErrors\":[]}";
                if (path.EndsWith("/SendAlarmsEmail")) return "{\"reponseObj\":{\"LstErrors\":[]}}";
                if (path.EndsWith("/GetAvailableLorviNors")) return "{\"reponseObj\":{\"IsNewVersionAvailable\":" + body.Contains("\"prmProductTypeID\":2").ToString().ToLower() + "}}";
                if (path.EndsWith("/LorviNor_SetMachineName")) return "{\"reponseObj\":" + body.Contains("FARM-2").ToString().ToLower() + "}";
                return "";
            });
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.WebServerURL = webSite.BaseUrl;
            clsMngStat_AppSettings.LatestWebServerURLSuffix = "Latest";
            clsMngStat_AppSettings.IsConnectToWeb = true;
            clsMngStat_AppSettings.AlarmSystemURL = webSite.BaseUrl + "AlarmSystem";
            clsMngStat_AppSettings.LorviNorServiceURL = webSite.BaseUrl + "LorviNor/Services/AllServices.svc";
            clsMngStat_AppSettings.LorviNorPath = Path.GetTempPath();
            clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationFunctionName = "SetAlarmSystemNotification";
            clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationRequestedType = "RequestedType";
            clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationMyDataSet = "MyDataSet";
            clsMngStat_AppSettings.GatewayDBFolder = Path.Combine(Path.GetTempPath(), "h041-" + Guid.NewGuid().ToString("N"));
            clsMngStat_AppSettings.RNBLWorkingFolder = clsMngStat_AppSettings.GatewayDBFolder;
            clsMngStat_AppSettings.LogFileName = Path.Combine(clsMngStat_AppSettings.GatewayDBFolder, "gateway.txt");
            clsMngStat_AppSettings.MaxLogFileSizeInMegabytes = 5;
            clsMngStat_AppSettings.LogDetailsMode = "Normal";
            clsMngStat_GatewayDB.LoadDB();
            clsSvc_RNBL_Gateway.LogManagerObj = new clsMngIns_Log();
            clsSvc_RNBL_Gateway.LogManagerObj.Init();
            clsSvc_RNBL_Gateway.LogManagerObj.SetMainLogger();
            Registry.SetValue(clsCryptoHelper.KeyPath, clsCryptoHelper.KeyName, "farm-test-key");
        }

        public void Dispose()
        {
            webSite.Dispose();
        }

        [Fact]
        public void SavingTheAccountsRegistersTheGatewayOnTheCentralSiteAndKeepsItsAccounts()
        {
            var gatewayInfo = new clsGatewayInfo() { GatewayName = "ABCDEF123456", GatewayAliasName = "North", RegionUrl = webSite.BaseUrl };
            clsCheckLoginResult result = clsSvc_RNBL_Gateway.SaveGatewayAccounts(gatewayInfo, "user-token", new List<int>() { 5 }, null, "en");

            Assert.Equal(eCheckLoginResultCode.Ok, result.ResultCode);
            Assert.Contains(paths, e => e.EndsWith("/Services/AllServices.svc/RegisterGatewayToWeb"));
            var accounts = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicAccounts;
            Assert.Equal("North farm", accounts[5].AccountName);
            Assert.Equal(eGateway_InternetConnection.Wired, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayInternetConnection);
        }

        [Fact]
        public void TheMachineIsRenamedThroughTheUpdaterSite()
        {
            Assert.True(clsSvc_RNBL_Gateway.SetMachineName("FARM-2"));
            Assert.Contains(webSite.Requests, e => e.Key == "/LorviNor/Services/AllServices.svc/LorviNor_SetMachineName" && e.Value.Contains("\"prmNewMachineName\":\"FARM-2\""));
            Assert.False(clsSvc_RNBL_Gateway.SetMachineName("OTHER"));

            // an offline gateway, with no central site's address, is renamed all the same
            clsMngStat_AppSettings.WebServerURL = null;
            Assert.True(clsSvc_RNBL_Gateway.SetMachineName("FARM-2"));
            clsMngStat_AppSettings.WebServerURL = webSite.BaseUrl;
        }

        [Fact]
        public void TheGatewayAsksTheCentralSiteForANewerVersion()
        {
            var gateway = new clsMngIns_WebServerRequests_Gateway("1.0.0.0", clsSvc_RNBL_Gateway.LogManagerObj, null, null, new Dictionary<string, string>());
            bool? isNewVersionAvailable = null;
            clsMngIns_WebServerRequests_Gateway.OnGatewayNewVersionAvailableEventHandler handler = e => isNewVersionAvailable = e;
            clsMngIns_WebServerRequests_Gateway.OnGatewayNewVersionAvailable += handler;
            try
            {
                gateway.CheckNewVersionAvailable();
            }
            finally
            {
                clsMngIns_WebServerRequests_Gateway.OnGatewayNewVersionAvailable -= handler;
            }

            Assert.True(isNewVersionAvailable);
            Assert.Contains(paths, e => e == "/Latest/Services/AllServices.svc/GetAvailableLorviNors");
            Assert.True(clsMngStat_GatewayDB.GatewayData.GatewayData_RuntimeData.AvailableLorviNors.IsNewVersionAvailable);
        }

        [Fact]
        public void AlarmSettingsAreKeptAndSentToCommunicatorII()
        {
            clsMngStat_Communicator.Init(clsSvc_RNBL_Gateway.LogManagerObj);
            var notifications = clsMngStat_Communicator.SaveAlarmSettings(new clsAlarmSettings());

            Assert.Empty(notifications);
            Assert.NotNull(clsMngStat_GatewayDB.AlarmSettingsObj);
            string query = webSite.Requests.Last(e => e.Key.StartsWith("/AlarmSystem/SetAlarmSystemNotification")).Key;
            var values = HttpUtility.ParseQueryString(new Uri(webSite.BaseUrl + query.TrimStart('/')).Query);
            Assert.Equal(((int)eAlarmSystemDataTypes.Communicator).ToString(), values["RequestedType"]);
            DataSet sent = clsCryptoHelper.DecryptToDataSet(values["MyDataSet"]);
            Assert.Equal("clsAlarmSettings", sent.Tables[0].TableName);
        }

        [Fact]
        public void TheCommunicatorsAlarmMailIsHandedToTheCentralSiteToSend()
        {
            clsMngIns_CommandHelpers scannedHouses = clsRNBLAPI_Gateway.CommandHelpers;
            try
            {
                clsRNBLAPI_Gateway.CommandHelpers = new clsMngIns_CommandHelpers(clsSvc_RNBL_Gateway.LogManagerObj) { GatewayInfo = new clsGatewayInfo() { GatewayName = "ABCDEF123456", GatewayAliasName = "North" } };
                var mails = new DataSet();
                mails.Tables.Add("Emails").Columns.Add("Address");
                mails.Tables[0].Columns.Add("Content");
                mails.Tables[0].Rows.Add("farmer@example.com", "House 1: high temperature");

                // as the communicator sends it (ClsConnectToWebApp.SendEmailToWebApp) and the site hands it on (AllServices.SetData)
                clsMngStat_Communicator.SetData(eAlarmSystemDataTypes.SendEmailData, clsCryptoHelper.EncryptFromDataSet(mails));
            }
            finally
            {
                clsRNBLAPI_Gateway.CommandHelpers = scannedHouses;
            }

            var request = JsonConvert.DeserializeObject<Dictionary<string, clsAlarmSystemWebRequest>>(webSite.Requests.Single(e => e.Key == "/Services/AllServices.svc/SendAlarmsEmail").Value)["prmSendAlarmsEmailRequest"];
            Assert.Equal("ABCDEF123456", request.GatewayName);
            Assert.Equal("farmer@example.com", clsCryptoHelper.DecryptToDataSet(request.DataStr).Tables[0].Rows[0]["Address"]);
        }

        [Fact]
        public void TheCommunicatorsStartUpRequestsGetTheFarmNameAndHouses()
        {
            var settings = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings;
            settings.GatewayAliasName = "North";
            settings.DicHousesToScan = new Dictionary<int, string>() { { 1, "" }, { 2, "" } };

            // as the communicator asks at its start (ClsConnectToWebApp.GetData) and the site answers it (AllServices.GetData)
            DataSet startUp = clsCryptoHelper.DecryptToDataSet(clsMngStat_Communicator.GetDataEncryptedForComm(eAlarmSystemDataTypes.StartUpTables));
            Assert.Equal("North", startUp.Tables["Settings"].Select("key = 'FarmName'").Single()["value"]);
            DataSet houses = clsCryptoHelper.DecryptToDataSet(clsMngStat_Communicator.GetDataEncryptedForComm(eAlarmSystemDataTypes.GetHouseNumbersToScan));
            Assert.Equal(new[] { "1", "2" }, houses.Tables["HouseNumbersToScan"].Rows.Cast<DataRow>().Select(e => e["HouseNumber"].ToString()));
        }

        [Fact]
        public void TheCollectSettingsAreSavedOnlyWhenTheFtpServerTakesAFile()
        {
            string ftpRoot = Path.Combine(clsMngStat_AppSettings.GatewayDBFolder, "ftp");
            Directory.CreateDirectory(ftpRoot);
            int port = freePort();
            using (Process ftp = Process.Start(new ProcessStartInfo("/usr/bin/python3", string.Format("-c \"from pyftpdlib.authorizers import DummyAuthorizer; from pyftpdlib.handlers import FTPHandler; from pyftpdlib.servers import FTPServer; a=DummyAuthorizer(); a.add_user('farm','pw','{0}',perm='elradfmw'); h=FTPHandler; h.authorizer=a; FTPServer(('127.0.0.1',{1}),h).serve_forever()\"", ftpRoot, port)) { UseShellExecute = false }))
            {
                try
                {
                    waitForPort(port);
                    clsSvc_Collect.Init(clsSvc_RNBL_Gateway.LogManagerObj);
                    clsCollectSettings settings = ftpSettings(port, "wrong");
                    Assert.NotEmpty(clsSvc_Collect.SaveCollect(settings, true));
                    Assert.NotEqual(port, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.FtpPortNumber);

                    settings = ftpSettings(port, "pw");
                    Assert.Empty(clsSvc_Collect.SaveCollect(settings, true));
                    Assert.Equal(port, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.FtpPortNumber);
                }
                finally
                {
                    ftp.Kill();
                }
            }
        }

        [Fact]
        public void TheTimeGapTaskMeasuresTheCentralSiteClock()
        {
            var gateway = new clsMngIns_WebServerRequests_Gateway("1.0.0.0", clsSvc_RNBL_Gateway.LogManagerObj, null, null, new Dictionary<string, string>());
            gateway.GatewayData = clsMngStat_GatewayDB.GatewayData;
            new clstskUpdateServerGatewayTimeGap(gateway).Execute();

            Assert.InRange(clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj.ServerGatewayTimeGapInMs, 3590000, 3610000);
            Assert.True(clsSvc_RNBL_Gateway.IsGatewayConnectedToTheInternet);
        }

        [Fact]
        public void ActivatingTheGatewayLogsItsAdministratorInAndFarmUsersLogInWithTheirPassword()
        {
            Assert.False(clsMngStat_GatewayDB.IsGatewayActivated);
            clsCheckLoginResult activation = clsSvc_RNBL_Gateway.ActivateGateway(new clsGatewayInfo() { GatewayName = "ABCDEF123456", GatewayAliasName = "North" });
            Assert.True(clsMngStat_GatewayDB.IsGatewayActivated);
            Assert.True(activation.FarmUser.IsFarmAdmin);

            clsMngStat_GatewayDB.SaveFarmUser(new clsFarmUser() { UserName = "farmer", Password = "pw", IsActive = true, Language = "en" });
            clsCheckLoginResult login = clsSvc_RNBL_Gateway.Login("farmer", "pw", "en");
            Assert.Equal(eCheckLoginResultCode.Ok, login.ResultCode);
            Assert.Equal("ABCDEF123456", login.FarmUser.GatewayName);
        }

        [Fact]
        public void InSimulationModeTheMenuAndTheMainTableComeFromTheSimulationFiles()
        {
            clsMngStat_AppSettings.IsUsingSimulation = true;
            clsMngStat_AppSettings.SimulationsPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Simulations") + Path.DirectorySeparatorChar;
            clsMngIns_CommandHelpers scannedHouses = clsRNBLAPI_Gateway.CommandHelpers;
            try
            {
                clsRNBLAPI_Gateway.CommandHelpers = new clsMngIns_CommandHelpers(clsSvc_RNBL_Gateway.LogManagerObj);
                clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces = new System.Collections.Concurrent.ConcurrentDictionary<int, clsMngIns_HouseWorkSpace>();
                clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[1] = new clsMngIns_HouseWorkSpace();

                Velvono.Interfaces.Models.clsMenuItem menu = clsSvc_RNBL_Gateway.GetMenu(new Velvono.Interfaces.Models.GetControllerMenuLayoutCallArguments("r-1", "t-1", 1, 0, null));
                Assert.Equal(new[] { "Main", "Silo" }, menu.SubMenus.Select(e => e.MenuName).ToArray());
                Assert.Same(menu, clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[1].Menu);

                DalraZo.Helpers.Services.clsResponseError error;
                clsResponseCommandData data = clsSvc_RNBL_Gateway.GetCommandData(new Velvono.Interfaces.Models.GetTableCallArguments("r-2", "t-1", 1, 0, clsRNBLAPI.C_MainTable, 0, null, false), false, 1, false, null, out error, null);
                Assert.Equal(21L, Convert.ToInt64(data.dsData.Tables["General"].Rows[0]["GrowthDay"]));

                Assert.Null(clsSvc_RNBL_Gateway.GetCommandData(new Velvono.Interfaces.Models.GetTableCallArguments("r-3", "t-1", 2, 0, clsRNBLAPI.C_MainTable, 0, null, false), false, 1, false, null, out error, null));
            }
            finally
            {
                clsMngStat_AppSettings.IsUsingSimulation = false;
                clsRNBLAPI_Gateway.CommandHelpers = scannedHouses;
            }
        }

        [Fact]
        public void TheFeedCastDeviceIsReadFromItsLocalService()
        {
            // the FeedCast service's own address on this machine (clsMngInsExternalDevice_FeedCast.EndPointUrl)
            using (var feedCast = new LocalHttpServer((path, body) => path == "/LBSService/FeedCast_LastRead" ? "{\"FeedCast_Status\":\"OK\"}" : null, 34568))
            {
                Dictionary<string, string> read = DalraZo.GatewayBL.ExternalDevices.clsMngStat_ExternalDevicesManager.ReadExternalDevice(new Dictionary<string, string>() { { "DeviceType", "FeedCast" } });
                Assert.Equal("true", read["IsOK"]);
                Assert.Contains("FeedCast_Status", read["Data"]);
            }
            Dictionary<string, string> unknown = DalraZo.GatewayBL.ExternalDevices.clsMngStat_ExternalDevicesManager.ReadExternalDevice(new Dictionary<string, string>() { { "DeviceType", "Scale" } });
            Assert.Equal("false", unknown["IsOK"]);
        }

        private static clsCollectSettings ftpSettings(int prmPort, string prmPassword)
        {
            return new clsCollectSettings()
            {
                IsAutoCollect = true,
                FtpHostAddress = "127.0.0.1",
                FtpPortNumber = prmPort,
                FtpUserName = "farm",
                FtpPassword = prmPassword,
                FtpTargetFolder = "",
                DeliveryTypes = new List<DeliveryTypeEnum>() { DeliveryTypeEnum.Ftp },
                ExportTypes = new List<ExportTypeEnum>() { ExportTypeEnum.xml },
            };
        }

        private static int freePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private static void waitForPort(int prmPort)
        {
            for (int i = 0; i < 50; i++)
            {
                try { using (new TcpClient("127.0.0.1", prmPort)) return; }
                catch (SocketException) { Thread.Sleep(100); }
            }
        }
    }
}
