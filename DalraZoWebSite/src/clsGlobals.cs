/*
 * Sets up and holds process-wide state for a site that runs in one of three modes (touch, gateway
 * or web app), chosen by the RuntimeMode app setting. Init is the entry point. It reads settings,
 * builds the log and language managers, loads the gateway database in gateway mode and counts
 * starts per process id in a pid file. It then creates the scheduled task manager and hands off to
 * InitTouchMode, InitGatewayMode or InitWebMode, which connect controller or gateway events to
 * notification handlers. Request code later calls CheckGatewayActivation to renew sessions and
 * redirect, and uses the helpers to find the command helpers for the current mode. Every static
 * member is shared mutable state, so Init must finish before anything reads it, and EndApplication
 * shuts the mode's components down.
 */
using Microsoft.AspNet.SignalR;
using Velvono.Interfaces;
using LorviNor.Contract;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Security.Authentication;
using System.Web;
using System.Web.Caching;
using System.Web.Configuration;
using System.Web.Hosting;
using System.Text;
using System.Web.Routing;
using System.Diagnostics;
using DalraZo.Core;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.WebSite.ScheduledTasks;
using DalraZo.WebSite.Services;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.TestCommbox.BL;
using DalraZo.Helpers.Validation;
using DalraZo.Helpers;
using DalraZo.WebSite.BL.ScheduledTasks;
using DalraZo.GatewayBL;
using DalraZo.GatewayBL.Communicator;
using DalraZo.GatewayBL.Collect;
using DalraZo.Helpers.Settings;
using System.Data;
using DalraZo.Core.Collect;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Enums;

namespace DalraZo.WebSite
{
    /// <summary>
    /// Static holder for the running application: routes, reflection names, managers created by
    /// Init, and helpers that resolve per-request objects from the runtime mode and the HttpRuntime
    /// cache.
    /// </summary>
    public static class clsGlobals
    {
        #region members
        /// <summary>
        /// Exact-match set checked against the lowercased RawUrl in CheckGatewayActivation. RawUrl
        /// keeps the query string, so "/main.html?x=1" is not in the set and is not redirected.
        /// </summary>
        public static HashSet<string> BlockedUrlsForNotActivatedGateway = new HashSet<string> { "/", "/startup.aspx", "/main.html", @"/rotemwebapp/main.html" };
        /// <summary>
        /// Prefix list for the web-mode region redirect, unlike the exact match above, so
        /// "/rotemwebapp/main.html#/x" or any query string still counts.
        /// </summary>
        public static HashSet<string> RegionRedirectFromUrls = new HashSet<string> { @"/rotemwebapp/user.html", @"/rotemwebapp/main.html" };
        /// <summary>
        /// Target used when a gateway has a serial number but is not activated. The part after '#'
        /// is a client-side route that the browser applies after the redirect.
        /// </summary>
        public static string ActivationPageRoute = @"/rotemwebapp/user.html#/activation";
        public static string TestComboxPageRoute = @"/testComboxApp/main.html";
        public static string UserPageRoute = @"/rotemwebapp/user.html";
        public static string RegionsPageRoute = @"/rotemwebapp/regions.html";

        /// <summary>
        /// File name only. createRNBLAppSettingsDictionary joins it to a "Data" folder beside the
        /// assembly, or to RNBLWorkingFolder when that folder can't be found.
        /// </summary>
        public static string RNBLAppSettingsFileName = "RNBLAppSettings.txt";


        public static int C_SpecialDeviceType_CriticalError = 99;

        /// <summary>
        /// The DLL and the two type names below are resolved by reflection in InitWebMode. A type
        /// name must match the full name inside that DLL, or Assembly.GetType returns null and
        /// creating the instance throws.
        /// </summary>
        private static string C_WebAppDllFileName = "DalraZo.WebAppBL.dll";
        private static string C_WebDBTypeName = "DalraZo.WebAppBL.clsMngIns_WebDB_WebAppBL";
        private static string C_WebGatewaysRequestsTypeName = "DalraZo.WebAppBL.GatewaysRequests.clsMngIns_GatewaysRequests_Web_WebAppBL";

        #endregion

        #region properties

        //For every application
        public static DateTime StartDT { get; set; }
        /// <summary>
        /// Stays null if its constructor throws in Init, and that null is then passed on to the log
        /// actions, the web DB and the gateway manager.
        /// </summary>
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }
        public static clsMngIns_Log LogManagerObj { get; set; }
        /// <summary>
        /// Key/value settings read from RNBLAppSettings.txt before any mode is initialised, then
        /// passed to the touch controller and to the gateway requests manager.
        /// </summary>
        public static Dictionary<string, string> DicRNBLAppSettings { get; set; }


        //for gateway mode only
        public static DalraZo.GatewayBL.clsMngIns_WebServerRequests_Gateway GatewayRequestsManagerObj { get; set; }

        /// <summary>
        /// Set to the time of Init once the mode initialisation has run without throwing.
        /// </summary>
        public static DateTime LastDeleteCommandFilesDate { get; set; }
        public static string AppVersion { get; set; }
        public static clsManager_ScheduledTasks ScheduledTasksManager { get; set; }
        /// <summary>
        /// Filled by LoadChartTypeCommandMapping in gateway and web modes; it stays null in touch
        /// mode.
        /// </summary>
        public static Dictionary<string, string> DicChartTypeCommandMapping { get; set; }

        //for web mode only
        public static clsMngIns_WebDB WebDBObj { get; private set; }


        /// <summary>
        /// Created in every mode during Init, right after the log manager.
        /// </summary>
        public static clsFailedLoginAttemptManager FailedLoginAttemptManager { get; set; }

        /// <summary>
        /// Created only inside Init's gateway block, so it is null in touch and web modes, or if an
        /// earlier step in that block threw.
        /// </summary>
        public static clsMngIns_TestsRunner TestsRunnerManager { get; set; }

        /// <summary>
        /// Set by InitProductVersion for gateway and web modes only; null in touch mode.
        /// </summary>
        public static string ProductVersion { get; set; }

        /// <summary>
        /// Read once in Init, before the log manager exists. Its Version and BuildNumber form the
        /// version string given to the tests runner.
        /// </summary>
        public static clsCurrentSystemVersion CurrentSystemVersion { get; set; }

        /// <summary>
        /// Set to the start time by Init; nothing in this class updates it later.
        /// </summary>
        public static DateTime LastUserActivityDT { get; set; }
        #endregion

        #region methods

