/*
 * Links the local gateway, which scans houses and their controllers, with page clients and with a
 * SignalR hub on the central site. The constructor subscribes this instance to static events of
 * the controller API, the collect service and the gateway service, and starts a 30-second timer
 * that opens or closes the hub connection when web communication is switched in cellular mode.
 * InitializeGateway loads the stored gateway data, starts the controller network when houses are
 * configured, calls ReolveConnectGatewayToWeb, syncs the dashboard and then registers and starts
 * scheduled tasks that call back into this instance. A scan request clears the alarm map and the
 * site info, and the site-controllers-ready handler rebuilds them when the scan ends. Much of the
 * state is static and shared with other classes, such as the command helpers, the time-gap data
 * and the scheduled task manager.
 */
using Microsoft.AspNet.SignalR.Client;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Timers;
using System.Web.Routing;
using DalraZo.Core;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.GatewayBL.ScheduledTasks;
using DalraZo.Helpers;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.Helpers.MultiLnaguages;
using System.Data;
using SelleTor.Model;
using System.Net.Http;
using DalraZo.Core.Collect;
using DalraZo.GatewayBL.Collect;

using LorviNor.Contract;






namespace DalraZo.GatewayBL
{
    public partial class clsMngIns_WebServerRequests_Gateway
    {
        /// <summary>
        /// Created at most once, on the first registration event, so the route table never gets the
        /// same route twice.
        /// </summary>
        private Route littleBirdFeedCastRoute;
        /// <summary>
        /// These events are static, so any subscriber hears the changes of every instance of this
        /// class.
        /// </summary>
        public static event clsRNBLAPI_Gateway.OnUnifiedDashboardDataChangedEventHandler OnUnifiedDashboardDataChanged;
        public static event clsRNBLAPI_Gateway.OnUnifiedDashboardDataChangedEventHandler OnHouseDashboardDataChanged;
        public static event clsRNBLAPI_Gateway.OnControllerStatusChangedEventHandler OnControllerStatusChanged;

        public static event clsMngIns_WebServerRequests_Gateway.OnGatewayNewVersionAvailableEventHandler OnGatewayNewVersionAvailable;

        #region ServerGatewayTimeGapData
        /// <summary>
        /// The same instance is handed to the log manager in the constructor, so a change made
        /// through either side is seen by both.
        /// </summary>
        public static clsServerGatewayTimeGapData ServerGatewayTimeGapDataObj { get; set; }
        /// <summary>
        /// Both time stamps start at DateTime.MinValue in the constructor, which stands for "not
        /// happened yet".
        /// </summary>
        public DateTime LastSignalRConnectionSuccessfullDT { get; set; }
        public DateTime LastSignalRConnectionErrorDT { get; set; }
        #endregion ServerGatewayTimeGapData        

        #region Disable Web Communication
        /// <summary>
        /// Held as an int rather than a bool, so it can hold more than two states.
        /// </summary>
        public int LastDisableWebCommunicationState { get; set; }
        /// <summary>
        /// A System.Timers.Timer raises Elapsed on a thread-pool thread and repeats by default, so
        /// the check runs every 30 seconds alongside request threads.
        /// </summary>
        private System.Timers.Timer timerCheckDisabledWebCommunicationStateChanged { get; set; }
        #endregion Disable Web Communication

        /// <summary>
        /// Resolves the caller from the "userToken" request header, which is used as a key into the
        /// ASP.NET runtime cache.
        /// </summary>
        public clsFarmUser CurrUser
        {
            get
            {
                clsFarmUser pCurrUser = null;

                // Each level of the chain is checked, because the property can be read outside a
                // web request, for example from timers or tasks, where HttpContext.Current is
                // null.
                if (System.Web.HttpRuntime.Cache != null)
                {
                    if (System.Web.HttpContext.Current != null)
                    {
                        if (System.Web.HttpContext.Current.Request != null)
                        {
                            if (System.Web.HttpContext.Current.Request.Headers != null)
                            {
                                string userToken = System.Web.HttpContext.Current.Request.Headers["userToken"];
                                if (!String.IsNullOrWhiteSpace(userToken))
                                {
                                    // The "as" cast yields null both when the token is not cached
                                    // and when the cached object is of another type, so callers
                                    // must handle a null user.
                                    pCurrUser = System.Web.HttpRuntime.Cache[userToken] as clsFarmUser;
                                }
                            }
                            
                        }
                    }

                }
                
                return pCurrUser;
            }
        }


        public clsMngIns_GatewayData GatewayData {get;set;}

