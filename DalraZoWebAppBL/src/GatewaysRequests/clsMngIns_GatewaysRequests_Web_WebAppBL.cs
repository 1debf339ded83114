/*
 * Web-side manager that sits between browser users and gateways connected over SignalR. It logs
 * users in and links each user session to a gateway through farm connection tokens sent in request
 * headers, then forwards save requests to that gateway's SignalR client. Each outgoing gateway
 * request is tracked on its gateway connection: SetResponse files the reply, WaitForGatewayReponse
 * polls for it, and EndRequest or the cleanup pass removes it. The class also chooses the web
 * server URL a gateway should use from region and version tables loaded lazily from the database,
 * issues and checks gateway licenses by MAC address, and hands gateway events to the base class.
 */
using Microsoft.AspNet.SignalR;
using Newtonsoft.Json;
using Owin;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.Routing;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Collect;
using DalraZo.Core.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.Helpers.Services;
using DalraZo.WebAppBL.SignalR;
using LorviNor.Contract;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using SelleTor.Model;
using DalraZo.Helpers.Validation;
using DalraZo.WebAppBL.ScheduledTasks;

namespace DalraZo.WebAppBL.GatewaysRequests
{
    public class clsMngIns_GatewaysRequests_Web_WebAppBL : clsMngIns_GatewaysRequests_Web
    {

        #region Public & Internal Members
        /// <summary>
        /// Static, so every instance and every caller share one log, language and task manager. All
        /// three are assigned in Init and stay null until it runs; only ScheduledTasksManager can
        /// also be set from outside.
        /// </summary>
        public static clsMngIns_Log LogManagerObj { get; private set; }
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; private set; }
        public static clsManager_ScheduledTasks ScheduledTasksManager { get; set; }
        /// <summary>
        /// Hub context for clsGatewaysRequestsHub, fetched once in the constructor. Its
        /// Clients.Client(connectionId) returns the proxy used to call methods on a single
        /// gateway's SignalR connection.
        /// </summary>
        private IHubContext _gatewaysRequestsHubContext;

        /// <summary>
        /// Stores the shared managers, registers the lorvinor/{version} route with
        /// clsLorviNorDownloadRouteHandler, and then hands the same four objects to base.Init.
        /// </summary>
        public override void Init(clsMngIns_Log prmLogManagerObj, clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj,
          clsManager_ScheduledTasks prmScheduledTasksManagerObj, clsMngIns_WebDB prmWebDBObj)
        {
            // Optional start-up delay. A DelayStartSec of 5 blocks the calling thread for 5000 ms
            // before anything is set up; zero or a negative value skips the wait.
            if (clsMngStat_AppSettings.DelayStartSec > 0)
                System.Threading.Thread.Sleep(clsMngStat_AppSettings.DelayStartSec * 1000);

            // The statics are set before base.Init runs, so any override called back from
            // base.Init can already read the log and language managers.
            LogManagerObj = prmLogManagerObj;
            MultiLanguageManagerObj = prmMultiLanguageManagerObj;
            ScheduledTasksManager = prmScheduledTasksManagerObj;            

            // routes initialization           
            RouteTable.Routes.Add(new Route("lorvinor/{version}", new clsLorviNorDownloadRouteHandler()));
            // base.Init runs last, after the route has been added to the global RouteTable.
            base.Init(prmLogManagerObj, prmMultiLanguageManagerObj, prmScheduledTasksManagerObj, prmWebDBObj);            
        }

        #region GatewaysServerNavigationUrl
        /// <summary>
        /// Keys have the form RegionCode + "_" + GatewayVersion, as written by
        /// initGatewaysServerNavigationUrls. Values are URL suffixes appended to a region URL in
        /// GetGatewayServerUrl.
        /// </summary>
        private Dictionary<string, string> dicGatewaysServerNavigationUrls;
        /// <summary>
        /// Maps a gateway name to a hosting site code, which GetGatewayServerUrl then looks up in
        /// dicHostingSites to get a URL.
        /// </summary>
        private Dictionary<string, string> dicGatewaysHostingUrls;
        /// <summary>
        /// Region code to base URL. This field also serves as the "loaded" flag for the lazy
        /// initialisation in GetGatewayServerUrl, which is why it is assigned only at the very end
        /// of initGatewaysServerNavigationUrls.
        /// </summary>
        private Dictionary<string, string> dicServerRegionsUrls;
        private Dictionary<string, string> dicHostingSites;
        /// <summary>
        /// Serialises the lazy load of the four dictionaries so concurrent calls to
        /// GetGatewayServerUrl don't run initGatewaysServerNavigationUrls at the same time.
        /// </summary>
        private readonly object lockServerNavigationUrls = new object();
        /// <summary>
        /// Builds the routing tables used by GetGatewayServerUrl from the database. It does so only
        /// on the central web; elsewhere every dictionary stays null and GetGatewayServerUrl falls
        /// back to the latest-version URL.
        /// </summary>
        private void initGatewaysServerNavigationUrls()
        {
            try
            {
                if (clsMngStat_AppSettings.IsCentralWeb)
                {
                    // Regions and navigation rows are loaded first. The hosting dictionaries are
                    // taken as returned by the database layer, without filtering.
                    var lsRegions = base.WebDBObj.GetRegions();
                    var lstGatewaysServerNavigationUrl = base.WebDBObj.GetGatewaysServerNavigationUrls();                    

                    var serverRegionsUrls = new Dictionary<string, string>();
                    dicGatewaysServerNavigationUrls = new Dictionary<string, string>();
                    dicGatewaysHostingUrls = base.WebDBObj.GetGatewaysHostingUrls();
                    dicHostingSites = base.WebDBObj.GetHostingSites();

                    if (lsRegions != null)
                    {
                        foreach (var region in lsRegions)
                        {
                            // Rows with a blank code or URL are skipped. For a repeated region
                            // code the first row wins and later rows are ignored.
                            if (!string.IsNullOrWhiteSpace(region.RegionCode) && !string.IsNullOrWhiteSpace(region.URL) && !serverRegionsUrls.ContainsKey(region.RegionCode))
                                serverRegionsUrls.Add(region.RegionCode, region.URL);
                        }
                    }

                    if (lstGatewaysServerNavigationUrl != null)
                    {
                        foreach (var gatewaysServerNavigationUrl in lstGatewaysServerNavigationUrl)
                        {
                            // A navigation row is used only when region, version and suffix are
                            // all non-blank. Example: region "USA" and version "2.1" give the key
                            // "USA_2.1", and a second row with that same key is ignored.
                            if (!string.IsNullOrWhiteSpace(gatewaysServerNavigationUrl.RegionCode) && !string.IsNullOrWhiteSpace(gatewaysServerNavigationUrl.GatewayVersion) && !string.IsNullOrWhiteSpace(gatewaysServerNavigationUrl.UrlSuffix))
                            {
                                var key = (gatewaysServerNavigationUrl.RegionCode + "_" + gatewaysServerNavigationUrl.GatewayVersion);
                                if (!dicGatewaysServerNavigationUrls.ContainsKey(key))
                                    dicGatewaysServerNavigationUrls.Add(key, gatewaysServerNavigationUrl.UrlSuffix);
                            }
                        }
                    }

                    // Assigned after all other dictionaries are filled, so a reader that sees
                    // dicServerRegionsUrls as non-null also finds the navigation and hosting
                    // tables in place.
                    dicServerRegionsUrls = serverRegionsUrls;
                }
            }
            catch (Exception ex)
            {
                // On failure the error is only logged. If it happened before dicServerRegionsUrls
                // was assigned, the field stays null and the next GetGatewayServerUrl call tries
                // the load again.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_GatewaysRequests_Web.initGatewaysServerNavigationUrls");
            }
        }
        #endregion
        /// <summary>
        /// Sets up SignalR for the OWIN pipeline. The JSON serializer and the logging module are
        /// registered on GlobalHost before MapSignalR maps the endpoint with this hub
        /// configuration.
        /// </summary>
        public override void InitSignalr(Owin.IAppBuilder app)
        {
            HubConfiguration hubConfiguration = new HubConfiguration();
            hubConfiguration.EnableDetailedErrors = true;

            JsonSerializerSettings jSettings = new JsonSerializerSettings();
            // Ignore drops a reference that loops back to an object already being written instead
            // of throwing, so object graphs with cycles can still be sent to clients.
            jSettings.ReferenceLoopHandling = ReferenceLoopHandling.Ignore;
            // Unspecified strips the DateTimeKind from serialized dates, so times are sent without
            // UTC or local conversion.
            jSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified;

            JsonSerializer serializer = JsonSerializer.Create(jSettings);
            // Registering the instance in the dependency resolver makes SignalR use these settings
            // in place of its default serializer.
            GlobalHost.DependencyResolver.Register(typeof(JsonSerializer), () => serializer);

            GlobalHost.HubPipeline.AddModule(new clsLogSignalR_ServerEvents()); // this will log all SignalR events                        
            app.MapSignalR(hubConfiguration);
        }

