using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using Microsoft.AspNet.SignalR;
using Microsoft.Owin.Hosting;
using Newtonsoft.Json.Linq;
using Owin;
using Xunit;

namespace DalraZo.GatewayBL.Tests
{
    /// <summary>Stand-in for the central site's hub (044's clsGatewaysRequestsHub): keeps who connected and what the gateways answered.</summary>
    public class GatewaysRequestsHub : Hub
    {
        public static readonly ConcurrentDictionary<string, string> Gateways = new ConcurrentDictionary<string, string>();
        public static readonly BlockingCollection<JObject> FarmUsersResponses = new BlockingCollection<JObject>();
        public static readonly BlockingCollection<JObject> HouseDashboardResponses = new BlockingCollection<JObject>();
        public static readonly BlockingCollection<KeyValuePair<string, JObject>> ScanEvents = new BlockingCollection<KeyValuePair<string, JObject>>();
        public static readonly BlockingCollection<JObject> ControllerStatusResponses = new BlockingCollection<JObject>();

        public override System.Threading.Tasks.Task OnConnected()
        {
            Gateways[Context.QueryString["GatewayName"]] = Context.ConnectionId;
            return base.OnConnected();
        }

        public void SetGetFarmUsersReponse(JObject prmResponseObj)
        {
            FarmUsersResponses.Add(prmResponseObj);
        }

        public void SetOnHouseDashboardDataChangedReponse(JObject prmResponseObj)
        {
            HouseDashboardResponses.Add(prmResponseObj);
        }

        public void SetControllerStatusChangedReponse(JObject prmResponseObj)
        {
            ControllerStatusResponses.Add(prmResponseObj);
        }

        public void SetInitializeVelvonoNetReponse(JObject prmResponseObj)
        {
            ScanEvents.Add(new KeyValuePair<string, JObject>("SetInitializeVelvonoNetReponse", prmResponseObj));
        }

        public void SetSystemStateReponse(JObject prmResponseObj)
        {
            ScanEvents.Add(new KeyValuePair<string, JObject>("SetSystemStateReponse", prmResponseObj));
        }

        public void SetOnUnifiedDashboardDataChangedReponse(JObject prmResponseObj)
        {
            ScanEvents.Add(new KeyValuePair<string, JObject>("SetOnUnifiedDashboardDataChangedReponse", prmResponseObj));
        }
    }

    /// <summary>The central site on 127.0.0.1: its AllServices.svc says where the gateway's server is, its hub takes the gateway's link.</summary>
    public class CentralSiteStartup
    {
        public void Configuration(IAppBuilder app)
        {
            app.Map("/Latest/Services/AllServices.svc/GetGatewayServerUrl", svc => svc.Run(context =>
            {
                context.Response.ContentType = "application/json";
                return context.Response.WriteAsync("{\"reponseObj\":\"" + context.Request.Uri.GetLeftPart(UriPartial.Authority) + "/Latest/\"}");
            }));
            app.MapSignalR("/Latest/signalr", new HubConfiguration());
        }
    }

    /// <summary>The central site, started once for the test run: SignalR's shared resolver does not outlive a stopped host.</summary>
    public static class CentralSite
    {
        public static readonly string Url = start();

        private static string start()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            string url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
            probe.Stop();
            WebApp.Start<CentralSiteStartup>(url);
            return url;
        }
    }

    public class SignalRLinkTests
    {
        [Fact]
        public void TheGatewayConnectsToTheCentralHubAndAnswersItsRequests()
        {
            string url = CentralSite.Url;
            string folder = Path.Combine(Path.GetTempPath(), "h041-" + Guid.NewGuid().ToString("N"));
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.IsConnectToWeb = true;
            clsMngStat_AppSettings.LatestWebServerURLSuffix = "Latest";
            clsMngStat_AppSettings.GatewayDBFolder = folder;
            clsMngStat_AppSettings.LogFileName = Path.Combine(folder, "gateway.txt");
            clsMngStat_AppSettings.MaxLogFileSizeInMegabytes = 5;
            clsMngStat_AppSettings.LogDetailsMode = "Normal";
            var log = new clsMngIns_Log();
            log.Init();
            log.SetMainLogger();
            clsMngStat_GatewayDB.LoadDB();
            clsMngStat_GatewayDB.SaveFarmUser(new clsFarmUser() { UserName = "farmer", Password = "pw", IsActive = true });
            var gateway = new clsMngIns_WebServerRequests_Gateway("1.0.0.0", log, null, null, new Dictionary<string, string>());
            gateway.GatewayData = clsMngStat_GatewayDB.GatewayData;
            gateway.GatewayData.GatewayData_UserSettings.GatewayName = "ABCDEF123456";
            gateway.GatewayData.GatewayData_UserSettings.WebServerUrl = url;
            gateway.GatewayData.GatewayData_UserSettings.GatewayInternetConnection = eGateway_InternetConnection.Connected;

            gateway.ReolveConnectGatewayToWeb();

            string connectionId = null;
            for (int i = 0; i < 100 && !GatewaysRequestsHub.Gateways.TryGetValue("ABCDEF123456", out connectionId); i++)
                Thread.Sleep(100);
            Assert.NotNull(connectionId);

            var request = new { GatewayRequestMetadata = new { SpecificGatewayRequestID = "r-1" }, ParamsObj = (object)null };
            GlobalHost.ConnectionManager.GetHubContext<GatewaysRequestsHub>().Clients.Client(connectionId).GetFarmUsers(request);

            JObject response;
            Assert.True(GatewaysRequestsHub.FarmUsersResponses.TryTake(out response, 10000));
            Assert.Equal("r-1", (string)response["GatewayRequestMetadata"]["SpecificGatewayRequestID"]);
            Assert.Contains(response["ResultsObj"], e => (string)e["UserName"] == "farmer");
            gateway.CloseSignalRConnection();
        }
    }
}