        public clsGatewayScanResults GatewayScanResults { get; set; }

        /// <summary>
        /// These intervals take their starting values from the app settings.
        /// </summary>
        public int UnifiedDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.NotActiveUnifiedDashboardSyncIntervalInSeconds;
        public int HouseDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.NotActiveHouseDashboardSyncIntervalInSeconds;
        public int UpdateServerGatewayTimeGapIntervalInSeconds = clsMngStat_AppSettings.UpdateServerGatewayTimeGapIntervalInSeconds;
        public int CheckGatewayCommunicationStatusIntervalInSeconds = clsMngStat_AppSettings.CheckGatewayCommunicationStatusIntervalInSeconds;


        public string AppVersion
        {
            get;
            set;
        }

        public clsSiteControllersInfoResponse SiteControllersInfo { get; set; }

        /// <summary>
        /// Keyed by house number; it is rebuilt when a scan starts and reconciled with the found
        /// controllers when the site is ready.
        /// </summary>
        private Dictionary<int, string> dicHousesAlarms = new Dictionary<int, string>();


        /// <summary>
        /// Maps a source table name to a map of field name to display field name, filled once in
        /// the constructor from the comparison display fields table.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> dicComparisonFieldsBySourceTable = new Dictionary<string, Dictionary<string, string>>();

        public object HubConnectionLocker = new object();


        /// <summary>
        /// Plain bool flags that guard against starting the same connect, send or sync work twice.
        /// </summary>
        bool isWaitingForReconnect = false;
        bool isStartedInitSignalRConnection = false;
        bool isSendingGatwayConnectedData = false; 
        bool isUpdatingUnifiedDashboardData = false;
        bool isStartScanningFarmHousesEventSentToWebServer = false;

        /// <summary>
        /// All set-up runs inside one try block, so a failure part-way leaves the later steps
        /// undone and is only logged.
        /// </summary>
        public clsMngIns_WebServerRequests_Gateway(string prmAppVersion, clsMngIns_Log prmLogManagerObj, clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj, clsManager_ScheduledTasks prmScheduledTasksManagerObj, Dictionary<string, string> prmDicRNBLAppSettings)
        {
            try
            {
                this.LastSignalRConnectionErrorDT = DateTime.MinValue;
                this.LastSignalRConnectionSuccessfullDT = DateTime.MinValue;

                // The timer starts before anything else is set, so the first tick 30 seconds later
                // may find the command helpers still null; the handler checks for that.
                this.timerCheckDisabledWebCommunicationStateChanged = new Timer();
                this.timerCheckDisabledWebCommunicationStateChanged.Elapsed += TimerCheckDisabledWebCommunicationStateChanged_Elapsed;
                this.timerCheckDisabledWebCommunicationStateChanged.Interval = 30000;
                this.timerCheckDisabledWebCommunicationStateChanged.Start();


                // Runs first, reading the comparison display fields table that must already be
                // loaded on clsMngIns_CommandHelpers; if it is null the map stays empty.
                this.LoadComparisonFieldsBySourceTable();

                clsSvc_RNBL_Gateway.DicRNBLAppSettings = prmDicRNBLAppSettings;

                clsSvc_RNBL_Gateway.LogManagerObj = prmLogManagerObj;
                clsSvc_RNBL_Gateway.MultiLanguageManagerObj = prmMultiLanguageManagerObj;


                // A fresh time-gap object replaces any earlier one on each construction and is
                // shared with the log manager on the next line.
                clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj = new clsServerGatewayTimeGapData();              
                clsSvc_RNBL_Gateway.LogManagerObj.ServerGatewayTimeGapDataObj = clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj;

                this.GatewayScanResults = new clsGatewayScanResults();

                clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager = prmScheduledTasksManagerObj;
                clsMngIns_WebServerRequests_Gateway.MultiLanguageManagerObj = prmMultiLanguageManagerObj;


                this.AppVersion = prmAppVersion;



                // The subscriptions go to static events and are never removed here, so the
                // instance stays reachable through them, and a second instance would make each
                // event run its handlers twice.
                clsSvc_RNBL_Gateway.OnSaveCommandData += clsSvc_RNBL_Gateway_OnSaveCommandData;

                clsRNBLAPI_Gateway.OnMenuChange += clsRNBLAPI_Gateway_OnMenuChange;
                clsRNBLAPI_Gateway.OnAlarmChanged += clsRNBLAPI_Gateway_OnAlarmChanged;
                clsRNBLAPI_Gateway.OnControllerDTChanged += clsRNBLAPI_Gateway_OnControllerDTChanged;
                clsRNBLAPI_Gateway.OnSystemNotification += clsRNBLAPI_Gateway_OnSystemNotification;
                clsRNBLAPI_Gateway.OnSystemStateChanged += clsRNBLAPI_Gateway_OnSystemStateChanged;
                clsRNBLAPI_Gateway.OnTempReminderMsgShow += clsRNBLAPI_Gateway_OnTempReminderMsgShow;
                clsRNBLAPI_Gateway.OnWarningMsgShow += clsRNBLAPI_Gateway_OnWarningMsgShow;
                clsRNBLAPI_Gateway.OnSiteControllersReady += clsRNBLAPI_Gateway_OnSiteControllersReady;                
                clsRNBLAPI_Gateway.OnUnitsChanged += clsRNBLAPI_Gateway_OnUnitsChanged;

                clsRNBLAPI_Gateway.OnScanProgress += clsRNBLAPI_Gateway_OnScanProgress;
                clsRNBLAPI_Gateway.OnSiteControllersInfoProgress += clsRNBLAPI_Gateway_OnSiteControllersInfoProgress;
                clsRNBLAPI_Gateway.OnSendToAllStatus += clsRNBLAPI_Gateway_OnSendToAllStatus;

                clsSvc_Collect.OnDataCollectStateChanged += ClsSvc_Collect_OnDataCollectStateChanged;
                clsRNBLAPI_Gateway.OnSiteMappingChange += clsRNBLAPI_Gateway_OnSiteMappingChange;

                clsRNBLAPI_Gateway.OnLittleBirdServiceRegistered += clsRNBLAPI_Gateway_OnLittleBirdServiceRegistered;
            }
            catch (Exception ex)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> ctor");
            }
        }