        /// <summary>
        /// Resolves the logged-in user from the "userToken" request header by looking that token up
        /// in HttpRuntime.Cache. The result is null outside an HTTP request, when the header is
        /// missing or blank, or when the cache entry is absent or not a clsFarmUser.
        /// </summary>
        public override DalraZo.Core.clsFarmUser CurrUser
        {
            get
            {
                clsFarmUser currUserObj = null;
                if (HttpRuntime.Cache != null && HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null)
                {
                    string currUserToken = HttpContext.Current.Request.Headers["userToken"];
                    if (!string.IsNullOrWhiteSpace(currUserToken))
                        currUserObj = HttpRuntime.Cache[currUserToken] as clsFarmUser;
                }
                return currUserObj;
            }
        }

        /// <summary>
        /// Finds the gateway connection for the current request by reading the
        /// "farmConnectionToken" header and looking it up in the current user's
        /// DicFarmsConnections. The result is null if there is no user, the token is unknown, or
        /// the gateway has no live connection object. Each read also refreshes this token's last
        /// access time and prunes the user's other idle farm connections.
        /// </summary>
        public override DalraZo.Core.BaseClasses.clsGatewayConnections CurrUser_ConnectedGatewayObj
        {
            get
            {
                clsGatewayConnections currGatewayObj = null;
                clsFarmUser currUserObj = CurrUser;
                if (currUserObj != null && HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null)
                {
                    string currFarmConnectionToken = null;
                    currFarmConnectionToken = HttpContext.Current.Request.Headers["farmConnectionToken"];
                    if (!string.IsNullOrEmpty(currFarmConnectionToken) && currUserObj.DicFarmsConnections != null && currUserObj.DicFarmsConnections.ContainsKey(currFarmConnectionToken))
                    {
                        // Touching LastAccessDT on every access keeps the connection in active use
                        // from being pruned, both by the loop below and by later requests.
                        currUserObj.DicFarmsConnections[currFarmConnectionToken].LastAccessDT = DateTime.Now;
                        string currGatewayName = currUserObj.DicFarmsConnections[currFarmConnectionToken].GatewayName;
                        // currGatewayObj stays null when the gateway name has no connection
                        // object, but the pruning below still runs.
                        base.WebDBObj.TryGetGatewayConnectionObj(currGatewayName, out currGatewayObj);

                        #region Remove Expired Gateway Connections
                        // Removes every other farm connection idle for at least
                        // UserSessionTimeoutInMinutes. Example: with a timeout of 20, a token last
                        // used 25 minutes ago is removed, while one used 5 minutes ago stays. The
                        // token of the current request is always skipped, and keys are copied with
                        // ToList first so entries can be removed while looping.
                        lock (currUserObj.DicFarmsConnections)
                        {
                            foreach (string conToken in currUserObj.DicFarmsConnections.Keys.ToList())
                            {
                                if (conToken != currFarmConnectionToken && currUserObj.DicFarmsConnections.ContainsKey(conToken))
                                {
                                    clsFarmConnection con = currUserObj.DicFarmsConnections[conToken];
                                    if ((DateTime.Now - con.LastAccessDT).TotalMinutes >= clsMngStat_AppSettings.UserSessionTimeoutInMinutes)
                                    {
                                        currUserObj.DicFarmsConnections.Remove(conToken);
                                    }
                                }
                            }
                        }
                        #endregion
                    }
                }
                return currGatewayObj;
            }
        }

        /// <summary>
        /// SignalR client proxy for the current user's gateway, or null when there is no connected
        /// gateway object or no hub context. Each read evaluates CurrUser_ConnectedGatewayObj
        /// again, which also re-runs its pruning.
        /// </summary>
        public override object CurrUser_ConnectedGatewayClient
        {
            get
            {
                object gatewayClient = null;
                if (CurrUser_ConnectedGatewayObj != null && _gatewaysRequestsHubContext != null)
                    gatewayClient = _gatewaysRequestsHubContext.Clients.Client(CurrUser_ConnectedGatewayObj.GetSignalRConnection());
                return gatewayClient;
            }
        }
        #endregion

        /// <summary>
        /// Takes the hub context from GlobalHost's connection manager so the manager can send
        /// messages to gateways outside of a hub method call.
        /// </summary>
        public clsMngIns_GatewaysRequests_Web_WebAppBL()
        {
            _gatewaysRequestsHubContext = GlobalHost.ConnectionManager.GetHubContext<clsGatewaysRequestsHub>();
        }

        /// <summary>
        /// Registers the old-request cleanup task and starts the scheduler. It reads the static
        /// ScheduledTasksManager, so it only works after Init has assigned it.
        /// </summary>
        void initScheduledTasksManager(clsMngIns_Log prmLogManagerObj)
        {
            clstskCleanOldGatewayRequests tskCleanOldGatewayRequests = new clstskCleanOldGatewayRequests();
            ScheduledTasksManager.Add(tskCleanOldGatewayRequests);
            ScheduledTasksManager.Start(false);
        }

        /// <summary>
        /// Ends every pending gateway request older than MaxWaitForGatewayReponseInSeconds, across
        /// all gateway connections, and logs each one as a failed wait.
        /// </summary>
        public override void CleanOldGatewayRequests()
        {
            foreach (clsGatewayConnections gatewayConnObj in base.WebDBObj.GetAllGatewayConnections())
            {
                object requestObjTemp;
                // Entries that are not IGatewayRequest or have no metadata are never chosen. The
                // matching IDs are collected into a list first, so EndRequest changes the
                // dictionary only after the scan is finished.
                List<string> lstExpiredGatewayRequestsIDs = gatewayConnObj.DicCurrGatewayRequests.Where(request =>
                {
                    bool isToRemove = false;
                    IGatewayRequest requestObj = request.Value as IGatewayRequest;
                    if (requestObj != null && requestObj.GatewayRequestMetadata != null)
                    {
                        // Example: with a limit of 30 seconds, a request created 45 seconds ago is
                        // ended and one created 10 seconds ago is kept.
                        if ((DateTime.Now - requestObj.GatewayRequestMetadata.CreatedTimeStamp.Value).TotalSeconds > clsMngStat_AppSettings.MaxWaitForGatewayReponseInSeconds)
                            isToRemove = true;
                    }
                    return isToRemove;
                }).Select(request => request.Key).ToList();

                foreach (string expiredRequestsID in lstExpiredGatewayRequestsIDs)
                {
                    // The request is fetched again just for the log entry. If it was ended in the
                    // meantime, requestObj is null and is logged that way.
                    gatewayConnObj.DicCurrGatewayRequests.TryGetValue(expiredRequestsID, out requestObjTemp);
                    IGatewayRequest requestObj = requestObjTemp as IGatewayRequest;

                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> WaitForGatewayReponse -> Failed", eLogActionType.WEB_WaitForGatewayReponse_Failed, requestObj);
                    gatewayConnObj.EndRequest(expiredRequestsID);
                }
            }
        }
        #region Public Members
        /// <summary>
        /// Registration is done entirely by the web database object, which keys the connection by
        /// gateway and SignalR connection ID.
        /// </summary>
        public override clsGatewayConnections RegisterGateway(clsGatewayInfo prmGatewayInfo, string prmConnectionId)
        {
            return base.WebDBObj.RegisterGateway(prmGatewayInfo, prmConnectionId);
        }