        /// <summary>
        /// Startup sequence. Settings and the RNBL settings dictionary are read first, outside any
        /// try, so a failure there leaves Init unlogged. Each later stage has its own catch, and a
        /// failing stage is logged while the rest of startup goes on.
        /// </summary>
        public static void Init()
        {
            StartDT = DateTime.Now;
            LastUserActivityDT = DateTime.Now;
            // The assembly version string is used for logging, the gateway DB and, in gateway
            // mode, as ProductVersion.
            AppVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
            clsMngStat_AppSettings.ReadSettings();

            // Must come after ReadSettings, because the fallback folder comes from
            // clsMngStat_AppSettings.RNBLWorkingFolder.
            createRNBLAppSettingsDictionary();

            CurrentSystemVersion = clsMngStat_LorviNor.GetCurrentVersionInfo();

            //create LogManager
            LogManagerObj = new clsMngIns_Log();
            // The log manager is built before every try block below, because each catch writes to
            // it.
            LogManagerObj.Init();
            // Gives the command helpers the same logger instance before any mode code runs.
            clsMngIns_CommandHelpers.LogManagerObj = LogManagerObj;
            FailedLoginAttemptManager = new clsFailedLoginAttemptManager();

            // A missing or unreadable language path is only logged, so startup continues without a
            // language manager.
            try
            {
                MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(clsMngStat_AppSettings.MultiLanguagePath, "ENGLISH");
                clsFarmUser.MultiLanguageManagerObj = MultiLanguageManagerObj;
            }
            catch (Exception genException)
            {
                LogManagerObj.AddExceptionMessageToLog(genException, "clsGlobals.Init() ->  clsHelperMngIng_MultiLanguage()");
            }

            //if running as gateway 
            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.RuntimeGatewayMode)
            {
                // LoadDB has to run before its connection string, logs table name and serial
                // number are read below.
                try
                {
                    clsMngStat_GatewayDB.AppVersion = AppVersion;
                    clsMngStat_GatewayDB.LogManagerObj = LogManagerObj;
                    clsMngStat_GatewayDB.LoadDB();

                    //set Connection string after the db was loaded.
                    clsMngStat_AppSettings.ConnectionString = clsMngStat_GatewayDB.DbConnectionString;
                    // Points database logging at the gateway's own table before SetMainLogger is
                    // called after this block.
                    LogManagerObj.DbLogsTableName = clsMngStat_GatewayDB.LogsTableName;

                    // The combox keep-alive is turned on for the tests runner only when the
                    // gateway DB holds a non-empty combox serial number.
                    bool prmUseComboxKeepAliveMechanism = !string.IsNullOrEmpty(clsMngStat_GatewayDB.ComboxSerialNumber);

                    var connectedFromCountry = clsMngIns_CommandHelpers.GetCountryByRemoteIpAddress();
                    // The user settings are rewritten only when a country was found, the settings
                    // object exists and the stored value differs. A restart from the same country
                    // therefore leaves the file untouched.
                    if (!string.IsNullOrWhiteSpace(connectedFromCountry) &&
                        clsMngStat_GatewayDB.GatewayData != null &&
                        clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings != null &&
                        !string.Equals(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.ConnectedFromCountry, connectedFromCountry))
                    {
                        clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.ConnectedFromCountry = connectedFromCountry;
                        clsMngStat_GatewayDB.SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
                    }

                    // Runs before the tests runner is built, because the runner's last argument
                    // reads the CommunicationServiceStatus that this call sets.
                    clsRNBLAPI_Gateway.CheckIsCommunicationServiceRunning();

                    #region load test commbox manager
                    TestsRunnerManager = new clsMngIns_TestsRunner();
                    // The version argument joins the two parts with a dot; for example Version
                    // "5.2" and BuildNumber "17" give "5.2.17".
                    TestsRunnerManager.CreateTestsRunnerManagerWithAllTests(clsMngStat_AppSettings.UrlToCheckInternetConncetion,
                        clsMngStat_AppSettings.WebServerURL,
                        String.Format("{0}.{1}",CurrentSystemVersion.Version,CurrentSystemVersion.BuildNumber),
                        prmUseComboxKeepAliveMechanism,
                        clsRNBLAPI_Gateway.CommunicationServiceStatus == clsGatewayInfo.eCommunicationServiceStatus.Running);
                    #endregion
                }
                catch (Exception genException)
                {
                    // Any failure in the gateway block is only logged, so InitGatewayMode still
                    // runs later, possibly against a partly loaded DB.
                    LogManagerObj.AddExceptionMessageToLog(genException, "clsGlobals.Init() ->  clsMngStat_GatewayDB.LoadDB()");
                }

            }
            //post LogsManager initialization
            LogManagerObj.SetMainLogger();
            // The process id ties the start banner to the pid file, which detects Init running
            // more than once in one process.
            var pid = Process.GetCurrentProcess().Id.ToString();
            LogManagerObj.AddInfoMessageToAllLogs(@"----- app start ----- (pid:" + pid + ") -------------");

            // Start counter kept in the pid file as "pid:count" in the log folder. It counts how
            // many times Init has run in the same process.
            var iAppStartCounter = 0;
            try
            {
                // The LogFileName setting is a format string filled with the current time, and
                // only its folder is used here.
                var fileInfo = new FileInfo(String.Format(WebConfigurationManager.AppSettings["LogFileName"], DateTime.Now));
                if (fileInfo == null)
                {
                    throw new Exception("fileinfo LogFileName is null");
                }

                // The pid file sits in the same folder as the log file.
                var pidFile = fileInfo.DirectoryName + "\\pid.txt";
                var currPidFromFile = "";
                if (File.Exists(pidFile))
                {
                    currPidFromFile = File.ReadAllText(pidFile);

                    // A pid file without a ':' or with a non-numeric count makes the index or
                    // Parse throw, which the catch below only writes to the console.
                    var iLogCount = Int32.Parse(currPidFromFile.Split(':')[1]);
                    currPidFromFile = currPidFromFile.Split(':')[0];
                    if (currPidFromFile == pid)
                    {
                        iAppStartCounter = iLogCount;
                    }
                }
                // Example: the file holds "4120:1" and this process is 4120, so the counter
                // becomes 2. A different pid restarts the count at 1.
                iAppStartCounter++;

                // Overwritten on every start, so the file always holds only the latest pid and
                // count.
                File.WriteAllText(pidFile, String.Format("{0}:{1}", pid, iAppStartCounter));
            }
            catch (Exception ex)
            {
                // Goes to the console, not the log, so a broken pid file never stops startup.
                Console.WriteLine(String.Format("   ------------ >>>>>> ------------->>>>>>>>{0} error with pid file, {1}", DateTime.Now, ex.ToString()));
            }