        /// <summary>
        /// Acts only when the gateway is set to disable web communication in cellular mode; with
        /// that setting off, each tick does nothing.
        /// </summary>
        private void TimerCheckDisabledWebCommunicationStateChanged_Elapsed(object sender, ElapsedEventArgs e)
        {
            if (clsRNBLAPI_Gateway.CommandHelpers != null)
            {
                if (clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null)
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.IsDisableWebCommunicationOnCellularMode)
                    {
                        // When web communication is allowed and no connect is already under way, a
                        // missing or disconnected hub is reconnected, and the return skips the
                        // close check for this tick.
                        if (!clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.IsWebCommunicationDisabled && !this.isStartedInitSignalRConnection)
                        {
                            if (this.HubConnection == null || (this.HubConnection != null && this.HubConnection.State == Microsoft.AspNet.SignalR.Client.ConnectionState.Disconnected))
                            {
                                this.initSignalRConnection();
                                return;
                            }
                        }

                        // When communication is disabled, the hub is closed if a connect is in
                        // progress or the connection is in any state other than Disconnected, such
                        // as Connecting or Reconnecting.
                        if (clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.IsWebCommunicationDisabled)
                        {
                            if (this.isStartedInitSignalRConnection || (this.HubConnection != null && this.HubConnection.State != Microsoft.AspNet.SignalR.Client.ConnectionState.Disconnected))
                            {
                                this.CloseSignalRConnection();
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The handler can run more than once; the null check keeps one "FeedCast/{method}" route,
        /// since RouteTable.Routes.Add would otherwise add a second copy.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnLittleBirdServiceRegistered()
        {
            if (this.littleBirdFeedCastRoute == null)
            {
                this.littleBirdFeedCastRoute = new Route("FeedCast/{method}", new clsLittleBirdFeedCastRouteHandler());
                RouteTable.Routes.Add(this.littleBirdFeedCastRoute);

            }
        }

        /// <summary>
        /// A null mapping leaves everything unchanged and sends nothing; any other mapping updates
        /// the cached statuses and pushes them to the clients.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnSiteMappingChange(Dictionary<int, Velvono.Interfaces.Models.clsSiteMapItem> prmDicSiteMapping)
        {
            if (prmDicSiteMapping != null)
            {
                // The site info is rebuilt on demand, because starting a scan clears it to null.
                if (this.SiteControllersInfo == null)
                {
                    this.SiteControllersInfo = this.getSiteControllersInfo();
                }

                if (this.SiteControllersInfo.DicHousesStatus == null)
                {
                    this.SiteControllersInfo.DicHousesStatus = new Dictionary<int, Velvono.Interfaces.Models.clsHouseStatus>();
                }

                // Only values inside the entries are changed, not the dictionary itself, so
                // enumerating Keys while updating is allowed.
                foreach (int houseNumber in this.SiteControllersInfo.DicHousesStatus.Keys)
                {
                    Velvono.Interfaces.Models.clsHouseStatus pHouseStatus = this.SiteControllersInfo.DicHousesStatus[houseNumber];
                    // For example, a mapping {3: rooms [1,2]} with house 3 holding rooms 1, 2 and
                    // 4 marks rooms 1 and 2 Connected and room 4 Offline, while a house 5 missing
                    // from the mapping becomes Offline together with all its rooms.
                    if (prmDicSiteMapping.ContainsKey(houseNumber))
                    {
                        Velvono.Interfaces.Models.clsSiteMapItem pSiteMapItem = prmDicSiteMapping[houseNumber];
                        pHouseStatus.ConnectionStatus = pSiteMapItem.ConnectionStatus;

                        if (pHouseStatus.Rooms != null)
                        {
                            foreach (Velvono.Interfaces.Models.clsRoomStatus roomStatus in pHouseStatus.Rooms)
                            {
                                // A mapped house with no room list has each of its rooms set to
                                // Offline, even though the house takes the mapped connection
                                // status.
                                if (pSiteMapItem.RoomNumbers != null)
                                {
                                    if (pSiteMapItem.RoomNumbers.Contains(roomStatus.RoomNumber))
                                    {
                                        roomStatus.ConnectionStatus = Velvono.Interfaces.Models.eConnectionStatus.Connected;
                                    }
                                    else
                                    {
                                        roomStatus.ConnectionStatus = Velvono.Interfaces.Models.eConnectionStatus.Offline;
                                    }
                                }
                                else
                                {
                                    roomStatus.ConnectionStatus = Velvono.Interfaces.Models.eConnectionStatus.Offline;
                                }
                            }
                        }


                    }
                    else
                    {
                        pHouseStatus.ConnectionStatus = Velvono.Interfaces.Models.eConnectionStatus.Offline;

                        if (pHouseStatus.Rooms != null)
                        {
                            foreach (Velvono.Interfaces.Models.clsRoomStatus roomStatus in pHouseStatus.Rooms)
                            {
                                roomStatus.ConnectionStatus = Velvono.Interfaces.Models.eConnectionStatus.Offline;
                            }
                        }



                    }
                }

                // Sent once after all houses are updated, so clients get one consistent snapshot
                // instead of one message per house.
                this.sendUnifiedDashboardDataToClients(this.SiteControllersInfo);

            }

        }

        /// <summary>
        /// Groups the rows by table name; when a table lists the same field twice, the first
        /// display name is kept and later ones are skipped.
        /// </summary>
        private void LoadComparisonFieldsBySourceTable()
        {
            if (clsMngIns_CommandHelpers.ComparisonDisplayFields != null)
            {
                foreach (DataRow dr in clsMngIns_CommandHelpers.ComparisonDisplayFields.Rows)
                {
                    // For example, rows (Houses, Temp, "Temperature") and (Houses, Temp, "T2")
                    // give {"Houses": {"Temp": "Temperature"}}.
                    var tableName = dr["TableName"].ToString();
                    var fieldName = dr["FieldName"].ToString();

                    if (!this.dicComparisonFieldsBySourceTable.ContainsKey(tableName))
                    {
                        this.dicComparisonFieldsBySourceTable.Add(tableName, new Dictionary<string, string>());
                    }

                    if (!this.dicComparisonFieldsBySourceTable[tableName].ContainsKey(fieldName))
                    {
                        this.dicComparisonFieldsBySourceTable[tableName].Add(fieldName, dr["DisplayFieldName"].ToString());
                    }
                }
            }
        }

        


        /// <summary>
        /// The work runs on a separate task, so the collect service is not blocked by the hub call,
        /// and any exception is caught and logged inside that task.
        /// </summary>
        private void ClsSvc_Collect_OnDataCollectStateChanged(CollectorNotificationEventArgs prmEvent, List<clsDataCollectLogRecord> prmQueLogRecords)
        {
            Task task = Task.Factory.StartNew(() =>
            {
                try
                {
                    // only a gateway linked to the central site has its hub to tell
                    if (HubConnection == null || HubConnection.State != Microsoft.AspNet.SignalR.Client.ConnectionState.Connected || gatewaysRequestsHub == null) return;
                    // The collect event and its queued log records are wrapped in one response
                    // object, then wrapped again with the method name the hub expects.
                    var pCollectStateResponse = new clsCollectStateResponse { Event = prmEvent, QueLogRecords = prmQueLogRecords };
                    var request = this.CreateNewGatewayResponseObj("SetCollectLogsResponse", pCollectStateResponse);

                    clsSvc_RNBL_Gateway.LogManagerObj.AddFullRequestInfoMessageToLog("Gateway ClsSvc_Collect_OnDataCollectStateChanged - before set response", Contract.eLogActionType.Unknown, request);

                    // The returned task is not awaited, so a failure of the remote call itself
                    // does not reach the catch block.
                    this.gatewaysRequestsHub.Invoke<clsGatewayResponse<clsAlarmReponse>>("SetCollectLogsResponse", request);

                }
                catch (Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnAlarmChanged");
                }
            });
        }

        /// <summary>
        /// Runs in the background once the controller network has found the site; the order is:
        /// settings copy, scan flag, connected data, alarm map, dashboard sync, scan flag off,
        /// version check.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnSiteControllersReady(Dictionary<int, Velvono.Interfaces.Models.clsControllerLayout> prmSiteControllers, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            Task task = Task.Factory.StartNew(() =>
            {
                try
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToLog(string.Format("===== velvono net for gateway '{0}' initialized =====", this.GatewayData.GatewayData_UserSettings.GatewayAliasName));

                    
                    // Aggregate throws on an empty sequence, so the house list is only logged when
                    // at least one house workspace exists.
                    if (clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Count > 0 )
                    {

                        clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.CopyFromUserSettings(this.GatewayData.GatewayData_UserSettings);
                        clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToLog(string.Format("List of found houses: {0}", clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Select(item => item.Key.ToString()).Aggregate((current, next) => current.ToString() + ", " + next.ToString())));
                    }

                    // The flag is set in memory and also saved to the gateway database under the
                    // gateway name.
                    this.GatewayData.GatewayData_RuntimeData.IsHouseScanActivated = true;
                    clsMngStat_GatewayDB.SetIsHouseScanActivated(GatewayData.GatewayData_UserSettings.GatewayName);

                    // Connected data is sent only in SignalR mode with web communication enabled;
                    // resetting the in-progress flag first lets the send run even if an earlier
                    // attempt left it set.
                    if (GatewayData.GatewayData_UserSettings.GatewayInternetConnection == eGateway_InternetConnection.SignalR && !this.GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
                    {
                        this.isSendingGatwayConnectedData = false;
                        this.sendOnGatewayConnectedData();
                    }

                    if (this.dicHousesAlarms == null)
                    {
                        this.dicHousesAlarms = new Dictionary<int, string>();
                    }

                    // Reconciles the alarm map with the found controllers: houses {1,2,5} in the
                    // map and controllers {1,2,3} give {1,2,3}, with house 3 starting on an empty
                    // alarm and house 5 dropped.
                    if (prmSiteControllers != null && prmSiteControllers.Count > 0)
                    {
                        foreach (int houseNumber in prmSiteControllers.Keys)
                        {
                            if (!this.dicHousesAlarms.ContainsKey(houseNumber))
                            {
                                this.dicHousesAlarms.Add(houseNumber, string.Empty);
                            }
                        }

                        // ToList takes a copy of the keys, because removing entries while
                        // enumerating Keys directly would throw.
                        foreach (int houseNumber in this.dicHousesAlarms.Keys.ToList())
                        {
                            if (!prmSiteControllers.ContainsKey(houseNumber))
                            {
                                this.dicHousesAlarms.Remove(houseNumber);
                            }
                        }
                    }
                    else
                    {
                        this.dicHousesAlarms = new Dictionary<int, string>();
                    }

                    // The true argument is passed on the post-scan sync; the scan flags are
                    // cleared only after it returns.
                    syncUnifiedDashboardData(true);
                    
                    // The same scanning state is mirrored into the scan results so pages that read
                    // the results see the scan as finished.
                    this.GatewayData.GatewayData_RuntimeData.IsScanning = false;
                    this.GatewayScanResults.IsScanningFarmHouses = this.GatewayData.GatewayData_RuntimeData.IsScanning;

                    this.CheckNewVersionAvailable();

                }
                catch (Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsRNBLAPI_Gateway_OnSiteControllersReady");
                }
            });
        }
        /// <summary>
        /// The sync runs on a separate task so the service that saved the command data is not held
        /// up; exceptions in it are not caught here.
        /// </summary>
        private void clsSvc_RNBL_Gateway_OnSaveCommandData()
        {
            Task task = Task.Factory.StartNew(() =>
            {
                this.syncUnifiedDashboardData();
            });

        }

        /// <summary>
        /// Raises the event with false when no upgrade info comes back or no new version is
        /// flagged, so listeners always get a definite answer; exceptions are logged and the event
        /// is then not raised.
        /// </summary>
        public void CheckNewVersionAvailable()
        {
            try
            {
                bool bIsNewVersionAvailable = false;
                clsAvailableLorviNors pAvailableUpgrades = clsSvc_RNBL_Gateway.GetAvailableLorviNors(false);
                if (pAvailableUpgrades != null && pAvailableUpgrades.IsNewVersionAvailable)
                {
                    bIsNewVersionAvailable = true;
                }

                if (OnGatewayNewVersionAvailable != null)
                {
                    OnGatewayNewVersionAvailable(bIsNewVersionAvailable);
                }
            }
            catch (Exception ex)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway.CheckNewVersionAvailable()");
            }

        }

        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; private set; }

