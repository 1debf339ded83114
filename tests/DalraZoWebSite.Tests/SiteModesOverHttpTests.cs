using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;
using Npgsql;
using Xunit;

namespace DalraZoWebSite.Tests
{
    // Sites of the given modes from their start, each under fastcgi-mono-server4 behind its nginx on free local ports, their folders made here.
    public class SiteModesOverHttpTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "dalrazohttp_" + Guid.NewGuid().ToString("N"));
        private readonly System.Collections.Generic.List<Process> _fastCgis = new System.Collections.Generic.List<Process>();
        private readonly System.Collections.Generic.List<Process> _nginxes = new System.Collections.Generic.List<Process>();
        private readonly System.Collections.Generic.List<string> _nginxArgs = new System.Collections.Generic.List<string>();
        private readonly System.Collections.Generic.List<string[]> _fastCgiArgs = new System.Collections.Generic.List<string[]>();

        public static string FindTool(string prmName)
        {
            return new[] { "/usr/bin/", "/usr/sbin/", "/usr/local/bin/", "/usr/local/sbin/" }.Select(d => d + prmName).FirstOrDefault(File.Exists);
        }

        private static void copyFolder(string prmFrom, string prmTo)
        {
            foreach (string file in Directory.GetFiles(prmFrom, "*", SearchOption.AllDirectories))
            {
                string target = Path.Combine(prmTo, file.Substring(prmFrom.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(file, target, true);
            }
        }

        private static Process start(string prmFile, string prmArgs, string prmPreload = null)
        {
            var info = new ProcessStartInfo(prmFile, prmArgs) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (prmPreload != null) info.EnvironmentVariables["LD_PRELOAD"] = prmPreload;
            Process p = Process.Start(info);
            p.OutputDataReceived += (s, e) => { };
            p.ErrorDataReceived += (s, e) => { };
            p.BeginOutputReadLine();
            p.BeginErrorReadLine();
            return p;
        }

        private static JObject post(string prmUrl, string prmJson, string prmUserToken = null, string prmFarmConnectionToken = null, string prmConnectionId = null)
        {
            using (var client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/json";
                if (prmUserToken != null) client.Headers["userToken"] = prmUserToken;
                if (prmFarmConnectionToken != null) client.Headers["farmConnectionToken"] = prmFarmConnectionToken;
                if (prmConnectionId != null) client.Headers["connectionId"] = prmConnectionId;
                return JObject.Parse(client.UploadString(prmUrl, prmJson));
            }
        }

        /// <summary>Lays the site as its start command does (README), with the mode's folders under this test's root; returns the services' URL.</summary>
        private string startSite(string prmModeConfig, string prmModeFolder, string prmConnectionString = null, string prmComPort = null, string prmCentralSite = null)
        {
            string root = Path.Combine(_root, prmModeFolder);
            string source = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(source, "DalraZoWebSite"))) source = Path.GetDirectoryName(source.TrimEnd('/'));
            source = Path.Combine(source, "DalraZoWebSite");
            string site = Path.Combine(root, "site");
            foreach (string folder in new[] { "bin", "GeneralResources", "HtmlEmailsTemplates" }) copyFolder(Path.Combine(source, "src", folder), Path.Combine(site, folder));
            Directory.CreateDirectory(Path.Combine(site, "Services"));
            foreach (string file in new[] { "Global.asax", "Web.config", "Services/AllServices.svc", "Services/InternalServices.svc" })
                File.Copy(Path.Combine(source, "src", file), Path.Combine(site, file));

            int webPort = SelleTor.Tests.LocalFtpServer.FreePort(), fastCgiPort = SelleTor.Tests.LocalFtpServer.FreePort();
            string modeConfig = File.ReadAllText(Path.Combine(source, "src", "RuntimeModes", prmModeConfig))
                .Replace("\\var\\lib\\dalrazo\\" + prmModeFolder + "\\", root.Replace('/', '\\') + "\\")
                // the central site is this site in web mode; a gateway's central site is the one given, else a port where nothing answers (a call to itself would wait on itself)
                .Replace("http://127.0.0.1:8081/", prmModeFolder == "web" ? "http://127.0.0.1:" + webPort + "/" : prmCentralSite ?? "http://127.0.0.1:" + SelleTor.Tests.LocalFtpServer.FreePort() + "/")
                // the gateway communication service's and the parser's folders (README: /tmp/velvono), this test's own
                .Replace("/tmp/velvono", Path.Combine(_root, "velvono")).Replace("\\tmp\\velvono\\", Path.Combine(_root, "velvono").Replace('/', '\\') + "\\");
            if (prmComPort != null)
                modeConfig = modeConfig.Replace("/tmp/farm/ttyHost", prmComPort);
            if (prmConnectionString != null)
                modeConfig = modeConfig.Replace("Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm;Username=farm;Password=farm", prmConnectionString);
            File.WriteAllText(Path.Combine(site, "RuntimeMode.config"), modeConfig);
            Directory.CreateDirectory(Path.Combine(root, "ServiceActivator"));

            Directory.CreateDirectory(Path.Combine(root, "nginx"));
            File.WriteAllText(Path.Combine(root, "nginx", "nginx.conf"), File.ReadAllText(Path.Combine(source, "nginx-dalrazo.conf"))
                .Replace("127.0.0.1:8081;", "127.0.0.1:" + webPort + ";").Replace("127.0.0.1:9081;", "127.0.0.1:" + fastCgiPort + ";")
                .Replace("listen 127.0.0.1:8080;", "listen 127.0.0.1:" + SelleTor.Tests.LocalFtpServer.FreePort() + ";").Replace("listen 127.0.0.1:8082;", "listen 127.0.0.1:" + SelleTor.Tests.LocalFtpServer.FreePort() + ";"));
            _nginxArgs.Add($"-p {root}/nginx -c {root}/nginx/nginx.conf");
            _nginxes.Add(start(FindTool("nginx"), _nginxArgs.Last() + " -g \"daemon off;\""));
            // the engine opens the controller stand-in's pseudo-terminal as a serial port (README)
            _fastCgiArgs.Add(new[] { $"/applications=/:{site} /socket=tcp:127.0.0.1:{fastCgiPort}", Path.Combine(site, "bin", "libptymodemlines.so") });
            _fastCgis.Add(start(FindTool("fastcgi-mono-server4"), _fastCgiArgs.Last()[0], _fastCgiArgs.Last()[1]));
            return $"http://127.0.0.1:{webPort}/Services/AllServices.svc/";
        }

        /// <summary>The site started as the given one, stopped and started again on its folders (a restart of the machine).</summary>
        private void restartSite(int prmIndex)
        {
            _fastCgis[prmIndex].Kill();
            _fastCgis[prmIndex].WaitForExit(10000);
            _fastCgis[prmIndex] = start(FindTool("fastcgi-mono-server4"), _fastCgiArgs[prmIndex][0], _fastCgiArgs[prmIndex][1]);
        }

        /// <summary>The first call, made once the site answers: its start (Global.Application_Start, clsGlobals.Init) runs on it.</summary>
        private static JObject waitForJsGlobals(string prmServices)
        {
            for (int i = 0; i < 120; i++)
            {
                try { return post(prmServices + "JsGlobals_GetJsGlobals", "{}"); }
                catch (WebException) { Thread.Sleep(500); }
            }
            return null;
        }

        /// <summary>The controller's menu, once the engine has found it on the line.</summary>
        private static JToken waitForMenu(string prmServices, int prmHouseNumber, string prmUserToken = null)
        {
            for (int i = 0; i < 120; i++)
            {
                JToken menu = post(prmServices + "RNBL_GetMenu", new JObject { ["prmGetMenuParams"] = new JObject { ["HouseNumber"] = prmHouseNumber, ["RoomNumber"] = 0, ["ClientLanguageIndex"] = 1 } }.ToString(), prmUserToken)["reponseObj"];
                if (menu != null && menu.Type != JTokenType.Null && menu["SubMenus"].HasValues) return menu;
                Thread.Sleep(500);
            }
            return null;
        }

        private static JObject login(string prmServices, string prmUsername, string prmPassword)
        {
            return post(prmServices + "Login", new JObject { ["prmUsername"] = prmUsername, ["prmPassword"] = prmPassword, ["prmIsNativeAppLogin"] = false }.ToString());
        }

        public void Dispose()
        {
            for (int i = 0; i < _nginxes.Count; i++)
            {
                Process.Start(FindTool("nginx"), _nginxArgs[i] + " -s stop").WaitForExit(10000);
                if (!_nginxes[i].WaitForExit(10000)) _nginxes[i].Kill();
            }
            foreach (Process fastCgi in _fastCgis.Where(p => !p.HasExited))
            {
                try { fastCgi.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } // it ended by itself meanwhile
                fastCgi.WaitForExit(10000);
            }
            try { Directory.Delete(_root, true); } catch (IOException) { }
        }

        /// <summary>The central site's own database on the PostgreSQL stand-in, laid anew; returns its connection string.</summary>
        private static string layCentralDatabase()
        {
            string connectionString = Environment.GetEnvironmentVariable("FARM_WEBSITE_DB_CONNECTION")
                ?? "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm_website;Username=farm;Password=farm";
            string stubs = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(stubs, "stubs"))) stubs = Path.GetDirectoryName(stubs.TrimEnd('/'));
            using (var conn = new NpgsqlConnection(connectionString.Substring(connectionString.IndexOf(';') + 1)))
            {
                conn.Open();
                foreach (string file in new[] { "schema.sql", "webapp.sql" })
                    using (var cmd = new NpgsqlCommand(File.ReadAllText(Path.Combine(stubs, "stubs", "sqlserver-postgres", file)), conn))
                        cmd.ExecuteNonQuery();
            }
            return connectionString;
        }

        [Fact]
        public void WebMode_SignupLoginAndFailedLogin_OverHttp()
        {
            string services = startSite("CentralWeb.config", "web", layCentralDatabase());
            JObject globals = waitForJsGlobals(services);
            Assert.NotNull(globals);
            Assert.Contains("ENGLISH", globals["reponseObj"]["Languages"].Select(l => (string)l["LanguageName"]));

            JObject signup = post(services + "Signup", new JObject { ["prmUserName"] = "Farmer", ["prmUserEmail"] = "farmer@example.com", ["prmPassword"] = "Secret-1" }.ToString());
            Assert.Equal("farmer@example.com", (string)signup["reponseObj"]["FarmUser"]["EmailAddress"]);

            JObject ok = login(services, "farmer@example.com", "Secret-1");
            Assert.Equal(0, (int)ok["reponseObj"]["ResultCode"]);
            Assert.False(string.IsNullOrEmpty((string)ok["reponseObj"]["FarmUser"]["UserToken"]));

            JObject failed = login(services, "farmer@example.com", "wrong");
            Assert.NotEqual(0, (int)failed["reponseObj"]["ResultCode"]);
            Assert.Equal(JTokenType.Null, failed["reponseObj"]["FarmUser"].Type);
        }

        [Fact]
        public void CentralSiteAndGateway_AUserJoinsTheGatewayAndReadsItsControllerThroughTheCentralSite_OverHttp()
        {
            using (var line = new ControllerLine(2))
            {
                string database = layCentralDatabase();
                string central = startSite("CentralWeb.config", "web", database);
                Assert.NotNull(waitForJsGlobals(central));
                string centralSite = central.Substring(0, central.IndexOf("Services/"));
                // the farmer's account on the central site; the gateway's combox registered there at the factory, its serial number on the gateway
                post(central + "Signup", new JObject { ["prmUserName"] = "Farmer", ["prmUserEmail"] = "farmer@example.com", ["prmPassword"] = "Secret-1" }.ToString());
                string userToken = (string)login(central, "farmer@example.com", "Secret-1")["reponseObj"]["FarmUser"]["UserToken"];
                post(central + "CreateAccount", new JObject { ["prmAccountName"] = "Farms", ["prmAccountPassword"] = "pw" }.ToString(), userToken);
                int accountID = (int)post(central + "GetUserAccountsHierarchy", new JObject { ["prmIsActive"] = true }.ToString(), userToken)["reponseObj"][0]["AccountID"];
                string serial = "GW" + Guid.NewGuid().ToString("N").Substring(0, 10);
                post(central + "TestRunner_RegisterCombox", new JObject { ["prmComments"] = "factory", ["prmSerialNumber"] = serial, ["prmVersionNumber"] = "5.1" }.ToString(), userToken);
                Directory.CreateDirectory(Path.Combine(_root, "gateway", "DB"));
                File.WriteAllText(Path.Combine(_root, "gateway", "DB", "ComboxSerialNumber.txt"), serial);

                string gateway = startSite("Gateway.config", "gateway", database, prmCentralSite: centralSite);
                Assert.NotNull(waitForJsGlobals(gateway));
                // the gateway's activation form: the farm's settings, then (below) the accounts it joins on the central site
                var farm = new JObject { ["GatewayAliasName"] = "North", ["ComPort"] = line.HostPty, ["Baudrate"] = 9600, ["MaxHousesToScan"] = 2, ["DicHousesToScan"] = new JObject { ["2"] = "" } };
                JObject activated = post(gateway + "ActivateGateway", new JObject { ["prmGatewayInfo"] = farm }.ToString());
                string adminToken = (string)activated["reponseObj"]["FarmUser"]["UserToken"];
                Assert.Contains("Temperature", waitForMenu(gateway, 2, adminToken).ToString());

                // the gateway is joined to the farmer's account on the central site, and links to its hub
                farm["GatewayName"] = serial;
                farm["RegionUrl"] = centralSite;
                // the settings page has turned push on for the farmer
                farm["IsPushEnabled"] = true;
                farm["LstPushUsers"] = new JArray(new JObject { ["EmailAddress"] = "farmer@example.com", ["UserDisplayName"] = "Farmer", ["CreatedDT"] = "/Date(1700000000000)/" });
                post(gateway + "SaveGatewayInfo", new JObject { ["prmGatewayInfo"] = farm }.ToString(), adminToken);
                // a link with a token the central site refuses shows the central site's reason at the gateway
                JObject refused = post(gateway + "SaveGatewayAccounts", new JObject
                {
                    ["prmGatewayInfo"] = farm, ["prmActivationUserToken"] = "not-a-token", ["prmLstAccountIDs"] = new JArray(accountID), ["prmGatewayCodeToRepalce"] = null
                }.ToString(), adminToken);
                Assert.Equal("The activation user token is not valid", (string)refused["reponseObj"]["ResultMessage"]);
                JObject joined = post(gateway + "SaveGatewayAccounts", new JObject
                {
                    ["prmGatewayInfo"] = farm,
                    ["prmActivationUserToken"] = userToken, ["prmLstAccountIDs"] = new JArray(accountID), ["prmGatewayCodeToRepalce"] = null
                }.ToString(), adminToken);
                Assert.Equal(0, (int)joined["reponseObj"]["ResultCode"]);
                Assert.Equal(true, (bool?)post(gateway + "JsGlobals_GetJsGlobals", "{}", adminToken)["reponseObj"]["GatewayInfo"]["IsActivated"]);

                JObject connected = null;
                for (int i = 0; i < 120 && (connected == null || (int)connected["reponseObj"]["ResultCode"] != 0); i++, Thread.Sleep(500))
                    connected = post(central + "ConnectToGateway", new JObject { ["prmGatewayCode"] = serial, ["prmGatewayAliasName"] = "North" }.ToString(), userToken);
                Assert.Equal(0, (int)connected["reponseObj"]["ResultCode"]);
                string farmConnectionToken = (string)connected["reponseObj"]["FarmConnectionInfo"]["ConnectionToken"];

                // the temperature curve's first day, read through the central site from the gateway's controller
                JObject data = post(central + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = new JObject
                {
                    ["HouseNumber"] = 2, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0
                } }.ToString(), userToken, farmConnectionToken);
                Assert.Equal("30", (string)data["reponseObj"]["dsData"]["Data"][0]["Vent"]);

                // the gateway's farm users, asked through the central site
                Assert.Equal("admin", (string)post(central + "GetFarmUsers", "{}", userToken, farmConnectionToken)["reponseObj"][0]["UserName"]);
                // a collected file asked through the central site: the gateway's answer comes back
                Assert.NotNull(post(central + "Collect_DownloadFile", new JObject { ["prmFileName"] = "collect.txt" }.ToString(), userToken, farmConnectionToken)["reponseObj"]);

                // the farm's rescan asked through the central site, and its scan status from the gateway
                post(central + "InitializeVelvonoNet", new JObject { ["prmMaxHousesToScan"] = 2, ["prmListOfHousesToRescan"] = new JArray(2) }.ToString(), userToken, farmConnectionToken);
                JToken scan = null;
                // the rescan reaches the gateway through the central site's hub: until the gateway takes it, the status is the one before it
                for (int i = 0; i < 120 && (scan == null || scan.Type == JTokenType.Null || (bool)scan["IsScanningFarmHouses"] || scan.SelectToken("DicHouses['2_0'].Type") == null); i++, Thread.Sleep(500))
                    scan = post(central + "GetHouseScanStatus", "{}", userToken, farmConnectionToken)["reponseObj"];
                Assert.Equal("AC2000_BROILER", (string)scan["DicHouses"]["2_0"]["Type"]);
                // the gateway's push settings, as the central site holds them
                JToken linked = post(central + "JsGlobals_GetJsGlobals", "{}", userToken, farmConnectionToken)["reponseObj"]["GatewayInfo"];
                Assert.Equal(true, (bool?)linked["IsPushEnabled"]);
                Assert.Equal("farmer@example.com", (string)linked.SelectToken("LstPushUsers[0].EmailAddress"));

                // a user invited to the account accepts, and reaches the farm at once
                post(central + "SaveAccountInvitedUsers", new JObject
                {
                    ["prmLstAccountUsers"] = new JArray(new JObject { ["UserEmailAddress"] = "guest@example.com", ["AccessTypeID"] = 2, ["IsAdded"] = true, ["IsActive"] = true }), ["prmAccountID"] = accountID
                }.ToString(), userToken);
                post(central + "Signup", new JObject { ["prmUserName"] = "Guest", ["prmUserEmail"] = "guest@example.com", ["prmPassword"] = "Secret-2" }.ToString());
                string guestToken = (string)login(central, "guest@example.com", "Secret-2")["reponseObj"]["FarmUser"]["UserToken"];
                // the account's invitations go to its members, not to the guest before he joins
                string account = new JObject { ["prmAccountID"] = accountID }.ToString();
                Assert.Equal("guest@example.com", (string)post(central + "GetAccountInvitedUsers", account, userToken)["reponseObj"][0]["UserEmailAddress"]);
                Assert.Empty(post(central + "GetAccountInvitedUsers", account, guestToken)["reponseObj"]);
                JToken invitation = post(central + "GetUserPendingInvitations", "{}", guestToken)["reponseObj"][0];
                invitation["ActivationResponseTypeID"] = 1;
                post(central + "SavePendingInvitations", new JObject { ["prmLstPendingInvitations"] = new JArray(invitation) }.ToString(), guestToken);
                Assert.Equal(0, (int)post(central + "ConnectToGateway", new JObject { ["prmGatewayCode"] = serial, ["prmGatewayAliasName"] = "North" }.ToString(), guestToken)["reponseObj"]["ResultCode"]);

                // the user's page on the farm's dashboard (no house) links to the central site's push hub, and the houses' dashboards come live
                var dashboard = new System.Threading.Tasks.TaskCompletionSource<JToken[]>();
                using (var push = new HubConnection(centralSite,
                    new System.Collections.Generic.Dictionary<string, string> { ["userToken"] = userToken, ["farmConnectionToken"] = farmConnectionToken, ["houseNumber"] = "-1" }))
                {
                    push.CreateHubProxy("notificationsServices").On<JToken, JToken>("onHouseDashboardDataChanged", (farmData, gatewayInfo) =>
                    {
                        if (farmData?["FarmHouses"] is JArray houses && houses.Count > 0) dashboard.TrySetResult(new[] { houses[0], gatewayInfo });
                    });
                    push.Start().Wait(30000);
                    Assert.True(dashboard.Task.Wait(60000), "no dashboard pushed to the web user");
                    Assert.Equal(serial, (string)dashboard.Task.Result[1]["GatewayName"]);
                    Assert.Equal(2, (int)dashboard.Task.Result[0]["HouseNumber"]);
                }

                // the guest taken out of the account: its removed users go to its members, not to him
                JToken guest = post(central + "GetAccountActiveUsers", account, userToken)["reponseObj"].Single(user => (string)user["Email"] == "guest@example.com");
                guest["IsDeleted"] = true;
                post(central + "SaveAccountActiveUsers", new JObject { ["prmLstAccountUsers"] = new JArray(guest), ["prmAccountID"] = accountID }.ToString(), userToken);
                Assert.Equal("guest@example.com", (string)post(central + "GetAccountRemovedUsers", account, userToken)["reponseObj"][0]["Email"]);
                Assert.Empty(post(central + "GetAccountRemovedUsers", account, guestToken)["reponseObj"]);
            }
        }

        [Fact]
        public void GatewayMode_ScansItsFarmReadsAControllerAndSuspendsRepeatedFailedLogins_OverHttp()
        {
            using (var line = new ControllerLine(2))
            {
                // the gateway's event log on its own database
                string services = startSite("Gateway.config", "gateway", layCentralDatabase());
                JObject globals = waitForJsGlobals(services);
                Assert.NotNull(globals);
                // InitGatewayMode ends by asking the engine for the serial line's baud rates
                Assert.Contains("9600", globals["reponseObj"]["Baudrates"].Select(b => (string)b));

                // activation: the farm's settings, then the scan of house 2 on the line; the farm's admin is logged in
                string activation = new JObject { ["prmGatewayInfo"] = new JObject
                {
                    ["GatewayAliasName"] = "Farm", ["ComPort"] = line.HostPty, ["Baudrate"] = 9600, ["MaxHousesToScan"] = 2, ["DicHousesToScan"] = new JObject { ["2"] = "" }
                } }.ToString();
                JObject activated = post(services + "ActivateGateway", activation);
                string token = (string)activated["reponseObj"]["FarmUser"]["UserToken"];
                Assert.Contains("Temperature", waitForMenu(services, 2, token).ToString());

                // the settings page's rescan, then its scan status: house 2 found again, an AC2000 broiler
                post(services + "InitializeVelvonoNet", new JObject { ["prmMaxHousesToScan"] = 2, ["prmListOfHousesToRescan"] = new JArray(2) }.ToString(), token);
                JToken scan = null;
                for (int i = 0; i < 120 && (scan == null || scan.Type == JTokenType.Null || (bool)scan["IsScanningFarmHouses"]); i++, Thread.Sleep(500))
                    scan = post(services + "GetHouseScanStatus", "{}", token)["reponseObj"];
                Assert.Equal("AC2000_BROILER", (string)scan["DicHouses"]["2_0"]["Type"]);

                // the event log's page with its default filter (all event types): the site's start and the engine's state changes it logged
                JArray events = (JArray)post(services + "GetLogEvents", new JObject
                {
                    ["prmPageNumber"] = 1, ["prmPageSize"] = 50, ["prmEventID"] = -1, ["prmSubEventID"] = -1
                }.ToString(), token)["reponseObj"]["PageDataTable"];
                Assert.Contains(events, e => (string)e["InfoMessage"] == "----- InitGatewayMode start -----");
                Assert.Contains(events, e => (int)e["LogActionID"] == (int)DalraZo.Contract.eLogActionType.Gateway_RNBL_Event_OnSystemStateChanged
                    && ((string)e["InfoMessage"]).EndsWith("Ready"));
                JObject data = post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = new JObject
                {
                    ["HouseNumber"] = 2, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0
                } }.ToString(), token);
                // the temperature curve's first day as the stand-in holds it
                Assert.Equal("30", (string)data["reponseObj"]["dsData"]["Data"][0]["Vent"]);

                // the admin sets a password and logs in with it
                post(services + "SaveFarmUser", new JObject { ["prmFarmUser"] = new JObject
                {
                    ["ID"] = activated["reponseObj"]["FarmUser"]["ID"], ["UserToken"] = token, ["UserName"] = "admin", ["Password"] = "Secret-1", ["IsActive"] = true, ["IsFarmAdmin"] = true
                }, ["prmIsSaveCommunicatorContacts"] = false }.ToString(), token);
                Assert.Equal(0, (int)login(services, "admin", "Secret-1")["reponseObj"]["ResultCode"]);

                // an unknown user is refused, and after ten refusals within minutes suspended (clsFailedLoginAttemptManager)
                Assert.Equal(1, (int)login(services, "nobody", "wrong")["reponseObj"]["ResultCode"]);
                for (int i = 0; i < 9; i++) login(services, "nobody", "wrong");
                Assert.Equal(2, (int)login(services, "nobody", "wrong")["reponseObj"]["ResultCode"]);

                // a second activation (the settings page's re-scan form) keeps the gateway activated, also after a restart
                post(services + "ActivateGateway", activation, token);
                restartSite(0);
                Assert.Equal(true, (bool?)waitForJsGlobals(services)["reponseObj"]["GatewayInfo"]["IsActivated"]);
            }
        }

        [Fact]
        public void GatewayMode_ScansAnElementFarmShowsItsDashboardAndAlarmSavesASettingAndRescans_OverHttp()
        {
            using (var farm = new ElementFarm(Path.Combine(_root, "velvono"), 11, 12))
            {
                // house 12's inside temperature 19
                File.WriteAllBytes(Path.Combine(farm.Unit(12), ((4u << 24) + (1u << 16)) + ".bin"), new byte[] { 0, 0, 19, 0 });
                string services = startSite("Gateway.config", "gateway");
                Assert.NotNull(waitForJsGlobals(services));
                JObject activated = post(services + "ActivateGateway", new JObject { ["prmGatewayInfo"] = new JObject
                {
                    ["GatewayAliasName"] = "Farm", ["ComPort"] = "", ["Baudrate"] = 9600, ["MaxHousesToScan"] = 2, ["DicHousesToScan"] = new JObject { ["11"] = "", ["12"] = "" }
                } }.ToString());
                string token = (string)activated["reponseObj"]["FarmUser"]["UserToken"];
                // the Element engine runs (the stand-in is found by its name) and gives each controller its menus
                Assert.Contains("Active alarms", waitForMenu(services, 11, token).ToString());
                Assert.Contains("Active alarms", waitForMenu(services, 12, token).ToString());
                // the farm's users go to its admin, not to a caller without a session nor to a user who is no admin
                Assert.Equal("admin", (string)post(services + "GetFarmUsers", "{}", token)["reponseObj"][0]["UserName"]);
                Assert.False((bool)post(services + "GetFarmUsers", "{}")["isInSession"]);
                post(services + "SaveLocalUsers", new JObject { ["prmLstUsers"] = new JArray(new JObject { ["UserName"] = "worker", ["Password"] = "pass1", ["IsActive"] = true }) }.ToString(), token);
                string worker = (string)login(services, "worker", "pass1")["reponseObj"]["FarmUser"]["UserToken"];
                Assert.False((bool)post(services + "GetFarmUsers", "{}", worker)["isAuthorize"]);

                // the page's link to the gateway's hub, whose connection keeps the tables the user reads
                using (var hub = new HubConnection(services.Substring(0, services.IndexOf("Services/")), new System.Collections.Generic.Dictionary<string, string> { ["userToken"] = token, ["houseNumber"] = "11" }))
                {
                    hub.CreateHubProxy("notificationsServices");
                    hub.Start().Wait(30000);
                    Func<int, bool, JToken> read = (menu, ignoreCache) => post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = new JObject
                    {
                        ["HouseNumber"] = 11, ["RoomNumber"] = 0, ["CommandID"] = menu, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0, ["IsIgnoreCache"] = ignoreCache
                    } }.ToString(), token, null, hub.ConnectionId)["reponseObj"]["dsData"];

                    // the dashboard's inside temperature and the active alarm, as laid in the controller's files
                    Assert.Equal("25", (string)read(0, false)["General_View"][0]["Temperature_Current"]);
                    JToken alarm = read(20, false)["Data"][0];
                    Assert.Equal("5", (string)alarm["ActiveAlarms_AlarmCode"]);
                    Assert.Equal("1", (string)alarm["ActiveAlarms_AlarmState"]);

                    // a set point saved, written to the controller and read back from it
                    read(10, false);
                    JObject saved = post(services + "RNBL_SaveCommandData", new JObject { ["prmSaveCommandDataParams"] = new JObject
                    {
                        ["HouseNumber"] = 11, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1,
                        ["DicGridDataChanges"] = new JObject { ["0"] = new JObject { ["RowNum"] = 0, ["FieldName"] = "TargetTemperature", ["FieldValue"] = "27" } }
                    } }.ToString(), token, null, hub.ConnectionId);
                    Assert.True((bool)saved["reponseObj"]["IsSucceed"], saved.ToString());
                    Assert.Equal("27", (string)read(10, true)["Data"][0]["TargetTemperature"]);
                    Assert.Equal(new byte[] { 27, 0, 50, 0 }, File.ReadAllBytes(Path.Combine(farm.Unit(11), ElementFarm.SetpointsFile + ".bin")));
                }

                // the farm's dashboard page, with the push link it keeps to the gateway's hub: each house's inside temperature under the dashboard's name
                using (var push = new HubConnection(services.Substring(0, services.IndexOf("Services/")), new System.Collections.Generic.Dictionary<string, string> { ["userToken"] = token, ["houseNumber"] = "-1" }))
                {
                    push.CreateHubProxy("notificationsServices");
                    push.Start().Wait(30000);
                    Func<int, string> temperature = house => (string)post(services + "GetSiteControllersInfo", "{}", token, null, push.ConnectionId).SelectToken($"reponseObj.DicComparisonItems.Temperature_Current.House{house}");
                    for (int i = 0; i < 60 && !(temperature(11) == "25" && temperature(12) == "19"); i++) Thread.Sleep(1000);
                    Assert.Equal(new[] { "25", "19" }, new[] { 11, 12 }.Select(temperature));
                }

                // a third controller joins the farm and the rescan finds it
                farm.Lay(13);
                post(services + "InitializeVelvonoNet", new JObject { ["prmMaxHousesToScan"] = 3, ["prmListOfHousesToRescan"] = new JArray(13) }.ToString(), token);
                Assert.Contains("Set points", waitForMenu(services, 13, token).ToString());
            }
        }

        [Fact]
        public void GatewayMode_EachFamilyIsScannedAndItsMainScreenValuesReachTheDashboard_OverHttp()
        {
            var units = new Dictionary<int, string> { [1] = "PlatinumPro", [2] = "AC2000Broiler", [3] = "AC2000Breeder", [6] = "RSW2", [7] = "Irrigation", [8] = "Smart" };
            // the Platinum's dashboard (261, little endian): daily water (tenths, Single) at 8, growth day 42 at 48, average temperature (hundredths) at 62, humidity at 83;
            // the AC2000 main screen (50, big endian): six status bytes, then growth day, two pressures,
            // inside temperature, target (hundredths), heat, cool, outside, humidity (tenths), outside humidity, target humidity, daily feed, three weights, daily water
            Func<short[], byte[]> bigEndian = values => values.SelectMany(v => Enumerable.Reverse(BitConverter.GetBytes(v))).ToArray();
            var tables = new Dictionary<int, Dictionary<int, byte[]>>
            {
                [1] = new Dictionary<int, byte[]> { [261] = new byte[8].Concat(BitConverter.GetBytes(13570f)).Concat(new byte[36]).Concat(BitConverter.GetBytes((short)42)).Concat(new byte[12])
                    .Concat(BitConverter.GetBytes((short)2450)).Concat(new byte[19]).Concat(new byte[] { 66 }).Concat(new byte[940]).ToArray() },
                [2] = new Dictionary<int, byte[]> { [50] = new byte[6].Concat(bigEndian(new short[] { 21, 0, 0, 2675, 0, 0, 0, 0, 612, 0, 0, 0, 0, 0, 0, 1234 })).ToArray() },
                [3] = new Dictionary<int, byte[]> { [50] = new byte[6].Concat(bigEndian(new short[] { 33, 0, 0, 2410, 2550, 0, 0, 0, 655, 0, 0, 0, 0, 0, 0, 4321 })).ToArray() },
                // the RSW2's (44, version 4): alarm info and five alarms, flock (Int32), daily feeds, silos, growth day, then mode, augers, alarm, feed by quantity, cycle
                [6] = new Dictionary<int, byte[]> { [44] = bigEndian(new short[] { 0, 0, 0, 0, 0, 0, 0, 7, 120, 130, 1500, 1600, 28 }).Concat(new byte[] { 0, 1, 0, 0, 0, 1 }).ToArray() },
                // the Irrigation's (12, little endian): 33 status bytes, the EC/pH programs and actuals, average temperature 23.5; its EC/pH status (60): EC target, actual 2.5 (hundredths)
                [7] = new Dictionary<int, byte[]> { [12] = new byte[41].Concat(BitConverter.GetBytes((short)235)).Concat(new byte[47]).ToArray(),
                    [60] = new byte[6].Concat(BitConverter.GetBytes(250f)).Concat(new byte[192]).ToArray() },
                // the Smart's (11, little endian): alarms, relays (relay 0 a floor heater (group 1), on), daily water (UInt32) at 92, growth day at 118, humidity (tenths), average temperature (hundredths)
                [8] = new Dictionary<int, byte[]> { [11] = new byte[12].Concat(new byte[] { 1, 0, 0, 0, 1, 0 }).Concat(new byte[74]).Concat(BitConverter.GetBytes(860u)).Concat(new byte[22]).Concat(new short[] { 12, 583, 2275 }.SelectMany(BitConverter.GetBytes)).Concat(new byte[29]).ToArray() }
            };
            using (var line = new ControllerLine(units, tables))
            {
                string services = startSite("Gateway.config", "gateway");
                Assert.NotNull(waitForJsGlobals(services));
                JObject activated = post(services + "ActivateGateway", new JObject { ["prmGatewayInfo"] = new JObject
                {
                    ["GatewayAliasName"] = "Farm", ["ComPort"] = line.HostPty, ["Baudrate"] = 9600, ["MaxHousesToScan"] = 8, ["DicHousesToScan"] = new JObject(units.Keys.Select(h => new JProperty(h.ToString(), "")))
                } }.ToString());
                string token = (string)activated["reponseObj"]["FarmUser"]["UserToken"];
                foreach (int house in units.Keys) Assert.NotNull(waitForMenu(services, house, token));

                // the farm's dashboard page, with the push link it keeps to the gateway's hub
                using (var push = new HubConnection(services.Substring(0, services.IndexOf("Services/")), new Dictionary<string, string> { ["userToken"] = token, ["houseNumber"] = "-1" }))
                {
                    push.CreateHubProxy("notificationsServices");
                    push.Start().Wait(30000);
                    JToken dashboard = null;
                    Func<string, int, string> field = (name, house) => (string)dashboard?.SelectToken($"reponseObj.DicComparisonItems.{name}.House{house}");
                    Func<int, string> growthDay = house => field("Growth_Day", house);
                    for (int i = 0; i < 60 && !(growthDay(2) == "21" && growthDay(3) == "33" && growthDay(6) == "28" && growthDay(8) == "12"); i++, Thread.Sleep(1000))
                        dashboard = post(services + "GetSiteControllersInfo", "{}", token);
                    Assert.Equal(new[] { "21", "33", "28", "12" }, new[] { 2, 3, 6, 8 }.Select(growthDay));
                    // each house's main-screen values, under the dashboard's names (the RSW2's main screen has none of them)
                    Assert.Equal(new[] { "24.5", "26.75", "24.1", "", "23.5", "22.75" }, units.Keys.Select(h => field("Temperature_Current", h)));
                    Assert.Equal(new[] { "66", "61.2", "65.5", "58.3" }, new[] { 1, 2, 3, 8 }.Select(h => field("Humidity_Current", h)));
                    Assert.Equal(new[] { "1357", "1234", "4321", "860" }, new[] { 1, 2, 3, 8 }.Select(h => field("Water_Daily", h)));
                    Assert.Equal(new[] { "PLATINUM_PLUS_PRO_BROILER_PRECISION", "AC2000_BROILER", "AC2000_BREEDER", "RSW2", "IRRIGATION", "SMART" },
                        dashboard["reponseObj"]["FarmHouses"].Select(h => (string)h["HouseControllerTypeInfo"]["ControllerTypeStr"]));
                    Assert.Equal("42", growthDay(1));
                    // the houses list carries each controller's type, as the house's data does
                    Assert.Equal(new[] { "cControl_PlatinumPro 8", "cControl_AC2000Broiler 7", "cControl_AC2000Breeder 7", "cControl_Rsw2 7", "cControl_Irrigation 3", "cControl_Smart 1" },
                        post(services + "RNBL_GetListOfHouses", "{}", token)["reponseObj"].Select(h => h["HouseControllerTypeInfo"]["ClassName"] + " " + h["HouseControllerTypeInfo"]["ControllerVersionMajor"]));

                    // the broiler's main screen (CommandID 0); the Platinum has no fast main screen (CommandID 1) and says so at once
                    Func<int, int, JObject> commandData = (house, command) => post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = new JObject
                    {
                        ["HouseNumber"] = house, ["RoomNumber"] = 0, ["CommandID"] = command, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0
                    } }.ToString(), token);
                    Func<int, string, string> mainScreen = (house, key) => (string)commandData(house, 0)["reponseObj"]["dsData"]["General"].Single(r => (string)r["ParameterKeyName"] == key)["ParameterValue"];
                    Assert.Equal("1234", mainScreen(2, "Daily_Water"));
                    // the breeder's, the RSW2's and the Irrigation's, under the keys of the main-screen file
                    Assert.Equal(new[] { "25.5", "65.5", "4321" }, new[] { "Set_Temperature", "Inside_Humidity", "Daily_Water" }.Select(key => mainScreen(3, key)));
                    Assert.Equal(new[] { "1500", "130", "LangKey_On" }, new[] { "Rsw2Silo1", "Rsw2DailyFeed2", "Rsw2Auger1" }.Select(key => mainScreen(6, key)));
                    Assert.Equal(new[] { "23.5", "2.5" }, new[] { "Average_Temperature", "EC_Actual" }.Select(key => mainScreen(7, key)));
                    Assert.Equal(new[] { "SM_OFF_ON1", "----" }, new[] { "Floor_Heater", "Room_Heater" }.Select(key => mainScreen(8, key)));
                    var asked = Stopwatch.StartNew();
                    JObject fast = commandData(1, 1);
                    Assert.True(asked.Elapsed.TotalSeconds < 20, fast.ToString());
                    Assert.False((bool)fast["isSucceed"] && (string)fast.SelectToken("reponseObj.dsData.Result[0].Result") == "API_SUCCESS", fast.ToString());
                    // the Platinum's humidity history, whose header is zeros (no record yet): no rows
                    JObject history = commandData(1, 84);
                    Assert.True((bool)history["isSucceed"], history.ToString());
                    Assert.Empty(history["reponseObj"]["dsData"]["Data"]);
                }
            }
        }

        [Fact]
        public void TouchMode_ReadsItsControllersMenuAndReadsAndSavesAValueOverTheLine_OverHttp()
        {
            // the panel's controller at the line's first address
            using (var line = new ControllerLine(1))
            {
                string services = startSite("Touch.config", "touch", prmComPort: line.HostPty);
                Assert.NotNull(waitForJsGlobals(services));
                Assert.Contains("Temperature", waitForMenu(services, 1).ToString());

                // the temperature curve's first day, then its vent changed to 31 and read again from the controller
                JObject getParams = new JObject { ["HouseNumber"] = 1, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0, ["IsIgnoreCache"] = true };
                JObject data = post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = getParams }.ToString());
                Assert.Equal("30", (string)data["reponseObj"]["dsData"]["Data"][0]["Vent"]);
                JObject saved = post(services + "RNBL_SaveCommandData", new JObject { ["prmSaveCommandDataParams"] = new JObject
                {
                    ["HouseNumber"] = 1, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1,
                    ["DicGridDataChanges"] = new JObject { ["0"] = new JObject { ["RowNum"] = 0, ["FieldName"] = "Vent", ["FieldValue"] = "31" } }
                } }.ToString());
                Assert.True((bool)saved["reponseObj"]["IsSucceed"], saved.ToString());
                data = post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = getParams }.ToString());
                Assert.Equal("31", (string)data["reponseObj"]["dsData"]["Data"][0]["Vent"]);
                // an empty heat is refused and stays in the page's table (as the gateway keeps its page's edits): the save that fills it is taken
                Func<JObject, JObject> save = changes => post(services + "RNBL_SaveCommandData", new JObject { ["prmSaveCommandDataParams"] = new JObject
                {
                    ["HouseNumber"] = 1, ["RoomNumber"] = 0, ["CommandID"] = 10, ["ClientLanguageIndex"] = 1, ["DicGridDataChanges"] = changes
                } }.ToString());
                Assert.False((bool)save(new JObject { ["0"] = new JObject { ["RowNum"] = 0, ["FieldName"] = "Heat", ["FieldValue"] = "" } })["reponseObj"]["IsSucceed"]);
                saved = save(new JObject { ["0"] = new JObject { ["RowNum"] = 0, ["FieldName"] = "Heat", ["FieldValue"] = "27" }, ["1"] = new JObject { ["RowNum"] = 0, ["FieldName"] = "Vent", ["FieldValue"] = "31" } });
                Assert.True((bool)saved["reponseObj"]["IsSucceed"], saved.ToString());
                // the stand-in keeps it: day 1's vent, after the day number, as a big-endian float
                Assert.Equal(31f, BitConverter.ToSingle(File.ReadAllBytes(Path.Combine(line.Folder, "farm", "1", "10.bin")).Skip(2).Take(4).Reverse().ToArray(), 0));
            }
        }

        [Fact]
        public void TouchMode_APlatinumsHistoryComesBackAsRowsAndItsHouseCarriesItsType_OverHttp()
        {
            // the daily history's header (339): database and table signatures, last record index 3; the humidity history (84) holds
            // records 1 to 3 (growth day, index, average, minimum, maximum in tenths of a percent)
            var platinum = new Dictionary<int, byte[]>
            {
                [339] = new[] { 0x5D8F5000, 0x5D8F5100, 3 }.SelectMany(BitConverter.GetBytes).ToArray(),
                [84] = Enumerable.Range(1, 3).SelectMany(n => new short[] { (short)n, (short)n, (short)(500 + 10 * n), 400, 600 }).SelectMany(BitConverter.GetBytes).ToArray()
            };
            using (var line = new ControllerLine(new Dictionary<int, string> { [1] = "PlatinumPro" }, new Dictionary<int, Dictionary<int, byte[]>> { [1] = platinum }))
            {
                string services = startSite("Touch.config", "touch", prmComPort: line.HostPty);
                Assert.NotNull(waitForJsGlobals(services));
                Assert.NotNull(waitForMenu(services, 1));
                JToken house = post(services + "RNBL_GetListOfHouses", "{}")["reponseObj"].Single();
                Assert.Equal("cControl_PlatinumPro 8", house["HouseControllerTypeInfo"]["ClassName"] + " " + house["HouseControllerTypeInfo"]["ControllerVersionMajor"]);
                JObject history = post(services + "RNBL_GetCommandData", new JObject { ["prmGetCommandDataParams"] = new JObject
                {
                    ["HouseNumber"] = 1, ["RoomNumber"] = 0, ["CommandID"] = 84, ["ClientLanguageIndex"] = 1, ["PageNumber"] = 0, ["IsIgnoreCache"] = true
                } }.ToString());
                Assert.Equal(3, history["reponseObj"]["dsData"]["Data"].Count());
            }
        }
    }

    /// <summary>
    /// The controller stand-in (stubs/ControllerSimulator) on a socat pseudo-terminal pair, each unit of a family as the stand-in lays it
    /// (its Farm.Families) with the tables given; by default one AC2000 broiler (type 2, version 7.5.0) at the given address. An AC2000
    /// holds its temperature curve (command 10: day 1 vent 30, heat 28, cool 32).
    /// </summary>
    public sealed class ControllerLine : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "dalrazo_site_line_" + Guid.NewGuid().ToString("N"));
        public readonly string HostPty;
        private readonly Process _socat, _simulator;

        public ControllerLine(int prmAddress) : this(new Dictionary<int, string> { [prmAddress] = "AC2000Broiler" })
        {
        }

        public ControllerLine(Dictionary<int, string> prmUnits, Dictionary<int, Dictionary<int, byte[]>> prmTables = null)
        {
            var curve = new List<byte>();
            foreach (float[] day in new[] { new float[] { 1, 30, 28, 32 } }.Concat(Enumerable.Repeat(new float[4], 9)))
            {
                curve.AddRange(Enumerable.Reverse(BitConverter.GetBytes((ushort)day[0])));
                for (int k = 1; k < 4; k++) curve.AddRange(Enumerable.Reverse(BitConverter.GetBytes(day[k])));
            }
            foreach (var unit in prmUnits)
            {
                var tables = new Dictionary<int, byte[]>();
                if (unit.Value.StartsWith("AC2000")) tables[10] = curve.ToArray();
                if (prmTables != null && prmTables.ContainsKey(unit.Key)) foreach (var t in prmTables[unit.Key]) tables[t.Key] = t.Value;
                ControllerSimulator.Farm.Lay(Path.Combine(Folder, "farm"), unit.Key, unit.Value, tables);
            }
            HostPty = Path.Combine(Folder, "ttyHost");
            string device = Path.Combine(Folder, "ttyController");
            _socat = Process.Start(new ProcessStartInfo("socat", $"pty,raw,echo=0,link={HostPty} pty,raw,echo=0,link={device}") { UseShellExecute = false });
            for (int i = 0; i < 100 && !(File.Exists(HostPty) && File.Exists(device)); i++) Thread.Sleep(50);
            string simulator = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe");
            _simulator = Process.Start(new ProcessStartInfo("mono", $"\"{simulator}\" \"{device}\" \"{Path.Combine(Folder, "farm")}\"") { UseShellExecute = false, RedirectStandardOutput = true });
            // its first line, "ready", says the stand-in has its end open
            var ready = new ManualResetEvent(false);
            _simulator.OutputDataReceived += (s, e) => ready.Set();
            _simulator.BeginOutputReadLine();
            ready.WaitOne(10000);
        }

        public void Dispose()
        {
            foreach (Process started in new[] { _simulator, _socat })
                if (!started.HasExited) { try { started.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } started.WaitForExit(); } // a kill that fails: it ended by itself meanwhile
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Element controllers (type 47, communication version 1) behind the gateway communication service's stand-in, started as the
    /// README starts it (the runtime under the stand-in's name, which the gateway looks for), and the parser service, in the given folder.
    /// Each controller's inside temperature is 25, its set points 22 and 50; the first has alarm 5 active.
    /// </summary>
    public sealed class ElementFarm : IDisposable
    {
        public const uint SetpointsFile = (3u << 24) + (1u << 16);
        private readonly string _root;
        private readonly Process _gateway;
        private readonly ParserService.ParserHost _parser;

        public ElementFarm(string prmRoot, params int[] prmAddresses)
        {
            _root = prmRoot;
            string output = AppDomain.CurrentDomain.BaseDirectory, gwcm = Path.Combine(_root, "rcomm_gateway"), config = Path.Combine(_root, "config");
            Directory.CreateDirectory(gwcm);
            Directory.CreateDirectory(config);
            Directory.CreateDirectory("C:/Program Files/Velvono");
            Directory.CreateDirectory(Path.Combine(_root, "parser_mdt_folder"));
            foreach (string file in Directory.GetFiles(Path.Combine(output, "mdt"))) File.Copy(file, Path.Combine(_root, "parser_mdt_folder", Path.GetFileName(file)));
            File.WriteAllText(Path.Combine(gwcm, "GWCM_config.xml"), File.ReadAllText(Path.Combine(output, "GWCM_config.xml")).Replace("/tmp/velvono", _root));
            File.WriteAllText(Path.Combine(config, "CommunicatorIIConfig0.xml"), File.ReadAllText(Path.Combine(output, "CommunicatorIIConfig0.xml")).Replace("/tmp/velvono", _root));
            File.WriteAllBytes(Path.Combine(Unit(0), (2u << 24) + ".bin"), new byte[0]);
            foreach (int address in prmAddresses) Lay(address);
            File.WriteAllBytes(Path.Combine(Unit(prmAddresses[0]), ((7u << 24) + (1u << 16)) + ".bin"), new byte[] { 5, 0, 1, 0 });
            File.Copy("/proc/self/exe", Path.Combine(_root, "GatewayCommService"));
            _gateway = Process.Start(new ProcessStartInfo(Path.Combine(_root, "GatewayCommService"), $"\"{Path.Combine(output, "GatewayCommService.exe")}\" \"{gwcm}\" \"{Path.Combine(_root, "controllers")}\"") { UseShellExecute = false });
            _parser = new ParserService.ParserHost(new CommunicatorIICommon.ConfigContainer(config));
            _parser.Start();
        }

        public string Unit(int prmAddress)
        {
            string folder = Path.Combine(_root, "controllers", prmAddress.ToString());
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>A controller's tables, and its row in the gateway's virtual table (reported connecting, status 4, as the scan by house list takes it).</summary>
        public void Lay(int prmAddress)
        {
            foreach (var table in new[] { Tuple.Create(1u << 24, new byte[] { 1, 0 }), Tuple.Create(SetpointsFile, new byte[] { 22, 0, 50, 0 }), Tuple.Create((4u << 24) + (1u << 16), new byte[] { 0, 0, 25, 0 }),
                Tuple.Create((7u << 24) + (1u << 16), new byte[4]), Tuple.Create((8u << 24) + (1u << 16), new byte[] { 5, 0, 1, 0 }), Tuple.Create((9u << 24) + (1u << 16), new byte[] { 1, 0 }) })
                File.WriteAllBytes(Path.Combine(Unit(prmAddress), table.Item1 + ".bin"), table.Item2);
            using (var virtualTable = new FileStream(Path.Combine(Unit(0), (2u << 24) + ".bin"), FileMode.Append))
                virtualTable.Write(new byte[] { 47, (byte)prmAddress, 4, 0, (byte)prmAddress, 0, 0, 0 }, 0, 8);
        }

        public void Dispose()
        {
            _parser.Dispose();
            if (!_gateway.HasExited) { try { _gateway.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } _gateway.WaitForExit(); } // a kill that fails: it ended by itself meanwhile
        }
    }
}