            // A count above 1 means Init ran again inside the same process, and that is logged to
            // all logs as an error banner.
            if (iAppStartCounter > 1)
            {
                LogManagerObj.AddInfoMessageToAllLogs(String.Format(@"----- ERROR app start ----- ( {0} times!!!!!!) -------------", iAppStartCounter));
            }

            Console.WriteLine(@"----------------------");
            Console.WriteLine(String.Format(@"--->>>>>>>>>>>>>>>>>>--{0}--- app start ----- (pid:{1}), iAppStartCounter:{2}-------------",
                DateTime.Now.ToString("yyyyMMdd-HHmmss.fff"), Process.GetCurrentProcess().Id, iAppStartCounter));
            Console.WriteLine(@"----------------------");

            LogManagerObj.AddInfoMessageToLog(String.Format("Assembly Directory is : {0}", AssemblyDirectory));

            LogManagerObj.AddInfoMessageToAllLogs(String.Format("Assembly Version is : {0}", AppVersion));
            LogManagerObj.AddOperationMessageToLog();
            // Flushes the startup messages before the scheduled tasks and mode code begin writing.
            LogManagerObj.Flush();

            // Anything thrown by the task manager or the mode initialisation lands in the single
            // catch below. The remaining steps, such as the chart mapping and the product version,
            // are then skipped.
            try
            {
                //create ScheduledTasksManager 
                ScheduledTasksManager = new clsManager_ScheduledTasks(clsMngStat_AppSettings.ScheduledTasksIntervalInSeconds, LogManagerObj);
                // Exceptions raised inside scheduled tasks come back through this event and are
                // logged by ScheduledTasksManager_OnException.
                ScheduledTasksManager.OnException += ScheduledTasksManager_OnException; ;

                //add task : clear old log files
                var tskClearOldLogs = new clstskClearOldLogFiles();
                ScheduledTasksManager.Add(tskClearOldLogs);

                clsMngStat_LogActions.Init(MultiLanguageManagerObj);

                // There is no default case, so a mode outside these three starts no controller,
                // gateway or web components.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RuntimeTouchMode:
                        clsRNBLAPI.LogManagerObj = LogManagerObj;

                        LogManagerObj.AddInfoMessageToAllLogs("----- InitTouchMode start -----");
                        InitTouchMode();
                        LogManagerObj.AddInfoMessageToAllLogs("----- InitTouchMode end -----");
                        break;
                    case eRuntimeModes.RuntimeGatewayMode:
                        // Adds a process-wide callback on ServicePointManager. From then on,
                        // outgoing TLS connections accept a server certificate only when
                        // SslPolicyErrors is None.
                        System.Net.ServicePointManager.ServerCertificateValidationCallback += new RemoteCertificateValidationCallback(customXertificateValidation);
                        clsRNBLAPI_Gateway.LogManagerObj = LogManagerObj;

                        LogManagerObj.AddInfoMessageToAllLogs("----- InitGatewayMode start -----");
                        InitGatewayMode();
                        LogManagerObj.AddInfoMessageToAllLogs("----- InitGatewayMode end -----");
                        break;
                    case eRuntimeModes.RuntimeWebAppMode:
                        InitWebMode();
                        break;
                }