        public static clsManager_ScheduledTasks ScheduledTasksManager { get; private set; }

        /// <summary>
        /// Set and used by the connect and close logic; every use shown here checks it for null and
        /// for the Connected state before calling the hub.
        /// </summary>
        public HubConnection HubConnection;
        private IHubProxy gatewaysRequestsHub;

        /// <summary>
        /// Order matters: the gateway data must be loaded before the activation check, and the
        /// scheduled tasks start last because they call back into this instance and depend on the
        /// data set above.
        /// </summary>
        public void InitializeGateway()
        {
            try
            {

                this.InitializeGatewayData();



                // A null GatewayData short-circuits the check, so an inactive or missing gateway
                // only logs and runs the internet connection check.
                if (this.GatewayData == null  || !this.GatewayData.GatewayData_UserSettings.IsActivated)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToLog("*** ERROR: Gateway is not activated ***");
                    clsSvc_RNBL_Gateway.CheckGatewayInternetConnection();
                }
                else
                {
                    
                    // The gateway code and type are stored on static members, so other parts of
                    // the API can read them without this instance.
                    clsRNBLAPI_Gateway.GatewayCode = this.GatewayData.GatewayData_UserSettings.GatewayName;
                    clsRNBLAPI_Gateway.GatewayType = this.GatewayData.GatewayData_UserSettings.GatewayType;


                    this.GatewayData.GatewayData_SystemSettings.GatewayVersion = this.AppVersion;

                    this.GatewayData.GatewayData_UserSettings.TeamViewerID = this.GetTeamViewerId();

                    var systemCurrVersion = clsMngStat_LorviNor.GetCurrentVersionInfo();
                    if (systemCurrVersion != null)
                    {
                        this.GatewayData.GatewayData_SystemSettings.UPDVersion = systemCurrVersion.FullVersion;
                    }

                    // Looks up an already loaded assembly by its simple name; if it is not loaded,
                    // the version field keeps its earlier value.
                    System.Reflection.Assembly valbeTixAssembly = AppDomain.CurrentDomain.GetAssemblies()
                                                                                             .FirstOrDefault(assembly => assembly.GetName().Name == "ValbeTix");
                    if (valbeTixAssembly != null)
                    {
                        this.GatewayData.GatewayData_SystemSettings.RNBLVersion = valbeTixAssembly.GetName().Version.ToString();
                    }

                    clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("Gate Type: {0}, Gateway Version: {1}", this.GatewayData.GatewayData_UserSettings.GatewayType, this.GatewayData.GatewayData_SystemSettings.GatewayVersion));

                    // The controller network is started only when at least one house is configured
                    // to be scanned.
                    if (this.GatewayData.GatewayData_UserSettings.DicHousesToScan.Count > 0)
                    {
                        clsSvc_RNBL_Gateway.InitializeVelvonoNet(this.GatewayData.GatewayData_UserSettings.GatewayAliasName, this.GatewayData.GatewayData_UserSettings.Baudrate, this.GatewayData.GatewayData_UserSettings.ComPort, this.GatewayData.GatewayData_UserSettings.GatewayType, this.GatewayData.GatewayData_UserSettings.DicHousesToScan);
                    }


                    this.ReolveConnectGatewayToWeb();

                    this.syncUnifiedDashboardData(false);


                    this.initScheduledTasksManager();
                }



            }
            catch (Exception ex)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "InitializeGateway");
            }
        }

        /// <summary>
        /// Reloads the gateway data from the database each call; the shared command helpers are
        /// created once and reused, and their GatewayInfo is refreshed only for an activated
        /// gateway.
        /// </summary>
        public void InitializeGatewayData()
        {
            clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("clsMngStat_GatewayDB.GetGatewayInfo --> before");
            this.GatewayData = clsMngStat_GatewayDB.GetGatewayData();

            if (clsMngStat_GatewayDB.IsGatewayActivated)
            {
                if (clsRNBLAPI_Gateway.CommandHelpers == null)
                {
                    clsRNBLAPI_Gateway.CommandHelpers = new clsMngIns_CommandHelpers(clsSvc_RNBL_Gateway.LogManagerObj);
                }
                clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo = this.GatewayData.GetGatewayInfo(true);
            }

            clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("clsMngStat_GatewayDB.GetGatewayInfo --> after");
        }

        /// <summary>
        /// The in-memory data is updated from the given info and the house names are set again
        /// whatever the database save returned, and that result is passed back to the caller.
        /// </summary>
        public bool SaveGateway(clsGatewayInfo prmGatewayInfo)
        {
            bool result = clsMngStat_GatewayDB.SaveGateway(prmGatewayInfo);
            
            this.GatewayData.ConvertFromOldGatewayInfoDataStructure(prmGatewayInfo);                        
            this.setHousesNames();

            return result;
        }

        public bool CancelHouseScan()
        {
            return clsSvc_RNBL_Gateway.CancelHouseScan();
        }

        

        

        /// <summary>
        /// An empty or null rescan list means a full scan of the configured houses; otherwise only
        /// the listed houses are rescanned.
        /// </summary>
        public string InitializeVelvonoNet(string prmLanguage, int prmMaxHousesToScan, List<int> prmListOfHousesToRescan)
        {
            
            bool isFullScan = true;
            Dictionary<int, string> dicHousesToScan = null;
            // For example, a rescan list [4, 4, 7] with configured houses {4: "A"} gives {4: "A",
            // 7: ""}; the duplicate 4 is added once and an unconfigured house gets an empty name.
            if (prmListOfHousesToRescan != null && prmListOfHousesToRescan.Count > 0)
            {
                isFullScan = false;
                dicHousesToScan = new Dictionary<int, string>();
                foreach (int houseNumber in prmListOfHousesToRescan)
                {
                    if (!dicHousesToScan.ContainsKey(houseNumber))
                    {
                        dicHousesToScan.Add(houseNumber, string.Empty);
                    }

                    if (this.GatewayData.GatewayData_UserSettings.DicHousesToScan != null)
                    {
                        if (this.GatewayData.GatewayData_UserSettings.DicHousesToScan.ContainsKey(houseNumber))
                        {
                            dicHousesToScan[houseNumber] = this.GatewayData.GatewayData_UserSettings.DicHousesToScan[houseNumber];
                        }
                    }
                }
            }
            else
            {
                isFullScan = true;
                // A full scan uses the settings dictionary itself rather than a copy.
                dicHousesToScan = this.GatewayData.GatewayData_UserSettings.DicHousesToScan;
            }

            this.GatewayData.GatewayData_UserSettings.GatewayErrorMessage = null;

            // A full scan replaces all results, while a partial scan clears the scan data,
            // description and type only for the houses being rescanned and keeps the others.
            if (isFullScan)
            {
                this.GatewayScanResults = new clsGatewayScanResults();
            }
            else
            {
                if (this.GatewayScanResults != null)
                {
                    foreach (var item in this.GatewayScanResults.DicHouses.Values)
                    {
                        if (dicHousesToScan.ContainsKey(item.HouseNumber))
                        {
                            item.DicHouseScan = new ConcurrentDictionary<int, clsHouseScanType>();

                            item.Description = String.Empty;
                            item.Type = String.Empty;
                        }
                    }
                }
                else
                {
                    this.GatewayScanResults = new clsGatewayScanResults();
                }
            }

            if (this.GatewayData != null)
            {
                this.GatewayData.GatewayData_RuntimeData.IsScanning = true;
                this.GatewayScanResults.IsScanningFarmHouses = this.GatewayData.GatewayData_RuntimeData.IsScanning;
            }


            // The alarm map and site info are cleared, so the site-controllers-ready handler and
            // the site-mapping handler rebuild them after the scan.
            this.dicHousesAlarms = new Dictionary<int, string>();
            this.SiteControllersInfo = null;

            string result = String.Empty;
            // The maximum is stored in memory and in the database only when there are houses to
            // scan; with none, the earlier maximum stays.
            if (dicHousesToScan.Count > 0)
            {
                this.GatewayData.GatewayData_RuntimeData.MaxHousesToScan = dicHousesToScan.Count;

                clsMngStat_GatewayDB.SetMaxHousesToScan(this.GatewayData.GatewayData_UserSettings.GatewayName, this.GatewayData.GatewayData_RuntimeData.MaxHousesToScan);
            }

            clsSvc_RNBL_Gateway.InitializeVelvonoNet(this.GatewayData.GatewayData_UserSettings.GatewayAliasName, this.GatewayData.GatewayData_UserSettings.Baudrate, this.GatewayData.GatewayData_UserSettings.ComPort, this.GatewayData.GatewayData_UserSettings.GatewayType, dicHousesToScan, isFullScan);

            // The reply is the localized "scan started" text followed by a space and the gateway
            // alias name; it is returned after the scan is started.
            result = MultiLanguageManagerObj.GetValue(prmLanguage, "AP_Web_Main_Screen_ScanForHousesStarted") + " " + this.GatewayData.GatewayData_UserSettings.GatewayAliasName;

            return result;
        }

        /// <summary>
        /// Tasks are added first and the manager is started last.
        /// </summary>
        private void initScheduledTasksManager()
        {
            
            // The time-gap and communication-status tasks exist only in SignalR mode, because they
            // depend on the hub link.
            if (this.GatewayData.GatewayData_UserSettings.GatewayInternetConnection == eGateway_InternetConnection.SignalR)
            {
                clstskUpdateServerGatewayTimeGap tskUpdateServerGatewayTimeGap = new clstskUpdateServerGatewayTimeGap(this);
                clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskUpdateServerGatewayTimeGap);

                clstskGetServer_GatewayCommunicationStatus tskGetServer_GatewayCommunicationStatus = new clstskGetServer_GatewayCommunicationStatus(this);
                clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskGetServer_GatewayCommunicationStatus);
            }

            // The dashboard, upgrade check, connection watchdog and controller status tasks are
            // always added; the collect task only when data collect is enabled in the app
            // settings.
            clstskUpdateUnifiedDashboard tskUpdateUnifiedDashboard = new clstskUpdateUnifiedDashboard(this);
            clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskUpdateUnifiedDashboard);

            clstskCheckAvailableLorviNors tskCheckAvailableLorviNors = new clstskCheckAvailableLorviNors(this);
            clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskCheckAvailableLorviNors);

            clstskSignalRConnectionWatchDog tskSignalRConnectionWatchDog = new clstskSignalRConnectionWatchDog(this);
            clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskSignalRConnectionWatchDog);

            clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(new clstskUpdateControllerStatus(this));

            if (DalraZo.Contract.clsMngStat_AppSettings.IsDataCollectEnabled)
            {
                clstskCollect tskCollect = new clstskCollect();
                clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Add(tskCollect);
            }


            clsMngIns_WebServerRequests_Gateway.ScheduledTasksManager.Start();
        }


        public void UpdateUnifiedDashboard_ScheduledTask()
        {
            
            this.syncUnifiedDashboardData();
        }

        /// <summary>Reads the status of each house a user looks at and hands it to the users' pages, here and on the central site.</summary>
        public void UpdateControllerStatus_ScheduledTask()
        {
            // (a house on its main screen answers with the main screen, not here)
            foreach (int houseNumber in clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Values.Select(e => e.ConnectedHouseNumber).Distinct().Where(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey).ToList())
            {
                // For example, online users connected to houses 2, 2 and 9, where only house 2 has
                // an object, lead to a single request for house 2, tagged with a new GUID as its
                // request id.
                clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[houseNumber].GetControllerStatus(new Velvono.Interfaces.Models.GetControllerStatusCallArguments(Guid.NewGuid().ToString(), null, houseNumber, 0, (result, house, room, requestID, status) =>
                {
                    // The callback raises the local event for this gateway's own clients first,
                    // then forwards the same response to the hub only when the connection is up.
                    var response = new clsControllerStatusResponse(status, result) { HouseNumber = house, RoomNumber = room };
                    OnControllerStatusChanged?.Invoke(house, room, response, clsRNBLAPI_Gateway.CommandHelpers);
                    if (HubConnection != null && HubConnection.State == Microsoft.AspNet.SignalR.Client.ConnectionState.Connected && gatewaysRequestsHub != null)
                        gatewaysRequestsHub.Invoke("SetControllerStatusChangedReponse", CreateNewGatewayResponseObj("SetControllerStatusChangedReponse", response, null, null, null));
                }));
            }
        }

        private void clsRNBLAPI_Gateway_OnSiteControllersInfoProgress(System.Data.DataSet prmControllersInfo, Dictionary<int, Velvono.Interfaces.Models.clsHouseStatus> prmHousesStatus)
        {
        }
    }

}