        /// <summary>
        /// Runs the database update on a background task and returns at once. Since nothing waits
        /// on the task, exceptions are caught and logged inside it, and an unknown gateway name is
        /// skipped without error.
        /// </summary>
        public override void UpdateGatewayInfo(string gatewayName, bool prmIsUpdateOnlyNetworkState)
        {
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    clsGatewayConnections currGatewayObj;
                    if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(gatewayName, out currGatewayObj))
                    {
                        base.WebDBObj.UpdateGatewayInfo(currGatewayObj, prmIsUpdateOnlyNetworkState);
                    }
                }
                catch (Exception ex)
                {
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_GatewaysRequests_Web.UpdateGatewayInfo");
                }
            });
        }

        /// <summary>
        /// Registers the gateway and, only when registration returns a connection object, raises
        /// the connected event with prmIsChangedGatewaySettings set to false.
        /// </summary>
        public override void RegisterGatewayInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            clsGatewayConnections currGatewayObj = RegisterGateway(prmGatewayInfo, prmSignalrConnectionID);
            if (currGatewayObj != null)
            {
                RaiseOnGatewayConnectedEvent(currGatewayObj.CommandHelpers, false);
            }
        }

        /// <summary>
        /// Handles a SignalR disconnect for a gateway. It logs the event, drops all pending
        /// requests and responses for the gateway, removes this connection ID, and, if the gateway
        /// is then no longer connected, raises the disconnected event and updates its network
        /// state.
        /// </summary>
        public override void SetGatewayDisconnected(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            string msg = string.Format("--- DalraZo.WebAppBL.GatewaysRequests.OnDisconnected");
            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddGatewayInfoMessageToLog(msg, eLogActionType.WEB_IN_GatewayConnection_Disconnected, prmGatewayInfo);

            clsGatewayConnections currGatewayObj;
            if (base.WebDBObj.TryGetGatewayConnectionObj(prmGatewayInfo.GatewayName, out currGatewayObj))
            {
                // The log needs gateway details even when CommandHelpers or its GatewayInfo is
                // missing, so a minimal info object is built from the connection's own fields.
                clsGatewayInfo gatewayInfoForLog = null;
                if (currGatewayObj.CommandHelpers != null && currGatewayObj.CommandHelpers.GatewayInfo != null)
                {
                    gatewayInfoForLog = currGatewayObj.CommandHelpers.GatewayInfo;
                }
                else
                {
                    gatewayInfoForLog = new clsGatewayInfo
                    {
                        GatewayName = currGatewayObj.GatewayName,
                        GatewayAliasName = currGatewayObj.GatewayAliasName,
                        GatewayToken = currGatewayObj.GatewayToken,
                        GatewayType = currGatewayObj.GatewayType,
                        GatewayVersion = currGatewayObj.GatewayVersion
                    };
                }

                // Clearing requests means any response arriving later is dropped by SetResponse,
                // since it needs a matching request. Clearing responses means a
                // WaitForGatewayReponse still polling for this gateway ends in its timeout branch.
                currGatewayObj.DicCurrGatewayRequests.Clear();
                currGatewayObj.DicCurrGatewayResponses.Clear();
                currGatewayObj.RemoveSignalRConnection(prmSignalrConnectionID);
                gatewayInfoForLog.WebDBInstanceObj = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj;
                
                // IsConnected is read after this connection ID was removed, so the disconnected
                // event, the final log entry and the database update happen only when nothing else
                // keeps the gateway connected.
                if (!currGatewayObj.IsConnected)
                {
                    RaiseOnGatewayDisconnectedEvent(currGatewayObj.CommandHelpers);
                    msg = string.Format("Gateway '{0}' is disconnected.", currGatewayObj.GatewayName);
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddGatewayInfoMessageToLog(msg, eLogActionType.WEB_IN_GatewayConnection_Disconnected_Finalized, gatewayInfoForLog, prmSignalrConnectionID);
                    // true means only the network state is updated; the update runs on a
                    // background task.
                    clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(currGatewayObj.GatewayName, true);
                }
            }
        }        

        /// <summary>
        /// Keeps the gateway's scanning flag in the database in step with the house scan state,
        /// then raises the state-changed event for any state as long as the gateway has a
        /// connection object.
        /// </summary>
        public override void UpdateGatewayHouseScanStatus(string prmGatewayName, eSystemStates prmSystemState)
        {
            switch (prmSystemState)
            {
                case eSystemStates.TriggerScan:
                    base.WebDBObj.SetGatewayIsScanningFlag(prmGatewayName, true);
                    break;

                // Both a finished scan and a scan that stops because group configuration is needed
                // clear the flag. States other than the three listed leave it as it is.
                case eSystemStates.ScanFinished:
                case eSystemStates.GroupConfigurationRequired:
                    base.WebDBObj.SetGatewayIsScanningFlag(prmGatewayName, false);
                    break;
            }

            clsGatewayConnections currGatewayObj;
            if (base.WebDBObj.TryGetGatewayConnectionObj(prmGatewayName, out currGatewayObj))
            {
                RaiseOnSystemStateChangedEvent(prmSystemState, currGatewayObj.CommandHelpers);
            }
        }

        /// <summary>
        /// Forwards a login to the older web server the gateway is connected to, via a JSON POST,
        /// and returns that server's login result. It throws when the gateway has no WebServerUrl;
        /// any failure during the call itself is logged and returned as Error.
        /// </summary>
        clsCheckLoginResult connectGatewayToPreviousVersionServer(clsGatewayInfo prmGatewayInfo, clsFarmConnection prmFarmConnection, clsFarmUser prmFarmUser, string prmLanguageName)
        {
            clsCheckLoginResult checkLoginObj = new clsCheckLoginResult { ResultCode = eCheckLoginResultCode.Error };
            if (!string.IsNullOrWhiteSpace(prmGatewayInfo.WebServerUrl))
            {
                // The service path is appended directly to WebServerUrl, so the stored URL must
                // end with a slash for the result to be a valid path.
                string strPrevVersionServerServicesUrl = prmGatewayInfo.WebServerUrl + "Services/InternalServices.svc/ConnectGatewayToPreviousVersionServer";
                try
                {
                    #region request                                   
                    var request = (HttpWebRequest)WebRequest.Create(strPrevVersionServerServicesUrl);
                    request.ContentType = "text/json";
                    request.Method = "POST";
                    // The body is a JSON object whose property names match the parameter names of
                    // ConnectGatewayToPreviousVersionServer below.
                    Dictionary<string, object> dicParams = new Dictionary<string, object> { { "prmGatewayInfo", prmGatewayInfo }, { "prmFarmConnection", prmFarmConnection }, { "prmFarmUser", prmFarmUser }, { "prmLanguageName", prmLanguageName } };
                    using (var streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string strJsonParams = JsonConvert.SerializeObject(dicParams);
                        streamWriter.Write(strJsonParams);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }
                    #endregion

                    #region response
                    using (var streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {
                        var reponseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsCheckLoginResult>>(streamReader.ReadToEnd());
                        
                        // The reply is wrapped in clsHelper_ServiceResponse. A null wrapper or a
                        // null inner result counts as a failure and is turned into an exception,
                        // which the catch below handles.
                        if (reponseObj != null && reponseObj.reponseObj != null)
                        {
                            checkLoginObj = reponseObj.reponseObj;
                        }
                        else
                        {
                            throw new Exception(string.Format("connectGatewayToPreviousVersionServer failed in previous version server url {0}", strPrevVersionServerServicesUrl));                            
                        }
                    }
                    #endregion
                }
                catch (Exception ex)
                {
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, string.Format("clsMngIns_GatewaysRequests_Web_WebAppBL.connectGatewayToPreviousVersionServer in previous version server url {0}", prmGatewayInfo.WebServerUrl));
                    // The connect-error text gets the full service URL as its format argument, and
                    // ResultCode stays Error from the initialiser.
                    checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Farm_ConnectError"), strPrevVersionServerServicesUrl);
                }
            }
            else
            {
                // This throw is outside the try, so it reaches the caller; in ConnectToGateway it
                // is caught by the Login catch block and becomes a connect error.
                throw new Exception(string.Format("connectGatewayToPreviousVersionServer failed in previous version server empty url"));
            }
            return checkLoginObj;
        }

        /// <summary>
        /// Links a user to one gateway and returns a login result with a farm connection token. The
        /// checks run in order: blocked user, gateway registered to this user, live connection
        /// object, gateway connected, not scanning. Each failing check returns Error with a
        /// localised message. On success the user's DicFarmsConnections is updated in place, and on
        /// the central web a gateway still served by an older server is also logged in there.
        /// </summary>
        public override clsCheckLoginResult ConnectToGateway(clsFarmUser prmRefFarmUser, string prmGatewayCode, string prmGatewayAliasName, string prmLanguageName)
        {
            clsCheckLoginResult checkLoginObj = new clsCheckLoginResult { ResultCode = eCheckLoginResultCode.Error };

            bool isUserBlocked = false;
            try
            {
                // Any row returned for this gateway and user name counts as blocked. A database
                // error stops the login with a connect-error message that uses the alias passed
                // in.
                DataTable dtIsBlockedUsers = base.WebDBObj.GetBlockedUsers(prmGatewayCode, prmRefFarmUser.UserName);
                if (dtIsBlockedUsers != null && dtIsBlockedUsers.Rows.Count > 0)
                {
                    isUserBlocked = true;                    
                }
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_GatewaysRequests_Web.ConnectToGateway -> WebDBObj.GetBlockedUsers");
                checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Farm_ConnectError"), prmGatewayAliasName);
                return checkLoginObj;
            }

            if (!isUserBlocked)
            {

                tb_RegisteredGateways currRegisteredGatewayObj;
                // The gateway must be registered to this user ID. If it is not, or it has no
                // connection object, the result is Invalid_Farm with the alias passed by the
                // caller.
                if (base.WebDBObj.TryGetRegisteredGatewayByUserIdAndGatewayName(prmRefFarmUser.ID, prmGatewayCode, out currRegisteredGatewayObj))
                {
                    clsGatewayConnections currGatewayObj;
                    if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(prmGatewayCode, out currGatewayObj))
                    {
                        // When the connection object has no CommandHelpers or GatewayInfo, none of
                        // the branches below set a message, and the result is Error with a null
                        // ResultMessage.
                        if (currGatewayObj != null && currGatewayObj.CommandHelpers != null && currGatewayObj.CommandHelpers.GatewayInfo != null)
                        {
                            if (currGatewayObj.IsConnected)
                            {
                                // While the gateway is scanning houses, logins are refused with a
                                // message that names the registered alias.
                                if (currGatewayObj.CommandHelpers.GatewayInfo.IsScanning)
                                {
                                    checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Farm_IsScannigHouses"), currRegisteredGatewayObj.GatewayAliasName);
                                }
                                else
                                {
                                    #region Login
                                    try
                                    {
                                        // Success is set first; later steps can turn it back to
                                        // Error, either after the previous-version server call or
                                        // in the catch.
                                        checkLoginObj.ResultCode = eCheckLoginResultCode.Success;
                                        checkLoginObj.FarmUser = prmRefFarmUser;

                                        bool isToCreateFarmConnection = false;
                                        if (prmRefFarmUser.DicFarmsConnections == null)
                                        {
                                            prmRefFarmUser.DicFarmsConnections = new Dictionary<string, clsFarmConnection>();
                                            isToCreateFarmConnection = true;
                                        }
                                        else
                                        {
                                            // A user keeps at most one farm connection per gateway
                                            // code here: an existing one is reused and its
                                            // timestamp refreshed. FirstOrDefault on a dictionary
                                            // returns a default pair when nothing matches, which
                                            // is why the result is compared with
                                            // default(KeyValuePair).
                                            var currGatewayConnectionTemp = prmRefFarmUser.DicFarmsConnections.FirstOrDefault(con => con.Value.GatewayName == currRegisteredGatewayObj.GatewayCode);
                                            if (currGatewayConnectionTemp.Equals(default(KeyValuePair<string, clsFarmConnection>)))
                                            {
                                                isToCreateFarmConnection = true;
                                            }
                                            else
                                            {
                                                checkLoginObj.FarmConnectionInfo = currGatewayConnectionTemp.Value;
                                                currGatewayConnectionTemp.Value.LastAccessDT = DateTime.Now;
                                            }
                                        }

                                        if (isToCreateFarmConnection)
                                        {
                                            // New connections get a random GUID token, which the
                                            // client later sends as the farmConnectionToken
                                            // header.
                                            clsFarmConnection newGatewayConnection = new clsFarmConnection { ConnectionToken = Guid.NewGuid().ToString(), GatewayName = currRegisteredGatewayObj.GatewayCode, LastAccessDT = DateTime.Now };
                                            checkLoginObj.FarmConnectionInfo = newGatewayConnection;
                                            prmRefFarmUser.DicFarmsConnections.Add(newGatewayConnection.ConnectionToken, newGatewayConnection);
                                        }

                                        clsGatewayConnections gatewayConnection;
                                        // Applies only on the central web, and only when the
                                        // gateway reports that it is not on the latest-version web
                                        // server. The farm connection is then marked with that
                                        // server's URL and the login is repeated there.
                                        if (clsMngStat_AppSettings.IsCentralWeb && base.WebDBObj.TryGetGatewayConnectionObj(currRegisteredGatewayObj.GatewayCode, out gatewayConnection) && gatewayConnection.CommandHelpers != null && gatewayConnection.CommandHelpers.GatewayInfo != null &&
                                            !gatewayConnection.CommandHelpers.GatewayInfo.IsConnectedToLastVersionWebServer)
                                        {
                                            checkLoginObj.FarmConnectionInfo.IsConnectedToPreviousVersionServer = true;
                                            checkLoginObj.FarmConnectionInfo.WebServerUrl = gatewayConnection.CommandHelpers.GatewayInfo.WebServerUrl;                                            
                                            clsCheckLoginResult prevServerLoginObj = connectGatewayToPreviousVersionServer(gatewayConnection.CommandHelpers.GatewayInfo, checkLoginObj.FarmConnectionInfo, prmRefFarmUser, prmLanguageName);
                                            // A failed remote login turns the result into Error
                                            // and passes on the remote message. The farm
                                            // connection added above stays in the user's
                                            // dictionary either way.
                                            if (prevServerLoginObj == null || prevServerLoginObj.ResultCode != eCheckLoginResultCode.Success)
                                            {
                                                checkLoginObj.ResultCode = eCheckLoginResultCode.Error;
                                                checkLoginObj.ResultMessage = prevServerLoginObj != null ? prevServerLoginObj.ResultMessage : null;
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // Any exception in the login block, including the
                                        // empty-URL exception from
                                        // connectGatewayToPreviousVersionServer, ends as Error
                                        // with a connect-error message that names the registered
                                        // alias.
                                        clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_GatewaysRequests_Web.ConnectToGateway -> Login");
                                        checkLoginObj.ResultCode = eCheckLoginResultCode.Error;
                                        checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Farm_ConnectError"), currRegisteredGatewayObj.GatewayAliasName);
                                    }
                                    #endregion
                                }
                            }
                            else
                            {
                                checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Farm_NotConnectd"), currRegisteredGatewayObj.GatewayAliasName);
                            }
                        }
                    }
                    else
                    {
                        checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Invalid_Farm"), prmGatewayAliasName);
                    }

                }
                else
                {
                    checkLoginObj.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Invalid_Farm"), prmGatewayAliasName);
                }
            }
            else
            {
                checkLoginObj.ResultMessage = MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_User_Is_Blocked");
            }

            return checkLoginObj;
        }

        /// <summary>
        /// Receiving side of the forwarded login. It sets up a session for the forwarded user,
        /// registers the farm connection token issued by the other server, and then runs the normal
        /// ConnectToGateway. If the gateway info or the user is null, it returns Error with no
        /// message.
        /// </summary>
        public override clsCheckLoginResult ConnectGatewayToPreviousVersionServer(clsGatewayInfo prmGatewayInfo, clsFarmConnection prmFarmConnection, clsFarmUser prmFarmUser, string prmLanguageName)
        {
            clsCheckLoginResult checkLoginObj = new clsCheckLoginResult { ResultCode = eCheckLoginResultCode.Error };
            if (prmGatewayInfo != null && prmFarmUser != null)
            {
                // The session is stored under the forwarded user's token and ID, with the
                // gateway's region URL.
                clsMngStat_UsersSessions.AddUserSession(prmFarmUser.UserToken, prmFarmUser.ID, prmGatewayInfo.RegionUrl);
                clsFarmUser prmRefFarmUser = clsFarmUser.SetUserSession(prmFarmUser);

                checkLoginObj.FarmUser = prmRefFarmUser;
                if (prmFarmConnection != null)
                {
                    checkLoginObj.FarmConnectionInfo = prmFarmConnection;
                    // Adding the forwarded token before ConnectToGateway means ConnectToGateway
                    // finds an existing connection for this gateway code and reuses it, so both
                    // servers accept the same farmConnectionToken.
                    if (!prmRefFarmUser.DicFarmsConnections.ContainsKey(prmFarmConnection.ConnectionToken))
                    {                        
                        prmRefFarmUser.DicFarmsConnections.Add(prmFarmConnection.ConnectionToken, prmFarmConnection);
                    }
                }
                // The result is replaced entirely by ConnectToGateway's result; the FarmUser and
                // FarmConnectionInfo set above are not kept.
                checkLoginObj = ConnectToGateway(prmRefFarmUser, prmGatewayInfo.GatewayName, prmGatewayInfo.GatewayAliasName, prmLanguageName);
            }
            return checkLoginObj;
        }

        /// <summary>
        /// Checks the user name and password through the web database. On success it may
        /// auto-connect a single gateway, saves a changed supported language, and stores the user
        /// in the session. Any other outcome returns the invalid user name or password message.
        /// </summary>
        public override clsCheckLoginResult Login(string prmUserName, string prmPassword, string prmLanguageName, string prmAnalyticsID = null, bool prmIsNativeAppLogin = false)
        {
            clsCheckLoginResult checkLoginObj = new clsCheckLoginResult { ResultCode = eCheckLoginResultCode.Error };

            checkLoginObj = base.WebDBObj.CheckLogin(prmUserName, prmPassword, prmAnalyticsID, prmIsNativeAppLogin);
            if (checkLoginObj != null && checkLoginObj.ResultCode == eCheckLoginResultCode.Success)
            {
                if (checkLoginObj.FarmUser != null)
                {
                    ConcurrentDictionary<string, tb_RegisteredGateways> dicRegisteredGateways;
                    // The user is connected automatically only when exactly one gateway is
                    // registered to them. Only the farm connection is copied from that result, so
                    // a failed gateway connect does not change the login's ResultCode.
                    if (base.WebDBObj.TryGetDicRegisteredGatewayByUserId(checkLoginObj.FarmUser.ID, out dicRegisteredGateways) && dicRegisteredGateways.Count == 1)
                    {
                        tb_RegisteredGateways r = dicRegisteredGateways.Values.FirstOrDefault();
                        clsGatewayInfo prmGatewayInfo = new clsGatewayInfo { GatewayName = r.GatewayCode, GatewayAliasName = r.GatewayAliasName };
						prmGatewayInfo.WebDBInstanceObj = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj;

	                    clsCheckLoginResult result = ConnectToGateway(checkLoginObj.FarmUser, prmGatewayInfo.GatewayName, prmGatewayInfo.GatewayAliasName, prmLanguageName);
                        checkLoginObj.FarmConnectionInfo = result.FarmConnectionInfo;
                    }
                    // The language is saved only when it is one of the supported languages and
                    // differs from the user's current one; an unsupported name leaves the stored
                    // language unchanged.
                    if (clsLanguage.SupportedLanguages.Contains(prmLanguageName) && checkLoginObj.FarmUser.Language != prmLanguageName)
                    {
                        checkLoginObj.FarmUser.Language = prmLanguageName;
                        base.WebDBObj.SaveFarmUser(checkLoginObj.FarmUser, false, prmLanguageName);
                    }

                    // The session is set last, so the cached user already holds the new farm
                    // connection and language.
                    clsFarmUser.SetUserSession(checkLoginObj.FarmUser);
                }
                else
                {
                    checkLoginObj.ResultMessage = MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Invalid_UserName_Password");
                }
            }
            else
            {
                checkLoginObj.ResultMessage = MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Invalid_UserName_Password");
            }

            return checkLoginObj;
        }

        /// <summary>
        /// Validates and saves a gateway's alias name. With
        /// prmIsOnlyCheckIfGatewayAliasNameIsAvailable set, only the availability check runs.
        /// Problems are returned as validation notifications; a failure on the gateway side throws
        /// instead.
        /// </summary>
        public override clsHelper_ServiceSaveReponse SaveGatewayInfo(clsGatewayInfo prmGatewayInfo, string prmGatewayCodeToRepalce, int prmUserID, List<int> prmLstAccountIDs, bool prmIsOnlyCheckIfGatewayAliasNameIsAvailable = false)
        {
            clsHelper_ServiceSaveReponse saveResponseObj = new clsHelper_ServiceSaveReponse();
            saveResponseObj.lstValidationNotifications = new List<clsValidationNotification>();
            // Both a missing gateway name and a missing alias produce the same notification key,
            // and no database call is made.
            if (string.IsNullOrEmpty(prmGatewayInfo.GatewayName))
            {
                saveResponseObj.lstValidationNotifications.Add(new clsValidationNotification { FieldName = "AP_Activation_GatewayName_Is_Mandatory" });
            }
            else if (string.IsNullOrEmpty(prmGatewayInfo.GatewayAliasName))
            {
                saveResponseObj.lstValidationNotifications.Add(new clsValidationNotification { FieldName = "AP_Activation_GatewayName_Is_Mandatory" });
            }
            else
            {
                using (clsHelperMngIns_AdoDataSet dataSetHelper = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    string strLingToSqlAccountIDs = null;
                    // Account IDs are sent as one comma-separated string. Example: [3, 7, 12]
                    // becomes "3,7,12", while a null or empty list sends null.
                    if (prmLstAccountIDs != null && prmLstAccountIDs.Count > 0)
                        strLingToSqlAccountIDs = string.Join<int>(",", prmLstAccountIDs);

                    Dictionary<string, object> dicStorePars = new Dictionary<string, object>();
                    var gatewayCode = prmGatewayInfo.GatewayName;
                    // For the availability check, a non-blank replacement code is used in place of
                    // the gateway name.
                    if (!string.IsNullOrWhiteSpace(prmGatewayCodeToRepalce))
                        gatewayCode = prmGatewayCodeToRepalce;

                    dicStorePars.Add("@GatewayCode", gatewayCode);
                    dicStorePars.Add("@GatewayAliasName", prmGatewayInfo.GatewayAliasName);
                    dicStorePars.Add("@AccountIDs", strLingToSqlAccountIDs);
                    dicStorePars.Add("@UserID", prmUserID);
                    var dt = dataSetHelper.ExecuteSpDataTable("[VelvonoWeb].[CheckIfGatewayAliasNameIsAvailable]", dicStorePars);
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        // A returned row means the alias is already taken. The notification
                        // carries the AccountName from the first row, and nothing is saved.
                        saveResponseObj.lstValidationNotifications.Add(new clsValidationNotification { FieldName = "AP_Activation_Friendly_Farm_Name_Occupied", Message = dt.Rows[0]["AccountName"].ToString() });
                    }
                    else
                    {                        
                        if (!prmIsOnlyCheckIfGatewayAliasNameIsAvailable)
                        {
                            dicStorePars = new Dictionary<string, object>();
                            dicStorePars.Add("@GatewayCode", prmGatewayInfo.GatewayName);
                            dicStorePars.Add("@GatewayAliasName", prmGatewayInfo.GatewayAliasName);
                            dicStorePars.Add("@GatewayCodeToRepalce", prmGatewayCodeToRepalce);
                            // The save procedure gets the original gateway name and the
                            // replacement code separately, and its scalar int result becomes
                            // objID.
                            saveResponseObj.objID = dataSetHelper.ExecuteSpScalar<int>("[VelvonoWeb].[ChangeGatewayAliasName]", dicStorePars);

                            // The account cache is refreshed so cached user accounts pick up the
                            // changed alias or code.
                            base.WebDBObj.RefreshAllUserAccountsCache();

                            // The new info is pushed to the gateway only when the current
                            // request's user has a connected gateway with a SignalR client.
                            // Otherwise the database change alone is returned as success.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                                clsGatewayRequest<clsGatewayInfo> gatewaySaveRequest = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj("SaveGatewayInfo", prmGatewayInfo);
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveGatewayInfo -> Before call gateway method", eLogActionType.WEB_OUT_GatewayConnection_SaveGatewayInfo_BeforeCallingMethod, gatewaySaveRequest);
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.SaveGatewayInfo(gatewaySaveRequest);
                                var serviceReponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, gatewaySaveRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                // WaitForGatewayReponse returns an ErrorObj on timeout, so a
                                // gateway that does not answer in time also leads to this
                                // exception. The exception is raised after ChangeGatewayAliasName
                                // has already run.
                                if (serviceReponse == null || serviceReponse.ErrorObj != null)
                                    throw new Exception("SaveGatewayInfo failed in gateway");
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveGatewayInfo -> Complete Process", eLogActionType.WEB_OUT_GatewayConnection_SaveGatewayInfo_Success, gatewaySaveRequest);
                            }
                        }
                    }
                }
            }
            return saveResponseObj;
        }

        /// <summary>
        /// Sends alarm settings to the current user's connected gateway and waits for its reply.
        /// Only prmAlarmSettingsObj is used. With no connected gateway it returns an empty response
        /// without sending anything, and an error or timeout from the gateway throws.
        /// </summary>
        public override clsHelper_ServiceSaveReponse SaveAlarmSettings(clsAlarmSettings prmAlarmSettingsObj, string prmGatewayCodeToRepalce, int prmUserID, List<int> prmLstAccountIDs, bool prmIsOnlyCheckIfGatewayAliasNameIsAvailable = false)
        {
            clsHelper_ServiceSaveReponse saveResponseObj = new clsHelper_ServiceSaveReponse();
            saveResponseObj.lstValidationNotifications = new List<clsValidationNotification>();

            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
            {
                clsGatewayRequest<clsAlarmSettings> gatewaySaveRequest = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj("SaveAlarmSettings", prmAlarmSettingsObj);                
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveAlarmSettings -> Before call gateway method", eLogActionType.WEB_OUT_GatewayConnection_SaveGatewayInfo_BeforeCallingMethod, gatewaySaveRequest);
                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.SaveAlarmSettings(gatewaySaveRequest);
                var serviceReponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, gatewaySaveRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                if (serviceReponse == null || serviceReponse.ErrorObj != null)
                    throw new Exception("SaveAlarmSettings failed in gateway");
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveAlarmSettings -> Complete Process", eLogActionType.WEB_OUT_GatewayConnection_SaveGatewayInfo_Success, gatewaySaveRequest);
            }

            return saveResponseObj;
        }

        /// <summary>
        /// Waits on the calling thread until the gateway's response for prmRequestID appears, or
        /// MaxWaitForGatewayReponseInSeconds has passed since entry. The request is ended in every
        /// case, and a timeout is returned as a response with error code 999 instead of as null.
        /// </summary>
        public override clsGatewayResponse<TResponse> WaitForGatewayReponse<TResponse>(clsGatewayConnections currGatewayObj, string prmRequestID)
        {
            //start waiting for response with the output                        
            var currTime = DateTime.Now;
            object responseObjTemp = null;
            object requestObjTemp;
            IGatewayRequest requestObj = null;
            // The request is looked up before waiting only so it can be logged on timeout; it may
            // be null if the request was already ended.
            if (currGatewayObj.DicCurrGatewayRequests.TryGetValue(prmRequestID, out requestObjTemp))
            {
                requestObj = requestObjTemp as IGatewayRequest;                
            }
            // Polls every ThreadSleepMilliseconds. Example: a 30-second limit with a 100 ms sleep
            // gives about 300 checks before the deadline.
            while (!currGatewayObj.DicCurrGatewayResponses.TryGetValue(prmRequestID, out responseObjTemp) && currTime.AddSeconds(clsMngStat_AppSettings.MaxWaitForGatewayReponseInSeconds) > DateTime.Now)
            {
                System.Threading.Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
            }

            //check if there is timeout or gateway message received
            clsGatewayResponse<TResponse> responseObj;
            IGatewayRequest gatewayRequestObj;
            // A response stored with a different TResponse type fails this type test and is
            // treated the same as a timeout.
            if (!(responseObjTemp is clsGatewayResponse<TResponse>))
            {
                //gateway message Timeout
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> WaitForGatewayReponse -> Timeout", eLogActionType.WEB_WaitForGatewayReponse_Timeout, requestObj);
                currGatewayObj.EndRequest(prmRequestID);
                responseObj = new clsGatewayResponse<TResponse>();
                responseObj.ErrorObj = new clsResponseError(999, "timeout");
            }
            else//gateway message repsonse received
            {
                responseObj = (clsGatewayResponse<TResponse>)responseObjTemp;
                gatewayRequestObj = responseObj;
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> WaitForGatewayReponse -> End", eLogActionType.WEB_WaitForGatewayReponse_End, gatewayRequestObj);
                // EndRequest runs in both branches, so a request never stays in the pending
                // dictionaries after its wait is over.
                currGatewayObj.EndRequest(prmRequestID);
            }

            return responseObj;
        }

        /// <summary>
        /// Called when a gateway answers. The response is stored only when its gateway and request
        /// ID are still pending, so answers to requests that were ended, timed out or cleared are
        /// dropped. The log entry is written in every case.
        /// </summary>
        public override void SetResponse<TResponse>(string prmGatewayName, clsGatewayResponse<TResponse> prmGatewayResponseObj)
        {
            clsGatewayConnections currGatewayObj;
            if (base.WebDBObj.TryGetGatewayConnectionObj(prmGatewayName, out currGatewayObj))
            {
                object requestObjTemp;
                if (currGatewayObj.DicCurrGatewayRequests.TryGetValue(prmGatewayResponseObj.GatewayRequestMetadata.SpecificGatewayRequestID, out requestObjTemp))
                {
                    // TryAdd keeps the first response for a request ID and ignores any later one.
                    currGatewayObj.DicCurrGatewayResponses.TryAdd(prmGatewayResponseObj.GatewayRequestMetadata.SpecificGatewayRequestID, prmGatewayResponseObj);
                }
            }
            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetResponse -> end", eLogActionType.WEB_IN_GatewayConnection_SetResponse_End, prmGatewayResponseObj);
        }

        /// <summary>
        /// Returns the SignalR client proxy for a given gateway connection, or null when it is null
        /// or not connected.
        /// </summary>
        public override object GetConnectedGatewayClient(clsGatewayConnections prmGatewayConnection)
        {
            object gatewayClient = null;
            if (prmGatewayConnection != null && prmGatewayConnection.IsConnected)
                gatewayClient = _gatewaysRequestsHubContext.Clients.Client(prmGatewayConnection.GetSignalRConnection());
            return gatewayClient;
        }

        /// <summary>
        /// Answers a gateway's connection check by filling in the request object itself with
        /// whether the server sees it as connected over SignalR, and returns that same object. An
        /// unknown gateway gets the object back unchanged.
        /// </summary>
        public override clsCommunicationStatus GetGatewayCommunicationStatus(clsCommunicationStatus prmGatewayCommStatusRequest)
        {
            clsCommunicationStatus gatewayCommStatusResponse = prmGatewayCommStatusRequest;
            clsGatewayConnections currGatewayObj;
            if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(prmGatewayCommStatusRequest.GatewayName, out currGatewayObj) && currGatewayObj != null)
            {
                gatewayCommStatusResponse.Response_IsSignalRConnected = currGatewayObj.IsConnected;
                gatewayCommStatusResponse.ResponseDT = DateTime.Now;
                // The time of the last check is kept on the connection object for the gateway.
                currGatewayObj.LastComboxCommunicationTestDT = DateTime.Now;

                // The gateway is asking, so it believes it is connected; a server-side connection
                // marked as not connected is logged as a mismatch.
                if (!currGatewayObj.IsConnected)
                {
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddGatewayInfoMessageToLog("Gateway SignalR Communication Status Is ON While On The Server Its OFF", eLogActionType.WEB_IN_GatewayConnection_Disconnected, currGatewayObj.CommandHelpers != null ? currGatewayObj.CommandHelpers.GatewayInfo : null);

                    LogManagerObj.AddInfoMessageToAllLogs("Unrecognized SignalR Connection At The Server, Reconnecting ...");
                }
            }

            return gatewayCommStatusResponse;
        }

        /// <summary>
        /// Chooses the web server URL a gateway should use, based on its region and version. It
        /// starts from the latest-version URL for this region, switches to a region navigation URL
        /// when a version bracket matches, and otherwise may use the gateway's hosting site URL.
        /// </summary>
        public override string GetGatewayServerUrl(clsGatewayInfo prmGatewayInfo)
        {
            string regionUrl = clsMngStat_AppSettings.RegionUrl;
            // Without a configured RegionUrl, the region URL is built from the current request's
            // scheme, host and port plus the application path.
            if (string.IsNullOrWhiteSpace(regionUrl) && HttpContext.Current != null && HttpContext.Current.Request != null)
            {
                regionUrl = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) + HttpContext.Current.Request.ApplicationPath;                
            }

            // Double-checked lazy load. The outer test avoids the lock once the tables are loaded,
            // and the inner test stops a second thread that was waiting from loading them again.
            if (dicServerRegionsUrls == null)
            {
                lock (lockServerNavigationUrls)
                {
                    if (dicServerRegionsUrls == null)
                        initGatewaysServerNavigationUrls();
                }
            }

            string gatewayServerUrl = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(regionUrl);
            string currIterationServerUrl = gatewayServerUrl;
            if (prmGatewayInfo != null && !string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayVersion) && dicServerRegionsUrls != null && dicGatewaysServerNavigationUrls != null)
            {
                // A blank region code defaults to "USA", and the default is written back onto the
                // caller's object.
                if (string.IsNullOrWhiteSpace(prmGatewayInfo.RegionCode))
                    prmGatewayInfo.RegionCode = "USA";

                Version gatwayVersion;
                if (dicServerRegionsUrls.ContainsKey(prmGatewayInfo.RegionCode) && Version.TryParse(prmGatewayInfo.GatewayVersion, out gatwayVersion))
                {
                    List<Version> lstDbRegionCodeVersions = new List<Version>();
                    foreach (string storedServersNavigationUrls in dicGatewaysServerNavigationUrls.Keys)
                    {
                        Version regionCodeVersioTemp;
                        // Collects the versions stored for this region, matching the key prefix
                        // without regard to case. Example: for region "USA", the keys "USA_1.0",
                        // "usa_2.5" and "USA_3.0" give the versions 1.0, 2.5 and 3.0.
                        if (storedServersNavigationUrls.ToLower().StartsWith(prmGatewayInfo.RegionCode.ToLower() + "_") && Version.TryParse(storedServersNavigationUrls.ToLower().Replace(prmGatewayInfo.RegionCode.ToLower() + "_", string.Empty), out regionCodeVersioTemp))
                            lstDbRegionCodeVersions.Add(regionCodeVersioTemp);
                    }

                    if (lstDbRegionCodeVersions != null && lstDbRegionCodeVersions.Count > 0)
                    {
                        string currBelongingServerNavigationUrlKey = null;
                        
                        // The list is sorted newest first, so Last() is the oldest version. A
                        // gateway older than every bracket is sent to the oldest one.
                        lstDbRegionCodeVersions = lstDbRegionCodeVersions.OrderByDescending(ver => ver).ToList();
                        Version minVerForRegionCode = lstDbRegionCodeVersions.Last();
                        if (gatwayVersion < minVerForRegionCode)
                        {
                            currBelongingServerNavigationUrlKey = prmGatewayInfo.RegionCode + "_" + minVerForRegionCode.ToString();                            
                        }
                        else
                        {
                            // Otherwise the first bracket not newer than the gateway is used.
                            // Example: with 3.0, 2.5 and 1.0, a gateway at 2.7 skips 3.0 and gets
                            // the key for 2.5.
                            foreach (Version regionCodeVersio in lstDbRegionCodeVersions)
                            {
                                if (gatwayVersion >= regionCodeVersio)
                                {
                                    currBelongingServerNavigationUrlKey = prmGatewayInfo.RegionCode + "_" + regionCodeVersio.ToString();
                                    break;
                                }
                            }
                        }

                        if (currBelongingServerNavigationUrlKey != null && dicGatewaysServerNavigationUrls.ContainsKey(currBelongingServerNavigationUrlKey))
                        {
                            // The key is rebuilt from the region code as given and
                            // Version.ToString, so it is used only when that text is also a stored
                            // key. Slashes are trimmed from both parts before they are joined with
                            // single slashes and a trailing slash.
                            gatewayServerUrl = dicServerRegionsUrls[prmGatewayInfo.RegionCode].Trim(new char[] { '/' }) + "/" + dicGatewaysServerNavigationUrls[currBelongingServerNavigationUrlKey].Trim(new char[] { '/' }) + "/";
                        }

                        // When no navigation URL replaced the default, a gateway listed in the
                        // hosting table gets its hosting site's URL, provided that site code is
                        // known.
                        if (currIterationServerUrl == gatewayServerUrl && dicGatewaysHostingUrls != null && dicGatewaysHostingUrls.ContainsKey(prmGatewayInfo.GatewayName))
                        {
                            var hostingSiteCode = dicGatewaysHostingUrls[prmGatewayInfo.GatewayName];
                            if (dicHostingSites.ContainsKey(hostingSiteCode))
                            {
                                gatewayServerUrl = dicHostingSites[hostingSiteCode];
                            }
                        }
                    }
                }
            }
            return gatewayServerUrl;
        }
        #endregion

        #region Gateway License
        /// <summary>
        /// Issues or confirms a license for a registered gateway. The gateway code and MAC address
        /// must both be present and non-blank. With no license rows, a new six-month license
        /// starting today is created; otherwise an existing valid license is returned only if a MAC
        /// address matches. Any other case returns null.
        /// </summary>
        public override clsLicenseInfo ActivateGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams)
        {
            clsLicenseInfo licenseInfoObj = null;
            if (prmDicLicenseParams != null && prmDicLicenseParams.ContainsKey(eLicenseParams.GatewayCode) && prmDicLicenseParams[eLicenseParams.GatewayCode] != null &&
                prmDicLicenseParams.ContainsKey(eLicenseParams.MacAddress) && prmDicLicenseParams[eLicenseParams.MacAddress] != null)
            {
                string prmGatewayCode = prmDicLicenseParams[eLicenseParams.GatewayCode].ToString();
                string prmMacAddress = prmDicLicenseParams[eLicenseParams.MacAddress].ToString();

                if (!string.IsNullOrWhiteSpace(prmGatewayCode) && !string.IsNullOrWhiteSpace(prmMacAddress) && WebDBObj.CheckIfGatewayIsRegistered(prmGatewayCode))
                {
                    DataTable dtLicenseInfo = WebDBObj.CheckActiveGatewayLicense(prmGatewayCode);

                    #region Add new gateway license
                    if (dtLicenseInfo == null || dtLicenseInfo.Rows.Count == 0)
                    {
                        // AddMonths(6) keeps the day of the month, or moves it back to the last
                        // day when the target month is shorter. The key is a new random GUID.
                        licenseInfoObj = new clsLicenseInfo
                        {
                            EffectiveDT = DateTime.Today,
                            ExpirationDT = DateTime.Today.AddMonths(6),
                            LicenseKey = Guid.NewGuid().ToString()
                        };

                        // Any effective date, expiration date or key supplied by the caller is
                        // replaced in the caller's own dictionary, so AddGatewayLicense stores the
                        // values generated here.
                        if (prmDicLicenseParams.ContainsKey(eLicenseParams.EffectiveDT))
                            prmDicLicenseParams.Remove(eLicenseParams.EffectiveDT);
                        prmDicLicenseParams.Add(eLicenseParams.EffectiveDT, licenseInfoObj.EffectiveDT);

                        if (prmDicLicenseParams.ContainsKey(eLicenseParams.ExpirationDT))
                            prmDicLicenseParams.Remove(eLicenseParams.ExpirationDT);
                        prmDicLicenseParams.Add(eLicenseParams.ExpirationDT, licenseInfoObj.ExpirationDT);

                        if (prmDicLicenseParams.ContainsKey(eLicenseParams.LicenseKey))
                            prmDicLicenseParams.Remove(eLicenseParams.LicenseKey);
                        prmDicLicenseParams.Add(eLicenseParams.LicenseKey, licenseInfoObj.LicenseKey);

                        WebDBObj.AddGatewayLicense(prmDicLicenseParams);
                    }
                    #endregion
                    else
                    {
                        // When rows exist but none is valid today or none matches the MAC address,
                        // the result is null and no new license is created.
                        licenseInfoObj = getValidGatewayLicense(dtLicenseInfo, prmMacAddress);
                    }
                }
            }
            return licenseInfoObj;
        }

        /// <summary>
        /// Read-only form of ActivateGatewayLicense. It does not check that the gateway is
        /// registered, never creates a license, and returns null unless a valid license matches the
        /// MAC address.
        /// </summary>
        public override clsLicenseInfo CheckActiveGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams)
        {
            clsLicenseInfo licenseInfoObj = null;
            if (prmDicLicenseParams != null && prmDicLicenseParams.ContainsKey(eLicenseParams.GatewayCode) && prmDicLicenseParams[eLicenseParams.GatewayCode] != null &&
                prmDicLicenseParams.ContainsKey(eLicenseParams.MacAddress) && prmDicLicenseParams[eLicenseParams.MacAddress] != null)
            {
                string prmGatewayCode = prmDicLicenseParams[eLicenseParams.GatewayCode].ToString();
                string prmMacAddress = prmDicLicenseParams[eLicenseParams.MacAddress].ToString();

                if (!string.IsNullOrWhiteSpace(prmGatewayCode) && !string.IsNullOrWhiteSpace(prmMacAddress))
                {
                    DataTable dtLicenseInfo = WebDBObj.CheckActiveGatewayLicense(prmGatewayCode);
                    licenseInfoObj = getValidGatewayLicense(dtLicenseInfo, prmMacAddress);
                }
            }
            return licenseInfoObj;
        }

        /// <summary>
        /// Returns the license from the first row that is valid today, provided it shares at least
        /// one MAC address with prmMacAddress. Otherwise it returns null.
        /// </summary>
        clsLicenseInfo getValidGatewayLicense(DataTable prmDtLicenseInfo, string prmMacAddress)
        {
            clsLicenseInfo licenseInfoObj = null;            
            if (prmDtLicenseInfo != null && prmDtLicenseInfo.Rows.Count > 0)
            {
                // Both ends of the range are inclusive: a row whose expiration date is today still
                // counts. Only the first row that qualifies is checked against the MAC addresses;
                // later rows are not tried.
                var licenseInfoRow = prmDtLicenseInfo.AsEnumerable().FirstOrDefault(row =>
                {
                    var effectiveDT = Convert.ToDateTime(row["EffectiveDT"]);
                    var expirationDT = Convert.ToDateTime(row["ExpirationDT"]);
                    return effectiveDT <= DateTime.Today && expirationDT >= DateTime.Today;
                });

                if (licenseInfoRow != null)
                {
                    // Both sides are comma-separated lists with empty entries removed but without
                    // trimming, and entries are compared exactly. Example: "A,B" and "B,C" match
                    // on B, while "A, B" yields " B", which does not equal "B".
                    string[] arrMacAddressParam = prmMacAddress.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                    string[] arrMacAddressFromDb = licenseInfoRow["MacAddress"].ToString().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                    if (arrMacAddressParam.Length > 0 && arrMacAddressFromDb.Length > 0 && arrMacAddressFromDb.Any(macAddress => arrMacAddressParam.Contains(macAddress)))
                    {
                        licenseInfoObj = new clsLicenseInfo
                        {
                            LicenseKey = licenseInfoRow["LicenseKey"].ToString(),
                            EffectiveDT = Convert.ToDateTime(licenseInfoRow["EffectiveDT"]),
                            ExpirationDT = Convert.ToDateTime(licenseInfoRow["ExpirationDT"])
                        };
                    }
                }
            }
            return licenseInfoObj;
        }
        #endregion

        #region gateway events     
        /// <summary>
        /// Every event override below passes its arguments unchanged to the base implementation.
        /// </summary>
        public override void RaiseOnAlarmChangedEvent(int prmHouseNumber, int prmRoomNumber, List<AlarmData> prmLsAlarm, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnAlarmChangedEvent(prmHouseNumber, prmRoomNumber, prmLsAlarm, prmCommandHelpers);
        }

        public override void RaiseOnSetCollectLogsEvent(CollectorNotificationEventArgs prmEvent, List<clsDataCollectLogRecord> prmQueLogRecords)
        {
            base.RaiseOnSetCollectLogsEvent(prmEvent, prmQueLogRecords);
        }

        public override void RaiseOnTempReminderMsgShowEvent(int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnTempReminderMsgShowEvent(prmHouseNumber, prmRoomNumber, prmTempReminderMsg, prmCommandHelpers);
        }

        public override void RaiseOnWarningMsgShowEvent(int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnWarningMsgShowEvent(prmHouseNumber, prmRoomNumber, prmWarningMsg, prmCommandHelpers);
        }

        public override void RaiseOnSendToAllStatusEvent(int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnSendToAllStatusEvent(prmHouseNumber, prmResult, prmErrMsg, prmCommandHelpers);
        }

        public override void RaiseOnControllerDTChangedEvent(int prmHouseNumber, int prmRoomNumber, clsOverviewStatus prmOverviewStatus, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnControllerDTChangedEvent(prmHouseNumber, prmRoomNumber, prmOverviewStatus, prmCommandHelpers);
        }

        public override void RaiseOnMenuChangeEvent(int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnMenuChangeEvent(prmHouseNumber, prmRoomNumber, prmMenu, prmCommandHelpers);
        }

        public override void RaiseOnSystemNotificationEvent(int prmHouseNumber, int prmRoomNumber, List<clsSystemNotification> prmLsNotification, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnSystemNotificationEvent(prmHouseNumber, prmRoomNumber, prmLsNotification, prmCommandHelpers);
        }

        public override void RaiseOnSystemStateChangedEvent(eSystemStates prmEnumNewState, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnSystemStateChangedEvent(prmEnumNewState, prmCommandHelpers);
        }

        public override void RaiseOnGatewayConnectedEvent(clsMngIns_CommandHelpers prmCommandHelpers, bool prmIsChangedGatewaySettings)
        {
            base.RaiseOnGatewayConnectedEvent(prmCommandHelpers, prmIsChangedGatewaySettings);
        }

        public override void RaiseOnGatewayDisconnectedEvent(clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnGatewayDisconnectedEvent(prmCommandHelpers);
        }

        public override void RaiseOnUnifiedDashboardDataChanged(clsSiteControllersInfoResponse prmSiteControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            base.RaiseOnUnifiedDashboardDataChanged(prmSiteControllersInfo, prmCommandHelpers, prmGatewayRequest);
        }

        public override void RaiseOnControllerStatusChangedEvent(int prmHouseNumber, int prmRoomNumber, clsControllerStatusResponse prmControllerStatusResponse, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            base.RaiseOnControllerStatusChangedEvent(prmHouseNumber, prmRoomNumber, prmControllerStatusResponse, prmCommandHelpers);
        }
        #endregion
    }
}