                // The LorviNor logger is set in touch and gateway modes only.
                if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.RuntimeWebAppMode)
                    clsMngStat_LorviNor.LogManagerObj = LogManagerObj;

                LastDeleteCommandFilesDate = DateTime.Now;

                // In gateway and web modes this throws FileNotFoundException when the CSV is
                // missing. The outer catch logs it, and ProductVersion is then not set.
                LoadChartTypeCommandMapping();
                InitProductVersion();
            }
            catch (Exception genEx)
            {
                LogManagerObj.AddExceptionMessageToLog(genEx, "clsGlobals.Init()");
            }

            LogManagerObj.AddInfoMessageToAllLogs(String.Format("----- end of app start ----- (pid:{0}) -------", Process.GetCurrentProcess().Id));
        }

        /// <summary>
        /// Builds DicRNBLAppSettings. A "Data" folder next to the executing assembly is preferred,
        /// and RNBLWorkingFolder is used only when the assembly folder can't be worked out.
        /// </summary>
        private static void createRNBLAppSettingsDictionary()
        {
            // CodeBase is a file URI, so LocalPath converts it to a local file path before the
            // folder is taken from it.
            var uri = new System.Uri(Assembly.GetExecutingAssembly().GetName().CodeBase);
            var dirPath = System.IO.Path.GetDirectoryName(uri.LocalPath);
            var rnblWorkingFolderPath = clsMngStat_AppSettings.RNBLWorkingFolder;
            // GetDirectoryName returns null only for a root path, so the "Data" subfolder replaces
            // the configured folder in almost every case.
            if (dirPath != null)
            {
                rnblWorkingFolderPath = System.IO.Path.Combine(dirPath, "Data");
            }
            var strRNBLAppSettingsFilePath = System.IO.Path.Combine(rnblWorkingFolderPath, RNBLAppSettingsFileName);

            DicRNBLAppSettings = clsMngStat_SettingFileToDictionary.CreateDictionaryFromSettingFile(strRNBLAppSettingsFilePath);
        }

        /// <summary>
        /// Used as the certificate callback in gateway mode. The sender, certificate and chain are
        /// ignored, and only the aggregated SSL policy errors decide the result.
        /// </summary>
        private static bool customXertificateValidation(object sender, X509Certificate cert, X509Chain chain, SslPolicyErrors error)
        {
            return error == SslPolicyErrors.None;
        }

        /// <summary>
        /// Touch mode: connects controller events to the touch notification handlers, then starts
        /// the real controller or, with simulation on, only marks the controller ready.
        /// </summary>
        public static void InitTouchMode()
        {
            // The handlers are attached before InitController, so they are already in place when
            // the controller starts.
            clsRNBLAPI.OnAlarmChanged += clsTouchControllerNotifications.OnAlarmChanged;
            clsRNBLAPI.OnControllerDTChanged += clsTouchControllerNotifications.OnControllerDTChanged;
            clsRNBLAPI.OnMenuChange += clsTouchControllerNotifications.OnMenuChange;
            clsRNBLAPI.OnSystemNotification += clsTouchControllerNotifications.OnSystemNotification;
            clsRNBLAPI.OnSystemStateChanged += clsTouchControllerNotifications.OnSystemStateChanged;
            clsRNBLAPI.OnTempReminderMsgShow += clsTouchControllerNotifications.OnTempReminderMsgShow;
            clsRNBLAPI.OnWarningMsgShow += clsTouchControllerNotifications.OnWarningMsgShow;
            clsRNBLAPI.OnSwitchesChanged += clsTouchControllerNotifications.OnSwitchesChanged;
            clsRNBLAPI.OnSystemLockedOK += clsTouchControllerNotifications.OnSystemLockedOK;
            clsRNBLAPI.OnSystemUnLockedOK += clsTouchControllerNotifications.OnSystemUnLockedOK;
            clsRNBLAPI.OnUnitsChanged += clsTouchControllerNotifications.OnUnitsChanged;
            clsRNBLAPI.OnScanProgress += clsTouchControllerNotifications.OnScanProgress;


            // Only the real controller gets the status and keep-alive tasks. Within this method,
            // the task manager is started only on this path.
            if (!clsMngStat_AppSettings.IsUsingSimulation)
            {
                clsRNBLAPI.InitController(clsMngStat_AppSettings.ComPort, clsMngStat_AppSettings.RNBLWorkingFolder,
                    clsMngStat_AppSettings.ProtocolInboxFolder, clsMngStat_AppSettings.ProtocolOutboxFolder,
                    clsMngStat_AppSettings.ProtocolErrorFolder, clsMngStat_AppSettings.ProtocolCompleteFolder,
                    clsMngStat_AppSettings.Baudrate, clsMngStat_AppSettings.IsOfflineCommunication, DicRNBLAppSettings);
                //add task : update controller status
                var tskUpdateControllerStatus = new clstskUpdateControllerStatus();
                ScheduledTasksManager.Add(tskUpdateControllerStatus);

                //add task : clsTskRNBLKeepAlive
                var tskRNBLKeepAlive = new clstskRNBLKeepAlive();
                ScheduledTasksManager.Add(tskRNBLKeepAlive);

                // Starts the task timer once both touch tasks and the log clean-up task from Init
                // have been added.
                ScheduledTasksManager.Start(false);
            }
            else
            {
                clsRNBLAPI.SetControllerToReadyState();
            }

            // When the unmatched-data check is off and an old log exists, the file is recreated
            // with only the CSV header, written without a line break.
            if (!clsMngStat_AppSettings.IsCheckUnmachedData && File.Exists(clsMngStat_AppSettings.UnmachedDataLogFilePath))
            {
                File.Delete(clsMngStat_AppSettings.UnmachedDataLogFilePath);
                File.AppendAllText(clsMngStat_AppSettings.UnmachedDataLogFilePath, "CommandID,FieldName,Description");
            }


        }

        /// <summary>
        /// Web mode: loads the web business-logic DLL by reflection, creates the web DB and the
        /// gateway-requests singleton, connects its events and starts it. It does nothing if the
        /// singleton already exists.
        /// </summary>
        public static void InitWebMode()
        {
            clsMngStat_UsersSessions.LogManagerObj = LogManagerObj;

            if (clsMngIns_GatewaysRequests_Web.Instace == null)
            {
                clsMngIns_CommandHelpers.LoadComparisonDisplayFields();

                UriBuilder UriThis = new UriBuilder(Assembly.GetExecutingAssembly().CodeBase);
                // The DLL is expected in the same folder as this assembly. The path is unescaped
                // so that encoded characters such as "%20" become real ones.
                string strWebAppBlPath = Path.Combine(Path.GetDirectoryName(Uri.UnescapeDataString(UriThis.Path)), C_WebAppDllFileName);

                // If the DLL is missing, control falls through to the exception below, and Init's
                // catch logs it.
                if (File.Exists(strWebAppBlPath))
                {
                    // Setting this to null removes SignalR's limit on incoming WebSocket message
                    // size.
                    GlobalHost.Configuration.MaxIncomingWebSocketMessageSize = null;
                    var assemblyWebAppBl = Assembly.LoadFrom(strWebAppBlPath);
                    // Built with the (log manager, language manager) constructor. The 'as' cast
                    // yields null if the created type does not derive from clsMngIns_WebDB.
                    WebDBObj = Activator.CreateInstance(assemblyWebAppBl.GetType(C_WebDBTypeName), LogManagerObj, MultiLanguageManagerObj) as clsMngIns_WebDB;
                    WebDBObj.InitAvailableLorviNors(false);

                    // Created with a parameterless constructor and only set up later by Init,
                    // after the events are connected.
                    clsMngIns_GatewaysRequests_Web.Instace = Activator.CreateInstance(assemblyWebAppBl.GetType(C_WebGatewaysRequestsTypeName)) as clsMngIns_GatewaysRequests_Web;

                    //subscribe to web events
                    clsMngIns_GatewaysRequests_Web.Instace.OnAlarmChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnAlarmChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnControllerDTChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnControllerDTChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnMenuChange += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnMenuChange;
                    clsMngIns_GatewaysRequests_Web.Instace.OnSystemNotification += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSystemNotification;
                    clsMngIns_GatewaysRequests_Web.Instace.OnSystemStateChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSystemStateChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnTempReminderMsgShow += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnTempReminderMsgShow;
                    clsMngIns_GatewaysRequests_Web.Instace.OnWarningMsgShow += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnWarningMsgShow;
                    clsMngIns_GatewaysRequests_Web.Instace.OnSendToAllStatus += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSendToAllStatus;
                    clsMngIns_GatewaysRequests_Web.Instace.OnGatewayDisconnected += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnGatewayDisconnected;
                    clsMngIns_GatewaysRequests_Web.Instace.OnGatewayConnected += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnGatewayConnected;
                    clsMngIns_GatewaysRequests_Web.Instace.OnUnifiedDashboardDataChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUnifiedDashboardDataChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnHouseDashboardDataChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnHouseDashboardDataChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnControllerStatusChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnControllerStatusChanged;
                    clsMngIns_GatewaysRequests_Web.Instace.OnSetGeneratorProfileChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSetGeneratorProfileWeb;

                    //RNBLDataCollector
                    clsMngIns_GatewaysRequests_Web.Instace.OnDataCollectStateChangedEvent += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnDataCollectorStateChange;

                    clsFarmUser.OnUserSessionEnd += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUserSessionEnd;

                    //add task : clstskCheckDisconnectedGateways
                    var tskCheckDisconnectedGateways = new clstskCheckDisconnectedGateways();
                    // The disconnected-gateway check goes on the same task manager that is passed
                    // to Instace.Init below.
                    ScheduledTasksManager.Add(tskCheckDisconnectedGateways);

                    //must make this call after WebDBObj was successfully inialized
                    clsMngIns_GatewaysRequests_Web.Instace.Init(LogManagerObj, MultiLanguageManagerObj, ScheduledTasksManager, WebDBObj);
                    // Unlike the string AppVersion above, this stores a Version object on the web
                    // requests class.
                    clsMngIns_GatewaysRequests_Web.AppVersion = Assembly.GetExecutingAssembly().GetName().Version;
                    return;
                }
                // Reached only when the DLL file does not exist.
                throw new Exception("Web mode faild to load, there are missing resources.");
            }
        }

        /// <summary>
        /// Gateway mode: the first call connects gateway events and creates and starts the requests
        /// manager. The alarm, data-collect and serial-port parts below run on every call, not only
        /// the first.
        /// </summary>
        public static void InitGatewayMode()
        {
            //register to gateway events

            if (GatewayRequestsManagerObj == null)
            {
                // Loads the comparison display fields before the requests manager is created, as
                // in web mode.
                clsMngIns_CommandHelpers.LoadComparisonDisplayFields();

                clsRNBLAPI_Gateway.OnAlarmChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnAlarmChanged;
                clsRNBLAPI_Gateway.OnControllerDTChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnControllerDTChanged;
                clsRNBLAPI_Gateway.OnMenuChange += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnMenuChange;
                clsRNBLAPI_Gateway.OnSystemNotification += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSystemNotification;
                clsRNBLAPI_Gateway.OnSystemStateChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSystemStateChanged;
                clsRNBLAPI_Gateway.OnTempReminderMsgShow += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnTempReminderMsgShow;
                clsRNBLAPI_Gateway.OnWarningMsgShow += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnWarningMsgShow;
                clsRNBLAPI_Gateway.OnSendToAllStatus += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSendToAllStatus;
                clsMngIns_WebServerRequests_Gateway.OnUnifiedDashboardDataChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUnifiedDashboardDataChanged;
                clsMngIns_WebServerRequests_Gateway.OnHouseDashboardDataChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnHouseDashboardDataChanged;
                clsMngIns_WebServerRequests_Gateway.OnControllerStatusChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnControllerStatusChanged;
                clsMngIns_WebServerRequests_Gateway.OnGatewayNewVersionAvailable += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnGatewayNewVersionAvailable;
                clsSvc_RNBL_Gateway.OnWebConnectionStatusChange += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnWebConnectionStatusChange;


                clsFarmUser.OnUserSessionEnd += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUserSessionEnd;
                // On a gateway that is not yet activated, activation later triggers a second
                // InitializeGateway through the handler below.
                if (!clsMngStat_GatewayDB.IsGatewayActivated)
                {
                    clsSvc_RNBL_Gateway.OnGatewayActivated += clsSvc_RNBL_Gateway_OnGatewayActivated;
                }

                // The manager shares the app version, logger, language manager, task manager and
                // RNBL settings set up earlier in Init.
                GatewayRequestsManagerObj = new clsMngIns_WebServerRequests_Gateway(AppVersion, LogManagerObj, MultiLanguageManagerObj, ScheduledTasksManager, DicRNBLAppSettings);

                GatewayRequestsManagerObj.InitializeGateway();
            }

            // The communicator handlers are attached before Communicator.Init.
            if (clsMngStat_AppSettings.IsAlarmSystemEnabled)
            {
                clsMngStat_Communicator.OnSetPowerManagement += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSetPowerManagementGateway;
                clsMngStat_Communicator.OnSetHardwareProfile += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSetHardwareProfileGateway;
                clsMngStat_Communicator.OnSetGeneratorProfile += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnSetGeneratorProfileGateway;

                clsMngStat_Communicator.Init(LogManagerObj);
            }

            // Here Init runs before the state-change handler is attached, the reverse of the
            // communicator block above.
            if (clsMngStat_AppSettings.IsDataCollectEnabled)
            {
                clsSvc_Collect.Init(LogManagerObj);
                clsSvc_Collect.OnDataCollectStateChanged += DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnDataCollectorStateChange;
            }

            // Baud rates and COM ports are read from the engine only while the cached lists are
            // null, so later calls reuse them.
            if (clsRNBLAPI_Gateway.AvailableBaudRates == null)
            {
                clsRNBLAPI_Gateway.AvailableBaudRates = RNBLEngine.clsRNBLEngine.GetAvailableBaudRates();
            }

            if (clsRNBLAPI_Gateway.AvaliableComPorts == null)
            {
                clsRNBLAPI_Gateway.AvaliableComPorts = RNBLEngine.clsRNBLEngine.GetAvaliableComPorts();
            }
        }

        /// <summary>
        /// Runs when the gateway service reports activation. It unsubscribes itself, so the gateway
        /// is set up again only once.
        /// </summary>
        private static void clsSvc_RNBL_Gateway_OnGatewayActivated()
        {
            // An activation event that arrives before the requests manager exists is ignored, and
            // the subscription stays in place for a later event.
            if (GatewayRequestsManagerObj != null)
            {
                clsSvc_RNBL_Gateway.OnGatewayActivated -= clsSvc_RNBL_Gateway_OnGatewayActivated;
                GatewayRequestsManagerObj.InitializeGateway();
            }
        }

        /// <summary>
        /// Called per request. It first renews the cached user named by the userToken header, then
        /// applies the gateway activation redirects and the web-mode region redirect.
        /// </summary>
        public static void CheckGatewayActivation(HttpContext prmContext)
        {

            // Outside a live request these objects can be missing, and the session refresh is then
            // skipped.
            if (HttpRuntime.Cache != null && HttpContext.Current != null &&
                HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null)
            {
                //check if there is a user token in the request headers to renew the farm cache item
                string prmUserToken = HttpContext.Current.Request.Headers["userToken"];

                // A blank or missing header skips the refresh. So does a token that is not in the
                // cache or that maps to an object that is not a clsFarmUser.
                if (!string.IsNullOrWhiteSpace(prmUserToken))
                {
                    var availableWebService = HttpRuntime.Cache[prmUserToken] as clsFarmUser;
                    if (availableWebService != null)
                    {
                        // Updates the last-access time on the cached user found by token.
                        availableWebService.LastAccessDT = DateTime.Now;

                        // The session keep-alive runs only in web mode, and only when the site is
                        // not the central web.
                        if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.RuntimeWebAppMode && !clsMngStat_AppSettings.IsCentralWeb)
                        {
                            clsMngStat_UsersSessions.KeepAliveUserSession(prmUserToken);
                        }
                    }
                }
            }

            // Lowercased so that "/Startup.aspx" matches "/startup.aspx" in the blocked set and
            // the user page route.
            string currentUrl = prmContext.Request.RawUrl.ToLower();

            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.RuntimeGatewayMode &&
                (string.IsNullOrWhiteSpace(clsMngStat_GatewayDB.ComboxSerialNumber) || !clsMngStat_GatewayDB.IsGatewayActivated))
            {
                //the gateway was not yet activated,
                if (string.IsNullOrWhiteSpace(clsMngStat_GatewayDB.ComboxSerialNumber))
                {
                    //url is one of the urls blocked for a non-activated gateway
                    if (BlockedUrlsForNotActivatedGateway.Contains(currentUrl) || currentUrl == clsGlobals.UserPageRoute)
                    {
                        // With no combox serial number, the landing pages and the user page all go
                        // to the combox test app. Redirect without an endResponse argument also
                        // ends the response.
                        prmContext.Response.Redirect(TestComboxPageRoute);
                    }
                }
                else if (BlockedUrlsForNotActivatedGateway.Contains(currentUrl))
                {
                    // With a serial number but no activation, only the landing pages are sent to
                    // the activation page, so the user page itself stays reachable.
                    prmContext.Response.Redirect(ActivationPageRoute);
                }
            }

            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.RuntimeWebAppMode)
            {

                // The region logic applies to the site root and to the pages above. It is also
                // skipped unless both the Asia and the USA region URLs are configured.
                if (currentUrl == "/" || RegionRedirectFromUrls.Any(url => currentUrl.StartsWith(url)))
                {
                    //central web
                    if (!string.IsNullOrEmpty(clsMngStat_AppSettings.RegionASIAUrl) && !string.IsNullOrEmpty(clsMngStat_AppSettings.RegionUSAUrl))
                    {
                        // When this query value is present, the request came from another region's
                        // redirect. The code stores it and does not redirect again, which stops
                        // two servers from bouncing a user back and forth.
                        string prmRedirectRegionCode = HttpContext.Current.Request.QueryString["redirectRegionCode"];

                        if (!String.IsNullOrWhiteSpace(prmRedirectRegionCode))
                        {
                            //save the new cookie
                            HttpCookie cookie = new HttpCookie("MyRegionCode", prmRedirectRegionCode);
                            // A DateTime.MaxValue expiry keeps the chosen region in the browser
                            // until it is overwritten by a later redirect.
                            cookie.Expires = DateTime.MaxValue;
                            HttpContext.Current.Response.Cookies.Add(cookie);
                        }
                        else
                        {
                            // With no query value, the saved cookie decides. A missing or blank
                            // cookie leaves the user on this server.
                            HttpCookie myRegionCodeCookie = HttpContext.Current.Request.Cookies.Get("MyRegionCode");
                            if (myRegionCodeCookie != null)
                            {
                                var myRegionCode = myRegionCodeCookie.Value;
                                if (!String.IsNullOrWhiteSpace(myRegionCode))
                                {
                                    // A cookie matching this server's RegionCode means the user is
                                    // already on the right region.
                                    if (clsMngStat_AppSettings.RegionCode != myRegionCode)
                                    {
                                        string specificRegionUrl = clsMngStat_AppSettings.RegionUSAUrl;
                                        // "ASIA" and "AUS" map to the Asia URL, and any other code
                                        // maps to the USA URL; for example "EU" goes to the USA
                                        // URL.
                                        if (myRegionCode == "ASIA" || myRegionCode == "AUS")
                                        {
                                            specificRegionUrl = clsMngStat_AppSettings.RegionASIAUrl;
                                        }
                                        else
                                        {
                                            specificRegionUrl = clsMngStat_AppSettings.RegionUSAUrl;
                                        }

                                        // Compared with scheme, host and port of the current
                                        // request, ignoring case. The region URL must be
                                        // configured in that same form, with no trailing path or
                                        // slash, to be seen as this server.
                                        if (specificRegionUrl.ToLower() != HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority).ToLower())
                                        {
                                            HttpContext.Current.Response.Redirect(specificRegionUrl + "/rotemwebapp/user.html?redirectRegionCode=" + myRegionCode);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds DicChartTypeCommandMapping from a two-column CSV in GeneralResources. Touch mode
        /// is skipped.
        /// </summary>
        public static void LoadChartTypeCommandMapping()
        {
            if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.RuntimeTouchMode)
            {
                DicChartTypeCommandMapping = new Dictionary<string, string>();

                // The path is resolved from the site's physical root, not the assembly folder.
                string strChartTypeCommandMappingPath = Path.Combine(HostingEnvironment.ApplicationPhysicalPath, "GeneralResources", "ChartTypeCommandMapping.csv");
                if (!File.Exists(strChartTypeCommandMappingPath))
                {
                    throw new FileNotFoundException(string.Format("The chart type command mapping file path : '{0}' does not exists.", strChartTypeCommandMappingPath));
                }

                // The file is read as UTF-8 in one pass and then split into lines.
                string output = File.ReadAllText(strChartTypeCommandMappingPath, Encoding.UTF8);
                string CONST_SEPARATOR = ",";

                using (StringReader reader = new StringReader(output))
                {
                    // The first line is taken as a header and dropped. If it is blank, the whole
                    // file is ignored.
                    var line = reader.ReadLine();
                    if (!string.IsNullOrWhiteSpace(line))
                    {
                        // Each pass reads the next line. The loop ends after the read that returns
                        // null at end of input.
                        do
                        {
                            line = reader.ReadLine();
                            if (!string.IsNullOrWhiteSpace(line))
                            {
                                // Example: "A,B,C" gives key "A" and value "B". Lines with fewer
                                // than two fields are skipped, and fields after the second are
                                // ignored.
                                string[] parts = line.Split(new string[] { CONST_SEPARATOR }, StringSplitOptions.None);

                                // Dictionary.Add throws on a repeated first column, which stops
                                // loading and propagates to the caller.
                                if (parts.Length > 1)
                                    DicChartTypeCommandMapping.Add(parts[0], parts[1]);
                            }

                        } while (line != null);
                    }
                }

            }
        }

        /// <summary>
        /// Shutdown: logs the end, stops the components of touch or gateway mode, then drops an
        /// empty activator file if a folder is configured. Web mode has no shutdown step in the
        /// switch.
        /// </summary>
        public static void EndApplication()
        {
            LogManagerObj.AddInfoMessageToAllLogs(@"----- app end -----");
            switch (clsMngStat_AppSettings.RuntimeMode)
            {
                case eRuntimeModes.RuntimeTouchMode:
                    LogManagerObj.AddInfoMessageToAllLogs(@"RNBL Touch Mode Shutdown start.");
                    clsRNBLAPI.Shutdown();
                    LogManagerObj.AddInfoMessageToAllLogs(@"RNBL Touch Mode Shutdown end.");
                    break;
                case eRuntimeModes.RuntimeGatewayMode:
                    // In gateway mode, nothing is shut down if the requests manager was never
                    // created.
                    if(GatewayRequestsManagerObj != null)
                    {
                        // The SignalR connection is closed before the RNBL gateway shutdown.
                        GatewayRequestsManagerObj.CloseSignalRConnection();

                        LogManagerObj.AddInfoMessageToAllLogs(@"RNBL Gateway Mode Shutdown start.");
                        clsRNBLAPI_Gateway.Shutdown();
                        LogManagerObj.AddInfoMessageToAllLogs(@"RNBL Gateway Mode Shutdown end.");
                    }

                    break;
            }

            try
            {
                // Nothing is written when the path is blank or the folder does not exist; that
                // case is only logged.
                if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.ServiceActivatorPath) && Directory.Exists(clsMngStat_AppSettings.ServiceActivatorPath))
                {
                    // A new GUID names each file, so repeated shutdowns always add a new file and
                    // never append to an existing one.
                    File.AppendAllText(Path.Combine(clsMngStat_AppSettings.ServiceActivatorPath, String.Format("{0}.activator", System.Guid.NewGuid())), String.Empty);
                    LogManagerObj.AddInfoMessageToAllLogs("Service activator was started.");
                }
                else
                {
                    LogManagerObj.AddInfoMessageToAllLogs("Service activator file was not found.");
                }
            }
            catch (Exception e)
            {
                LogManagerObj.AddExceptionMessageToLog(e, String.Format(@"ServiceActivator.Exception {0}", clsMngStat_AppSettings.ServiceActivatorPath));
            }
        }

        #region helpers

        /// <summary>
        /// Web mode only. It follows the user token to the cached user, the farm token to its
        /// gateway name, and the gateway name to the web DB's connection object, and returns null
        /// if any step fails or the mode differs.
        /// </summary>
        public static clsGatewayConnections GetConnectedGatewayByTokens(string prmUserToken, string prmFarmConnectionToken)
        {
            clsGatewayConnections connectedGatewayObj = null;
            eRuntimeModes currRuntimeMode = clsMngStat_AppSettings.RuntimeMode;
            // Both tokens must be non-blank and the web requests singleton must exist; otherwise
            // the result is null.
            if (currRuntimeMode == eRuntimeModes.RuntimeWebAppMode &&
                clsMngIns_GatewaysRequests_Web.Instace != null &&
               !string.IsNullOrWhiteSpace(prmUserToken) && !string.IsNullOrWhiteSpace(prmFarmConnectionToken))
            {
                if (HttpRuntime.Cache != null)
                {
                    var availableWebService = HttpRuntime.Cache[prmUserToken] as clsFarmUser;
                    if (availableWebService != null)
                    {
                        if (availableWebService.DicFarmsConnections != null && availableWebService.DicFarmsConnections.ContainsKey(prmFarmConnectionToken))
                        {
                            // GatewayName is read from the farm connection stored under the farm
                            // token in the cached user.
                            var gatewayName = availableWebService.DicFarmsConnections[prmFarmConnectionToken].GatewayName;

                            clsGatewayConnections tmpGatewayObj = null;
                            // Uses the WebDBObj held by the requests singleton, not the one stored
                            // on this class.
                            if (gatewayName != null && clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(gatewayName, out tmpGatewayObj))
                            {
                                if (tmpGatewayObj != null)
                                {
                                    connectedGatewayObj = tmpGatewayObj;
                                }
                            }
                        }
                    }
                }
            }
            // Null means no connected gateway could be resolved for these tokens.
            return connectedGatewayObj;
        }

        /// <summary>
        /// Touch and gateway modes return their single command-helpers object and ignore the
        /// tokens. Web mode resolves the gateway through the same cache chain as
        /// GetConnectedGatewayByTokens.
        /// </summary>
        public static clsMngIns_CommandHelpers GetCommandHelpersByUserToken(string prmUserToken, string prmFarmConnectionToken)
        {
            clsMngIns_CommandHelpers commandHelpersObj = null;
            switch (clsMngStat_AppSettings.RuntimeMode)
            {

                case eRuntimeModes.RuntimeTouchMode:
                    commandHelpersObj = clsRNBLAPI.CommandHelpers;
                    break;
                case eRuntimeModes.RuntimeGatewayMode:
                    commandHelpersObj = clsRNBLAPI_Gateway.CommandHelpers;
                    break;
                // Unlike touch and gateway modes, web mode needs both tokens, or the result stays
                // null.
                case eRuntimeModes.RuntimeWebAppMode:

                    //from cache - use current users object in cache and the token held in it
                    if (clsMngIns_GatewaysRequests_Web.Instace != null &&
                        !string.IsNullOrWhiteSpace(prmUserToken) && !string.IsNullOrWhiteSpace(prmFarmConnectionToken))
                    {
                        if (HttpRuntime.Cache != null)
                        {
                            var availableWebService = HttpRuntime.Cache[prmUserToken] as clsFarmUser;
                            if (availableWebService != null)
                            {
                                if (availableWebService.DicFarmsConnections != null && availableWebService.DicFarmsConnections.ContainsKey(prmFarmConnectionToken))
                                {
                                    var gatewayName = availableWebService.DicFarmsConnections[prmFarmConnectionToken].GatewayName;

                                    clsGatewayConnections connectedGatewayObj = null;
                                    // The lookup's success result decides whether CommandHelpers
                                    // is read, and a failed lookup leaves the result null.
                                    if (gatewayName != null && clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(gatewayName, out connectedGatewayObj))
                                    {
                                        commandHelpersObj = connectedGatewayObj.CommandHelpers;
                                    }
                                }
                            }
                        }
                    }
                    break;
            }
            return commandHelpersObj;
        }

        /// <summary>
        /// Same choice by mode as above. Web mode uses the singleton's CurrUser_ConnectedGatewayObj
        /// instead of tokens, and gives null if it is not set.
        /// </summary>
        public static clsMngIns_CommandHelpers CurrCommandHelpers
        {
            get
            {
                clsMngIns_CommandHelpers commandHelpersObj = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RuntimeTouchMode:
                        commandHelpersObj = clsRNBLAPI.CommandHelpers;
                        break;
                    case eRuntimeModes.RuntimeGatewayMode:
                        commandHelpersObj = clsRNBLAPI_Gateway.CommandHelpers;
                        break;
                    case eRuntimeModes.RuntimeWebAppMode:

                        if (clsMngIns_GatewaysRequests_Web.Instace != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null)
                            commandHelpersObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CommandHelpers;
                        break;
                }
                return commandHelpersObj;
            }
        }

        /// <summary>
        /// Taken from the request's userLanguage header when present and not blank. Otherwise,
        /// including outside a request, it is "ENGLISH".
        /// </summary>
        public static string ClientLanguageName
        {
            get
            {
                // The header value is returned as sent, with no check against known languages.
                String clientLanguageName = "ENGLISH";

                if (HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null &&
                    !String.IsNullOrWhiteSpace(HttpContext.Current.Request.Headers["userLanguage"]))
                {
                    clientLanguageName = HttpContext.Current.Request.Headers["userLanguage"];
                }

                return clientLanguageName;
            }
        }

        /// <summary>
        /// Maps the language name to an id through clsRNBLAPI in every runtime mode.
        /// </summary>
        public static int ClientLanguageIndex
        {
            get
            {
                return clsRNBLAPI.GetLanguageIdByLanguageName(ClientLanguageName);
            }
        }

        /// <summary>
        /// Finds a house's workspace through CurrCommandHelpers. It returns null when there are no
        /// helpers for the current mode or the house number is not a key.
        /// </summary>
        public static clsMngIns_HouseWorkSpace GetHouseWorkSpace(int prmHouseNumber)
        {
            clsMngIns_HouseWorkSpace houseWorkSpaceObj = null;
            var currCommandHelpers = CurrCommandHelpers;
            if (currCommandHelpers != null)
            {
                IDictionary<int, clsMngIns_HouseWorkSpace> DicHouseWorkSpaces = currCommandHelpers.DicHouseWorkSpaces;
                // A missing house number gives null instead of a KeyNotFoundException.
                if (DicHouseWorkSpaces.ContainsKey(prmHouseNumber))
                {
                    houseWorkSpaceObj = DicHouseWorkSpaces[prmHouseNumber];
                }
            }
            return houseWorkSpaceObj;
        }
        #endregion

        /// <summary>
        /// Folder of the executing assembly, taken from its CodeBase URI. Escaped characters are
        /// decoded, so "%20" becomes a space.
        /// </summary>
        public static string AssemblyDirectory
        {
            get
            {
                UriBuilder uri = new UriBuilder(Assembly.GetExecutingAssembly().CodeBase);
                return Path.GetDirectoryName(Uri.UnescapeDataString(uri.Path));
            }
        }

        /// <summary>
        /// Handler for the task manager's OnException event. A null task is logged with an empty
        /// name, and the log entry is tagged as a scheduled task error.
        /// </summary>
        private static void ScheduledTasksManager_OnException(IExecutableTask prmTask, Exception prmException)
        {
            string strTaskName = "";
            if (prmTask != null)
            {
                strTaskName = prmTask.TaskName;
            }
            string strLogMsg = String.Format("Error occured on a Scheduled Task: '{0}'", strTaskName);
            LogManagerObj.AddExceptionMessageToLog(prmException, strLogMsg, eLogActionType.ScheduledTaskError, null);
        }

        /// <summary>
        /// Gateway mode uses the assembly version. Web mode asks the web DB. Touch mode leaves
        /// ProductVersion unset.
        /// </summary>
        private static void InitProductVersion()
        {
            switch (clsMngStat_AppSettings.RuntimeMode)
            {
                case eRuntimeModes.RuntimeGatewayMode:
                    ProductVersion = AppVersion;
                    break;
                case eRuntimeModes.RuntimeWebAppMode:
                    // In web mode WebDBObj is set here, because InitWebMode either sets it or
                    // throws, and a throw skips this call.
                    ProductVersion = WebDBObj.GetLatestWebProductVersion(3);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Keeps the newest MaxNumberOfLogFiles .txt files in the log folder and deletes the rest.
        /// In web mode it also asks the web DB to drop logs older than the configured number of
        /// days.
        /// </summary>
        public static void ClearOldLogFiles()
        {
            try
            {
                // The folder is taken from the LogFileName setting after the drive adjustment made
                // by ChangePathToDriveDIfExists.
                var logsDirectory = Path.GetDirectoryName(clsHelperMngStat_Validations.ChangePathToDriveDIfExists(clsMngStat_AppSettings.LogFileName));

                LogManagerObj.AddInfoMessageToLog(String.Format("Cleaning up old log files in path {0}", logsDirectory));

                // Sorted newest first by last write time, and every file after the kept count is
                // deleted. For example, with 12 files and a maximum of 10, the two oldest go.
                foreach (FileInfo file in new DirectoryInfo(logsDirectory)
                                 .EnumerateFiles("*.txt")
                                 .OrderByDescending(f => f.LastWriteTime)
                                 .Skip(clsMngStat_AppSettings.MaxNumberOfLogFiles))
                {
                    file.Delete();
                }

                //web only
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RuntimeWebAppMode:
                        // Only web mode has database logs to trim. Touch and gateway modes stop
                        // after the file clean-up.
                        WebDBObj.ClearOldLogFiles(clsMngStat_AppSettings.NumberOfLastDaysOfLogsToKeep);
                        break;
                    case eRuntimeModes.RuntimeTouchMode:
                        break;
                    case eRuntimeModes.RuntimeGatewayMode:
                        break;
                    default:
                        break;
                }
            }
            catch (Exception prmException)
            {
                // Any failure, including one delete partway through the loop, ends the clean-up
                // and is logged. Files after that point are left for a later run.
                LogManagerObj.AddExceptionMessageToLog(prmException, "clsGlobals.ClearOldLogFiles");
            }
        }

        #endregion
    }
}
