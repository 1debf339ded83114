/*
 * Holds the application's configuration in static properties and fills them from the web
 * application's appSettings section. ReadSettings reads each key through WebConfigurationManager
 * and parses numbers, booleans and enums with TryParse. When a key is missing or does not parse,
 * it stores a built-in fallback; several string keys fall back only when blank, and many have no
 * fallback at all. Because everything is static, one call serves the whole process, a later call
 * overwrites the values it assigns, and values it does not assign are left as they were. Two
 * helpers build URLs from a base, and GetLatestVersionWebServerUrl relies on
 * LatestWebServerURLSuffix, which only ReadSettings assigns.
 */
using System.Linq;

#region TouchScanCheckReloadIntervalMilliseconds

namespace DalraZo.Contract {
    /// <summary>
    /// Every member is static and there is no instance state. Until ReadSettings runs, each
    /// property keeps its type default: 0, false, null, or the zero value of an enum.
    /// </summary>
    public class clsMngStat_AppSettings   {


        /// <summary>
        /// The amount of time the dashboard is refreshed - at normal times
        /// </summary>
        public static int DashboardRefreshIntervalInMs { get; set; }

        /// <summary>
        /// The amount of time the dashboard is refreshed - in standby mode - after a certain amount of time of user activity
        /// </summary>
        public static int DashboardRefreshIntervalInMsInStandbyMode { get; set; }
        /// <summary>
        /// The amount of time the dashboard is refreshed - in fast mode - after something has happened
        /// </summary>
        public static int DashboardRefreshFastIntervalInMs { get; set; }

        /// <summary>
        /// Runtime mode
        /// </summary>
        public static DalraZo.Contract.Enums.eRuntimeModes RuntimeMode { get; set; }

        /// <summary>
        /// Copied verbatim from the WebServerURL key with no fallback, so it stays null when the
        /// key is absent; both URL helpers below throw when handed a null base.
        /// </summary>
        public static string WebServerURL {get; set;}

        /// <summary>
        /// Not read from configuration: ReadSettings always sets it to "Latest".
        /// GetLatestVersionWebServerUrl calls ToLower on it, so calling that method before
        /// ReadSettings throws NullReferenceException.
        /// </summary>
        public static string LatestWebServerURLSuffix { get; set; }

        /// <summary>
        /// Should be the home page when coming from in site
        /// </summary>
        public static string LorviNorURL { get; set; }
        public static string LorviNorServiceURL { get; set; }
        /// <summary>
        /// Parsed as int with a fallback of 10 when missing or malformed; the double beside it
        /// follows the current culture's number format and falls back to 0.5.
        /// </summary>
        public static int MaxWaitForLorviNorWebAppToRespondInSeconds { get; set; }
        public static double LorviNorUpdatingWebAppPoolIntervalInSeconds { get; set; }

        /// <summary>
        /// The simulation flags fall back to false. bool.TryParse accepts only "true" or "false" in
        /// any letter case, so "1" or "yes" also gives false.
        /// </summary>
        public static bool IsUsingSimulation { get; set; }
        public static string SimulationsPath { get; set; }
        public static bool IsWriteSimulationsFiles { get; set; }
        public static bool IsCheckUnmachedData { get; set; }
        public static string UnmachedDataLogFilePath { get; set; }
        /// <summary>
        /// The fallback begins with the literal token [WebSiteRoot]; ReadSettings stores it without
        /// replacing that token.
        /// </summary>
        public static string MultiLanguagePath { get; set; }

        /// <summary>
        /// LogDetailsMode and LogFileName are copied as strings with no fallback and no validation,
        /// so either is null when its key is missing.
        /// </summary>
        public static string LogDetailsMode { get; set; }
        public static string LogFileName { get; set; }
        /// <summary>
        /// A public static field rather than a constant. ReadSettings reads its current value as
        /// the fallback for MaxLogFileSizeInMegabytes. Changing it before ReadSettings runs changes
        /// that fallback; changing it afterwards leaves the assigned size alone.
        /// </summary>
        public static int C_DefaultMaxLogFileSizeInMegabytes = 20;
        public static bool IsWriteAllLogToFile { get; set; }

        /// <summary>
        /// Falls back to a fixed public web address when its key is missing or blank.
        /// </summary>
        public static string UrlToCheckInternetConncetion { get; set; }

        /// <summary>
        /// ComPort and RNBLWorkingFolder have no fallback and stay null when absent.
        /// </summary>
        public static string ComPort { get; set; }
        public static string RNBLWorkingFolder { get; set; }


        /// <summary>
        /// Each protocol folder falls back on its own to a fixed folder under C:\parserfolder when
        /// its key is blank. Every fallback path ends with a backslash.
        /// </summary>
        public static string ProtocolInboxFolder { get; set; }
        public static string ProtocolOutboxFolder { get; set; }
        public static string ProtocolErrorFolder { get; set; }
        public static string ProtocolCompleteFolder { get; set; }

        /// <summary>
        /// The gateway folders use the same four fallback paths as the protocol folders. With no
        /// configuration, both sets therefore point at the same inbox, outbox, dumped and complete
        /// folders.
        /// </summary>
        public static string GatewayInboxFolder { get; set; }
        public static string  GatewayOutboxFolder { get; set; }
        public static string GatewayErrorFolder { get; set; }
        public static string GatewayCompleteFolder { get; set; }

        /// <summary>
        /// Falls back to 0 when missing or unparsable; the rate is not checked against any list of
        /// valid values here.
        /// </summary>
        public static int Baudrate { get; set; }

        public static bool IsLogCommandData { get; set; }
        public static int MaxNumberOfLogFiles { get; set; }
        public static string ConnectionString { get; set; }
        /// <summary>
        /// GatewayDBConnectionString falls back to a template holding a literal {0} format item,
        /// which must be filled before it can be used as a connection string. GatewayDBFolder has
        /// no fallback.
        /// </summary>
        public static string GatewayDBConnectionString { get; set; }
        public static string GatewayDBFolder { get; set; }

        /// <summary>
        /// IsConnectToWeb falls back to true, unlike most flags here, which fall back to false.
        /// </summary>
        public static bool IsConnectToWeb { get; set; }
        public static bool IsCentralWeb { get; set; }

        public static bool IsShowServerInfo { get; set; }
        /// <summary>
        /// The three MaxWait request timeouts on these lines all fall back to 60 when missing or
        /// malformed.
        /// </summary>
        public static int MaxWaitForControllerToGetReadyInSeconds { get; set; }

        public static int MaxWaitForCommandDataRequestInSeconds { get; set; }

        public static int MaxWaitForSaveDataRequestInSeconds { get; set; }
        /// <summary>
        /// Falls back to 10.
        /// </summary>
        public static int ThreadSleepMilliseconds { get; set; }

        /// <summary>
        /// Falls back to 60000 when missing or malformed.
        /// </summary>
        public static int TouchScanCheckReloadIntervalMilliseconds { get; set; } // The interval between widget reload of all houses.
        /// <summary>
        /// Falls back to 60 * 24 = 1440.
        /// </summary>
        public static int AskForOpenGatewayEditAccountsModalIntervalInMinutes { get; set; }  // The interval between asks     

        public static int MaxWaitForGetSiteControllersInfoRequestInSeconds { get; set; }
        public static int MaxWaitForRunComTestRequestInSeconds { get; set; }

        /// <summary>
        /// Fallbacks are 30 for the reconnect delay and 15 for the gateway response wait.
        /// </summary>
        public static int GatewayTryToReconnectAfterInSeconds { get; set; }
        public static int MaxWaitForGatewayReponseInSeconds { get; set; }


        /// <summary>
        /// Falls back to 30.
        /// </summary>
        public static int UserSessionTimeoutInMinutes { get; set; }

        /// <summary>
        /// Not read from configuration: ReadSettings always sets it to 1. The other three sync
        /// intervals come from their keys, with fallbacks of 300, 3 and 5.
        /// </summary>
        public static int ActiveUnifiedDashboardSyncIntervalInSeconds { get; set; }
        public static int NotActiveUnifiedDashboardSyncIntervalInSeconds { get; set; }
        public static int ActiveHouseDashboardSyncIntervalInSeconds { get; set; }
        public static int NotActiveHouseDashboardSyncIntervalInSeconds { get; set; }


        /// <summary>
        /// The two are read independently, with fallbacks of 64 and 32, and no relation between
        /// them is enforced here.
        /// </summary>
        public static int MaxHousesToScanOptions { get; set; }
        public static int MaxHousesToSelectForScan { get; set; }
        /// <summary>
        /// A double parsed with the current culture, falling back to 0.5.
        /// </summary>
        public static double HouseScanStatusPoolIntervalInSeconds { get; set; }

        /// <summary>
        /// Falls back to 1.
        /// </summary>
        public static int ScheduledTasksIntervalInSeconds { get; set; }
        /// <summary>
        /// Falls back to 120 when missing or malformed.
        /// </summary>
        public static int UpdateServerGatewayTimeGapIntervalInSeconds { get; set; } // Should be cloase to zero when timing out is not desired

        /// <summary>
        /// Falls back to 60.
        /// </summary>
        public static int CollectIntervalsInSeconds { get; set; }

        public static int MaxLogFileSizeInMegabytes { get; set; }

        public static int CleanOldGatewayRequestsIntervalInSeconds { get; set; }

        /// <summary>
        /// When its key is missing or malformed, the fallback depends on RuntimeMode: 10 for
        /// TouchController and 60 for every other mode.
        /// </summary>
        public static int UpdateControllerStatusIntervalInSeconds { get; set; } // Between updates

        /// <summary>
        /// Both are floats parsed with the current culture, falling back to 5 and 1; fractional
        /// minutes are allowed.
        /// </summary>
        public static float BackToDashboardRefreshIntervalInMinutes { get; set; }
        public static float UserActivityServerNotificationIntervalInMinutes { get; set; }
        public static bool IsOfflineCommunication { get; set; }

        /// <summary>
        /// ServiceActivatorPath falls back to a fixed folder on drive C: when blank;
        /// CommunicatorServiceExeName has no fallback.
        /// </summary>
        public static string ServiceActivatorPath { get; set; }
        public static string CommunicatorServiceExeName { get; set; }

        //SMTP client info       
        public static string SystemFromEmailAddress { get; set; }
        /// <summary>
        /// SMTP settings: SmtpPort falls back to 0 and EnableSSL to false. The sender address,
        /// server name, credentials and AdminBCC are copied as strings and stay null when absent.
        /// </summary>
        public static string SmtpServerName { get; set; }
        public static int SmtpPort { get; set; }
        public static bool EnableSSL { get; set; }
        public static string CredentialUserName { get; set; }
        public static string CredentialPassword { get; set; }
        public static string AdminBCC { get; set; }

        /// <summary>
        /// Falls back to 3.
        /// </summary>
        public static int NumberOfLastDaysOfLogsToKeep { get; set; }

        /// <summary>
        /// Parsed by member name or by numeric text. When parsing fails it becomes the enum's zero
        /// value.
        /// </summary>
        public static Velvono.Interfaces.Models.eHouseType DefaultGatewayType { get; set; }

        /// <summary>
        /// Falls back to 4; a configured zero or negative value is stored as given.
        /// </summary>
        public static int MinimumPasswordLength { get; set; }

        /// <summary>
        /// IsAlarmSystemEnabled is assigned only on a successful parse and otherwise keeps its
        /// earlier value. IsDataCollectEnabled ends up true unless its key parses as false.
        /// </summary>
        public static bool IsAlarmSystemEnabled { get; set; }
        public static bool IsDataCollectEnabled { get; set; }
        public static bool UpgradesAvailableOnlyFromRemovableDrives { get; set; }
        /// <summary>
        /// Falls back to the root of drive D: when blank.
        /// </summary>
        public static string LorviNorPath { get; set; }

        /// <summary>
        /// Typed object, but ReadSettings stores the raw configuration string in it, or null when
        /// the key is absent.
        /// </summary>
        public static object AlarmSystemURL { get; set; }

        public static int RNBLKeepAliveIntervalInSec { get; set; }

        public static bool BypassComPortCheck { get; set; }

        /// <summary>
        /// The six region settings are read only when RuntimeMode is Web. In any other mode
        /// ReadSettings leaves them untouched, so they are null before the first call.
        /// </summary>
        public static string RegionName { get; set; }

        public static string RegionCode { get; set; }

        public static string RegionUrl { get; set; }

        public static string RegionASIAUrl { get; set; }

        public static string RegionUSAUrl { get; set; }

        public static string RegionCHINAUrl { get; set; }

        /// <summary>
        /// The alarm-system names below each fall back to a fixed name when blank; ReadSettings
        /// only stores them.
        /// </summary>
        public static string AlarmSystemGetAlarmSystemNotificationFunctionName { get; set; }

        public static string AlarmSystemGetAlarmSystemNotificationRequestedType { get; set; }

        public static string AlarmSystemGetAlarmSystemNotificationParams { get; set; }

        public static string AlarmSystemSetAlarmSystemNotificationFunctionName { get; set; }

        public static string AlarmSystemSetAlarmSystemNotificationRequestedType { get; set; }

        public static string AlarmSystemSetAlarmSystemNotificationMyDataSet { get; set; }

        public static string AlarmSystemGetAlarmSystemEventsFunctionName { get; set; }

        public static string AlarmSystemGetAlarmSystemHistoryFunctionName { get; set; }

        /// <summary>
        /// Falls back to 200, and TableDataPageSize to 100.
        /// </summary>
        public static int NumberOfRowsToStartTableDataPaging { get; set; }

        public static int TableDataPageSize { get; set; }

        /// <summary>
        /// Fallbacks are 10000 for the interval and 6 for the number of checks.
        /// </summary>
        public static int CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds { get; set; }
        public static int NumberOfTimesToCheckIfCommunicatorServiceIsRunning { get; set; }

        public static int ClearOldLogsIntervalInDays { get; set; }

        /// <summary>
        /// A double parsed with the current culture, falling back to 1.
        /// </summary>
        public static double MaxWaitForHouseScanInMinutes { get; set; }

        public static int MaxComparisonItemsToShow { get; set; }

        public static string LorviNorServerVersionsPath { get; set; }

        /// <summary>
        /// Falls back to 5.
        /// </summary>
        public static int CheckAvailableLorviNorsIntervalInHours { get; set; }

        public static string GetCountryByRemoteIpAddressUrl { get; set; }

        public static int SendEmailAlarmWaitInMilliseconds { get; set; }

        public static string LittleBirdRegisterListenerUrl { get; set; }
        /// <summary>
        /// LocalWepAppPortNumber falls back to 80; the two string settings around it have no
        /// fallback.
        /// </summary>
        public static int LocalWepAppPortNumber { get; set; }
        public static string GlobalFolderAvailbleForWritingFiles { get; set; }
        /// <summary>
        /// The two SignalR watchdog values fall back to 30 and 0.
        /// </summary>
        public static int SignalRConnectionWatchDogIntervalInSeconds { get; set; }
        public static int SignalRConnectionWatchDogForceInitConnectionInSeconds { get; set; }
        public static int CheckGatewayCommunicationStatusIntervalInSeconds { get; set; }
        public static int DelayStartSec { get; set; }
        public static int UpdateGatewayInfoToDBIntervalInSec { get; set; }
        public static bool IsHideLogosAndRegions { get; set; }

        /// <summary>
        /// Add to the end of web projects constructors
        /// </summary>
        public static void ReadSettings()
        {

            // The four temporaries are reused by every TryParse below. TryParse always writes its
            // out variable, setting it to default on failure, so a value parsed for an earlier key
            // never carries into a later one.
            int intTemp;
            bool booTemp;
            float fltTemp;
            double dblTemp;

            // Each numeric block follows one pattern. AppSettings returns null for a missing key,
            // TryParse returns false for null, empty or malformed text, and the else branch stores
            // the fallback. For example, "abc", "4000ms", "4000.5" or a value beyond the int range
            // all give 4000 here.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["DashboardRefreshIntervalInMs"], out intTemp))
            {
                DashboardRefreshIntervalInMs = intTemp;
            } else
            {
                DashboardRefreshIntervalInMs = 4000;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["DashboardRefreshIntervalInMsInStandbyMode"], out intTemp))
            {
                DashboardRefreshIntervalInMsInStandbyMode = intTemp;
            }
            else
            {
                DashboardRefreshIntervalInMsInStandbyMode = 20000;
            }


            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["DashboardRefreshFastIntervalInMs"], out intTemp))
            {
                DashboardRefreshFastIntervalInMs = intTemp;
            }
            else
            {
                DashboardRefreshFastIntervalInMs = 900;
            }

            // Plain string keys are copied as they are, with no trimming and no fallback, so a
            // missing key leaves the property null.
            WebServerURL = System.Web.Configuration.WebConfigurationManager.AppSettings["WebServerURL"];
            LatestWebServerURLSuffix = "Latest";
            LorviNorURL = System.Web.Configuration.WebConfigurationManager.AppSettings["LorviNorURL"];
            LorviNorServiceURL = System.Web.Configuration.WebConfigurationManager.AppSettings["LorviNorServiceURL"];

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForLorviNorWebAppToRespondInSeconds"], out intTemp))
            {
                MaxWaitForLorviNorWebAppToRespondInSeconds = intTemp;
            } else
            {
                MaxWaitForLorviNorWebAppToRespondInSeconds = 10;
            }

            // double.TryParse uses the current culture, so how a value like "0.5" is read depends
            // on that culture's decimal separator. If parsing fails, the value is 0.5.
            if (double.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["LorviNorUpdatingWebAppPoolIntervalInSeconds"], out dblTemp))
            {
                LorviNorUpdatingWebAppPoolIntervalInSeconds = dblTemp;
            }
            else
            {
                LorviNorUpdatingWebAppPoolIntervalInSeconds = 0.5;
            }

            // IsNullOrWhiteSpace treats a missing key, an empty value and a value of only spaces
            // the same way, so all three take the fallback.
            MultiLanguagePath = System.Web.Configuration.WebConfigurationManager.AppSettings["MultiLanguagePath"];

            if (string.IsNullOrWhiteSpace(MultiLanguagePath)) {
                MultiLanguagePath = @"[WebSiteRoot]GeneralResources\MultiLanguage.csv";
            }

            LogDetailsMode = System.Web.Configuration.WebConfigurationManager.AppSettings["LogDetailsMode"];
            LogFileName = System.Web.Configuration.WebConfigurationManager.AppSettings["LogFileName"];

            // bool.TryParse trims surrounding white space and ignores case, but any text other
            // than true or false takes the fallback.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsWriteAllLogToFile"], out booTemp))
            {
                IsWriteAllLogToFile = booTemp;
            } else
            {
                IsWriteAllLogToFile = false;
            }

            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsUsingSimulation"], out booTemp))
            {
                IsUsingSimulation = booTemp;
            }
            else
            {
                IsUsingSimulation = false;
            }

            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsWriteSimulationsFiles"], out booTemp))
            {
                IsWriteSimulationsFiles = booTemp;
            }
            else
            {
                IsWriteSimulationsFiles = false;
            }


            // Assigned without a fallback; null when the key is absent.
            AlarmSystemURL = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemURL"];

            // Each alarm-system name is read first and replaced by its fixed default only when
            // blank. A configured value is kept exactly as written, including any surrounding
            // spaces.
            AlarmSystemGetAlarmSystemNotificationFunctionName = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemGetAlarmSystemNotificationFunctionName"];
            if (string.IsNullOrWhiteSpace(AlarmSystemGetAlarmSystemNotificationFunctionName)) {
                AlarmSystemGetAlarmSystemNotificationFunctionName = "GetAlarmSystemNotification";
            }

            AlarmSystemGetAlarmSystemNotificationRequestedType = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemGetAlarmSystemNotificationRequestedType"];
            if (string.IsNullOrWhiteSpace(AlarmSystemGetAlarmSystemNotificationRequestedType)) {
                AlarmSystemGetAlarmSystemNotificationRequestedType = "RequestedType";
            }

            AlarmSystemGetAlarmSystemNotificationParams = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemGetAlarmSystemNotificationParams"];
            if (string.IsNullOrWhiteSpace(AlarmSystemGetAlarmSystemNotificationParams)) {
                AlarmSystemGetAlarmSystemNotificationParams = "strEncryptedParams";
            }

            AlarmSystemSetAlarmSystemNotificationFunctionName = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemSetAlarmSystemNotificationFunctionName"];
            if (string.IsNullOrWhiteSpace(AlarmSystemSetAlarmSystemNotificationFunctionName)) {
                AlarmSystemSetAlarmSystemNotificationFunctionName = "SetAlarmSystemNotification";
            }

            AlarmSystemSetAlarmSystemNotificationRequestedType = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemSetAlarmSystemNotificationRequestedType"];
            if (string.IsNullOrWhiteSpace(AlarmSystemSetAlarmSystemNotificationRequestedType)) {
                AlarmSystemSetAlarmSystemNotificationRequestedType = "RequestedType";
            }

            AlarmSystemSetAlarmSystemNotificationMyDataSet = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemSetAlarmSystemNotificationMyDataSet"];
            if (string.IsNullOrWhiteSpace(AlarmSystemSetAlarmSystemNotificationMyDataSet)) {
                AlarmSystemSetAlarmSystemNotificationMyDataSet = "MyDataSet";
            }


            AlarmSystemGetAlarmSystemEventsFunctionName = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemGetAlarmSystemEventsFunctionName"];
            if (string.IsNullOrWhiteSpace(AlarmSystemGetAlarmSystemEventsFunctionName)) {
                AlarmSystemGetAlarmSystemEventsFunctionName = "GetEvents";
            }

            AlarmSystemGetAlarmSystemHistoryFunctionName = System.Web.Configuration.WebConfigurationManager.AppSettings["AlarmSystemGetAlarmSystemHistoryFunctionName"];
            if (string.IsNullOrWhiteSpace(AlarmSystemGetAlarmSystemHistoryFunctionName)) {
                AlarmSystemGetAlarmSystemHistoryFunctionName = "GetAlarmHistory";
            }


            SimulationsPath = System.Web.Configuration.WebConfigurationManager.AppSettings["SimulationsPath"];

            UnmachedDataLogFilePath = System.Web.Configuration.WebConfigurationManager.AppSettings["UnmachedDataLogFilePath"];

            // Falls back to false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsCheckUnmachedData"], out booTemp))
            {
                IsCheckUnmachedData = booTemp;
            }
            else
            {
                IsCheckUnmachedData = false;
            }

            // Falls back to 10.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["RNBLKeepAliveIntervalInSec"], out intTemp))
            {
                RNBLKeepAliveIntervalInSec = intTemp;
            }
            else
            {
                RNBLKeepAliveIntervalInSec = 10;
            }

            ComPort = System.Web.Configuration.WebConfigurationManager.AppSettings["ComPort"];
            RNBLWorkingFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["RNBLWorkingFolder"];

            ProtocolInboxFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["ProtocolInboxFolder"];
            ProtocolOutboxFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["ProtocolOutboxFolder"];
            ProtocolErrorFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["ProtocolErrorFolder"];
            ProtocolCompleteFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["ProtocolCompleteFolder"];

            // The checks run only after all four folders have been read, and each one falls back
            // on its own. Configuring one folder leaves the others at their defaults.
            if (string.IsNullOrWhiteSpace(ProtocolInboxFolder))
            {
                ProtocolInboxFolder = @"C:\parserfolder\parserfolder_InBox\";
            }

            if (string.IsNullOrWhiteSpace(ProtocolOutboxFolder))
            {
                ProtocolOutboxFolder = @"C:\parserfolder\parserfolder_OutBox\";
            }

            if (string.IsNullOrWhiteSpace(ProtocolErrorFolder))
            {
                ProtocolErrorFolder = @"C:\parserfolder\parserfolder_Dumped\";
            }

            if (string.IsNullOrWhiteSpace(ProtocolCompleteFolder))
            {
                ProtocolCompleteFolder = @"C:\parserfolder\parserfolder_Complete\";
            }


            GatewayInboxFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayInboxFolder"];
            GatewayOutboxFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayOutboxFolder"];
            GatewayErrorFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayErrorFolder"];
            GatewayCompleteFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayCompleteFolder"];

            if (string.IsNullOrWhiteSpace(GatewayInboxFolder))
            {
                GatewayInboxFolder = @"C:\parserfolder\parserfolder_InBox\";
            }

            if (string.IsNullOrWhiteSpace(GatewayOutboxFolder))
            {
                GatewayOutboxFolder = @"C:\parserfolder\parserfolder_OutBox\";
            }

            if (string.IsNullOrWhiteSpace(GatewayErrorFolder))
            {
                GatewayErrorFolder = @"C:\parserfolder\parserfolder_Dumped\";
            }

            if (string.IsNullOrWhiteSpace(GatewayCompleteFolder))
            {
                GatewayCompleteFolder = @"C:\parserfolder\parserfolder_Complete\";
            }


            // A missing or malformed rate becomes 0.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["Baudrate"], out intTemp))
            {
                Baudrate = intTemp;
            }
            else
            {
                Baudrate = 0;
            }

            // Enum.TryParse overwrites objTemp either way, writing the zero value on failure, so
            // the initial assignment is never what gets stored. Called through the enum type, it
            // is the generic Enum.TryParse: case-sensitive by default and also accepting numeric
            // text.
            DalraZo.Contract.Enums.eRuntimeModes objTemp = DalraZo.Contract.Enums.eRuntimeModes.TouchController;
            // This assignment must stay ahead of the UpdateControllerStatusIntervalInSeconds
            // fallback and the region block, because both branch on RuntimeMode.
            if (DalraZo.Contract.Enums.eRuntimeModes.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["RuntimeMode"], out objTemp))
            {
                RuntimeMode = objTemp;
            }
            else
            {
                RuntimeMode = DalraZo.Contract.Enums.eRuntimeModes.TouchController;
            }

            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsLogCommandData"], out booTemp))
            {
                IsLogCommandData = booTemp;
            }
            else
            {
                IsLogCommandData = false;
            }

            // Falls back to 5.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxNumberOfLogFiles"], out intTemp))
            {
                MaxNumberOfLogFiles = intTemp;
            }
            else
            {
                MaxNumberOfLogFiles = 5;
            }


            // ConnectionString has no fallback and is null when absent.
            ConnectionString = System.Web.Configuration.WebConfigurationManager.AppSettings["ConnectionString"];

            GatewayDBConnectionString = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayDBConnectionString"];

            // 4091.ToString() yields "4091", so the fallback text is the Data Source template with
            // a Max Database Size of 4091 and an unfilled {0}.
            if (string.IsNullOrWhiteSpace(GatewayDBConnectionString))
            {
                GatewayDBConnectionString = "Data Source={0}; Max Database Size=" + 4091.ToString() + @";";
            }


            GatewayDBFolder = System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayDBFolder"];

            // A missing or malformed IsConnectToWeb leaves it true.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsConnectToWeb"], out booTemp))
            {
                IsConnectToWeb = booTemp;
            }
            else
            {
                IsConnectToWeb = true;
            }


            // There is no else branch, so a failed parse keeps the previous IsCentralWeb value
            // instead of resetting it; before the first call that value is false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsCentralWeb"], out booTemp))
            {
                IsCentralWeb = booTemp;
            }           

            // Falls back to false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsShowServerInfo"], out booTemp))
            {
                IsShowServerInfo = booTemp;
            }
            else
            {
                IsShowServerInfo = false;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForControllerToGetReadyInSeconds"], out intTemp))
            {
                MaxWaitForControllerToGetReadyInSeconds = intTemp;
            }
            else
            {
                MaxWaitForControllerToGetReadyInSeconds = 60;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForCommandDataRequestInSeconds"], out intTemp))
            {
                MaxWaitForCommandDataRequestInSeconds = intTemp;
            }
            else
            {
                MaxWaitForCommandDataRequestInSeconds = 60;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForSaveDataRequestInSeconds"], out intTemp))
            {
                MaxWaitForSaveDataRequestInSeconds = intTemp;
            }
            else
            {
                MaxWaitForSaveDataRequestInSeconds = 60;
            }

            // Falls back to 60000.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["TouchScanCheckReloadIntervalMilliseconds"], out intTemp))
            {
                TouchScanCheckReloadIntervalMilliseconds = intTemp;
            }
            else
            {
                TouchScanCheckReloadIntervalMilliseconds = 60000;
            }

            // The fallback of 60 * 24 equals 1440.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["AskForOpenGatewayEditAccountsModalIntervalInMinutes"], out intTemp))
            {
                AskForOpenGatewayEditAccountsModalIntervalInMinutes = intTemp;
            }
            else
            {
                AskForOpenGatewayEditAccountsModalIntervalInMinutes = 60 * 24; // Once a day
            }

            // Falls back to 10.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["ThreadSleepMilliseconds"], out intTemp))
            {
                ThreadSleepMilliseconds = intTemp;
            }
            else
            {
                ThreadSleepMilliseconds = 10;
            }

            // Falls back to 180; the com test wait below falls back to 5.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForGetSiteControllersInfoRequestInSeconds"], out intTemp))
            {
                MaxWaitForGetSiteControllersInfoRequestInSeconds = intTemp;
            }
            else
            {
                MaxWaitForGetSiteControllersInfoRequestInSeconds = 180;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForRunComTestRequestInSeconds"], out intTemp))
            {
                MaxWaitForRunComTestRequestInSeconds = intTemp;
            }
            else
            {
                MaxWaitForRunComTestRequestInSeconds = 5;
            }


            // Falls back to 30, and the gateway response wait to 15.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["GatewayTryToReconnectAfterInSeconds"], out intTemp))
            {
                GatewayTryToReconnectAfterInSeconds = intTemp;
            }
            else
            {
                GatewayTryToReconnectAfterInSeconds = 30;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForGatewayReponseInSeconds"], out intTemp))
            {
                MaxWaitForGatewayReponseInSeconds = intTemp;
            }
            else
            {
                MaxWaitForGatewayReponseInSeconds = 15;
            }

            // Falls back to 30.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UserSessionTimeoutInMinutes"], out intTemp))
            {
                UserSessionTimeoutInMinutes = intTemp;
            }
            else
            {
                UserSessionTimeoutInMinutes = 30;
            }

            // Fixed at 1 on every call; no configuration key is read for it.
            ActiveUnifiedDashboardSyncIntervalInSeconds = 1;

            // The three remaining sync intervals fall back to 300, 3 and 5.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["NotActiveUnifiedDashboardSyncIntervalInSeconds"], out intTemp))
            {
                NotActiveUnifiedDashboardSyncIntervalInSeconds = intTemp;
            }
            else
            {
                NotActiveUnifiedDashboardSyncIntervalInSeconds = 300;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["ActiveHouseDashboardSyncIntervalInSeconds"], out intTemp))
            {
                ActiveHouseDashboardSyncIntervalInSeconds = intTemp;
            }
            else
            {
                ActiveHouseDashboardSyncIntervalInSeconds = 3;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["NotActiveHouseDashboardSyncIntervalInSeconds"], out intTemp))
            {
                NotActiveHouseDashboardSyncIntervalInSeconds = intTemp;
            }
            else
            {
                NotActiveHouseDashboardSyncIntervalInSeconds = 5;
            }

            // Falls back to 64; MaxHousesToSelectForScan below falls back to 32.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxHousesToScanOptions"], out intTemp))
            {
                MaxHousesToScanOptions = intTemp;
            }
            else
            {
                MaxHousesToScanOptions = 64;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxHousesToSelectForScan"], out intTemp))
            {
                MaxHousesToSelectForScan = intTemp;
            }
            else
            {
                MaxHousesToSelectForScan = 32;
            }

            // A double parsed with the current culture, falling back to 0.5.
            if (double.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["HouseScanStatusPoolIntervalInSeconds"], out dblTemp))
            {
                HouseScanStatusPoolIntervalInSeconds = dblTemp;
            }
            else
            {
                HouseScanStatusPoolIntervalInSeconds = 0.5; 
            }

            // Falls back to 120.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UpdateServerGatewayTimeGapIntervalInSeconds"], out intTemp))
            {
                UpdateServerGatewayTimeGapIntervalInSeconds = intTemp;
            }
            else
            {
                UpdateServerGatewayTimeGapIntervalInSeconds = 120;
            }

            // Falls back to 60; ScheduledTasksIntervalInSeconds below falls back to 1.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["CollectIntervalsInSeconds"], out intTemp))
            {
                CollectIntervalsInSeconds = intTemp;
            }
            else
            {
                CollectIntervalsInSeconds = 60;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["ScheduledTasksIntervalInSeconds"], out intTemp))
            {
                ScheduledTasksIntervalInSeconds = intTemp;
            }
            else
            {
                ScheduledTasksIntervalInSeconds = 1;
            }


            // The fallback is whatever C_DefaultMaxLogFileSizeInMegabytes holds at this moment,
            // which is 20 unless it has been changed.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxLogFileSizeInMegabytes"], out intTemp))
            {
                MaxLogFileSizeInMegabytes = intTemp;
            }
            else
            {
                MaxLogFileSizeInMegabytes = C_DefaultMaxLogFileSizeInMegabytes;
            }

            // Falls back to 120.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["CleanOldGatewayRequestsIntervalInSeconds"], out intTemp))
            {
                CleanOldGatewayRequestsIntervalInSeconds = intTemp;
            }
            else
            {
                CleanOldGatewayRequestsIntervalInSeconds = 120;
            }

            // RuntimeMode was assigned earlier in this method, so the fallback follows the
            // configured mode. With no key and RuntimeMode Web the value is 60; with no key and no
            // valid RuntimeMode, the mode is TouchController and the value is 10.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UpdateControllerStatusIntervalInSeconds"], out intTemp))
            {
                UpdateControllerStatusIntervalInSeconds = intTemp;
            }
            else
            {
                if (RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.TouchController)
                {
                    UpdateControllerStatusIntervalInSeconds = 10;
                } else
                {
                    UpdateControllerStatusIntervalInSeconds = 60;
                }
            }


            // float.TryParse with the current culture; the fallback is 5.
            if (float.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["BackToDashboardRefreshIntervalInMinutes"], out fltTemp))
            {
                BackToDashboardRefreshIntervalInMinutes = fltTemp;
            }
            else
            {
                BackToDashboardRefreshIntervalInMinutes = 5; // We refresh the Dashboard after 5 minutes if inactive
            }

            if (float.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UserActivityServerNotificationIntervalInMinutes"], out fltTemp))
            {
                UserActivityServerNotificationIntervalInMinutes = fltTemp;
            }
            else
            {
                UserActivityServerNotificationIntervalInMinutes = 1;  // Long enough that we won't overload server and short enough so when user is on dashboard, the controllers don't go off line
            }

            // Falls back to false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsOfflineCommunication"], out booTemp))
            {
                IsOfflineCommunication = booTemp;
            }
            else
            {
                IsOfflineCommunication = false; 
            }

            // Falls back to a fixed folder on drive C: when blank.
            ServiceActivatorPath = System.Web.Configuration.WebConfigurationManager.AppSettings["ServiceActivatorPath"];
            if (string.IsNullOrWhiteSpace(ServiceActivatorPath))
            {
                ServiceActivatorPath = @"C:\DalraZo.ServiceActivator";
            }

            CommunicatorServiceExeName = System.Web.Configuration.WebConfigurationManager.AppSettings["CommunicatorServiceExeName"];


            SystemFromEmailAddress = System.Web.Configuration.WebConfigurationManager.AppSettings["SystemFromEmailAddress"];
            SmtpServerName = System.Web.Configuration.WebConfigurationManager.AppSettings["SmtpServerName"];

            // A missing or invalid port becomes 0; nothing here substitutes a standard SMTP port.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["SmtpPort"], out intTemp))
            {
                SmtpPort = intTemp;
            }
            else
            {
                SmtpPort = 0;
            }

            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["EnableSSL"], out booTemp))
            {
                EnableSSL = booTemp;
            }
            else
            {
                EnableSSL = false;
            }

            // Copied verbatim; null when absent.
            CredentialUserName = System.Web.Configuration.WebConfigurationManager.AppSettings["CredentialUserName"];
            CredentialPassword = System.Web.Configuration.WebConfigurationManager.AppSettings["CredentialPassword"];

            AdminBCC = System.Web.Configuration.WebConfigurationManager.AppSettings["AdminBCC"];

            // Falls back to 3.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["NumberOfLastDaysOfLogsToKeep"], out intTemp))
            {
                NumberOfLastDaysOfLogsToKeep = intTemp;
            }
            else
            {
                NumberOfLastDaysOfLogsToKeep = 3; 
            }


            // On failure Enum.TryParse already sets houseTemp to the zero value, so the else
            // branch stores that same value.
            Velvono.Interfaces.Models.eHouseType houseTemp = default(Velvono.Interfaces.Models.eHouseType);
            if (Velvono.Interfaces.Models.eHouseType.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["DefaultGatewayType"], out houseTemp))
            {
                DefaultGatewayType = houseTemp;
            }
            else
            {
                DefaultGatewayType = default(Velvono.Interfaces.Models.eHouseType);
            }

            // Falls back to a fixed address when blank.
            UrlToCheckInternetConncetion = System.Web.Configuration.WebConfigurationManager.AppSettings["UrlToCheckInternetConncetion"];
            if (string.IsNullOrWhiteSpace(UrlToCheckInternetConncetion))
            {
                UrlToCheckInternetConncetion = "http://www.yahoo.com"; 
            }


            // Falls back to 4.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MinimumPasswordLength"], out intTemp))
            {
                MinimumPasswordLength = intTemp;
            }
            else
            {
                MinimumPasswordLength = 4; 
            }

            // Assigned only on a successful parse, with no fallback, so a missing key keeps the
            // earlier value.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsAlarmSystemEnabled"], out booTemp))
            {
                IsAlarmSystemEnabled = booTemp;
            }


            // Preset to true before parsing, so a missing or malformed value leaves it true; only
            // a valid false turns it off.
            IsDataCollectEnabled = true;
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsDataCollectEnabled"], out booTemp))
            {
                IsDataCollectEnabled = booTemp;
            }


            // Falls back to true.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UpgradesAvailableOnlyFromRemovableDrives"], out booTemp))
            {
                UpgradesAvailableOnlyFromRemovableDrives = booTemp;
            }
            else
            {
                UpgradesAvailableOnlyFromRemovableDrives = true;
            }

            // Falls back to D:\ when blank.
            LorviNorPath = System.Web.Configuration.WebConfigurationManager.AppSettings["LorviNorPath"];
            if (string.IsNullOrWhiteSpace(LorviNorPath))
            {
                LorviNorPath = @"D:\";
            }


            // Falls back to false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["BypassComPortCheck"], out booTemp))
            {
                BypassComPortCheck = booTemp;
            }
            else
            {
                BypassComPortCheck = false; 
            }

            // The region keys are read only in Web mode; other modes skip the whole block.
            if (RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Web)
            {
                RegionName = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionName"];
                RegionCode = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionCode"];
                RegionASIAUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionASIAUrl"];
                RegionUSAUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionUSAUrl"];
                RegionCHINAUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionCHINAUrl"];
                RegionUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["RegionUrl"];

                // Only a missing China key, which arrives as null, borrows the Asia URL. An empty
                // China value stays an empty string and does not fall back.
                if (RegionCHINAUrl == null && RegionASIAUrl != null)
                {
                    RegionCHINAUrl = RegionASIAUrl;
                }
            }

            // Falls back to 200, and the page size below to 100.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["NumberOfRowsToStartTableDataPaging"], out intTemp))
            {
                NumberOfRowsToStartTableDataPaging = intTemp;
            }
            else
            {
                NumberOfRowsToStartTableDataPaging = 200; 
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["TableDataPageSize"], out intTemp))
            {
                TableDataPageSize = intTemp;
            }
            else
            {
                TableDataPageSize = 100; 
            }

            // Falls back to 10000, and the number of checks below to 6.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds"], out intTemp))
            {
                CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds = intTemp;
            }
            else
            {
                CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds = 10000; 
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["NumberOfTimesToCheckIfCommunicatorServiceIsRunning"], out intTemp))
            {
                NumberOfTimesToCheckIfCommunicatorServiceIsRunning = intTemp;
            }
            else
            {
                NumberOfTimesToCheckIfCommunicatorServiceIsRunning = 6; 
            }

            // Falls back to 2.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["ClearOldLogsIntervalInDays"], out intTemp))
            {
                ClearOldLogsIntervalInDays = intTemp;
            }
            else
            {
                ClearOldLogsIntervalInDays = 2; 
            }

            // A double parsed with the current culture, falling back to 1.
            if (double.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxWaitForHouseScanInMinutes"], out dblTemp))
            {
                MaxWaitForHouseScanInMinutes = dblTemp;
            }
            else
            {
                MaxWaitForHouseScanInMinutes = 1;
            }

            // Falls back to 40.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["MaxComparisonItemsToShow"], out intTemp))
            {
                MaxComparisonItemsToShow = intTemp;
            }
            else
            {
                MaxComparisonItemsToShow = 40; 
            }

            // Falls back to a fixed folder on drive C: when blank.
            LorviNorServerVersionsPath = System.Web.Configuration.WebConfigurationManager.AppSettings["LorviNorServerVersionsPath"];
            if (string.IsNullOrWhiteSpace(LorviNorServerVersionsPath))
            {
                LorviNorServerVersionsPath = @"C:\LorviNorVersions";
            }


            // Falls back to 5.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["CheckAvailableLorviNorsIntervalInHours"], out intTemp))
            {
                CheckAvailableLorviNorsIntervalInHours = intTemp;
            }
            else
            {
                CheckAvailableLorviNorsIntervalInHours = 5; 
            }


            // Falls back to a fixed lookup URL when blank; the stored text is used exactly as
            // written.
            GetCountryByRemoteIpAddressUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["GetCountryByRemoteIpAddressUrl"];
            if (string.IsNullOrWhiteSpace(GetCountryByRemoteIpAddressUrl))
            {
                GetCountryByRemoteIpAddressUrl = "http://api.ipstack.com/check?access_key=YOUR_IPSTACK_ACCESS_KEY";
            }


            // Falls back to 500.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["SendEmailAlarmWaitInMilliseconds"], out intTemp))
            {
                SendEmailAlarmWaitInMilliseconds = intTemp;
            }
            else
            {
                SendEmailAlarmWaitInMilliseconds = 500;
            }

            // Neither setting has a fallback; both are null when absent.
            LittleBirdRegisterListenerUrl = System.Web.Configuration.WebConfigurationManager.AppSettings["LittleBirdRegisterListenerUrl"];
            GlobalFolderAvailbleForWritingFiles = System.Web.Configuration.WebConfigurationManager.AppSettings["GlobalFolderAvailbleForWritingFiles"];

            // Falls back to 80.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["LocalWepAppPortNumber"], out intTemp))
            {
                LocalWepAppPortNumber = intTemp;
            }
            else
            {
                LocalWepAppPortNumber = 80;
            }

            // Falls back to 30, and the force-init value below to 0.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["SignalRConnectionWatchDogIntervalInSeconds"], out intTemp))
            {
                SignalRConnectionWatchDogIntervalInSeconds = intTemp;
            }
            else
            {
                SignalRConnectionWatchDogIntervalInSeconds = 30;
            }

            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["SignalRConnectionWatchDogForceInitConnectionInSeconds"], out intTemp))
            {
                SignalRConnectionWatchDogForceInitConnectionInSeconds = intTemp;
            }
            else
            {
                SignalRConnectionWatchDogForceInitConnectionInSeconds = 0;
            }

            // Falls back to 30.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["CheckGatewayCommunicationStatusIntervalInSeconds"], out intTemp))
            {
                CheckGatewayCommunicationStatusIntervalInSeconds = intTemp;
            }
            else
            {
                CheckGatewayCommunicationStatusIntervalInSeconds = 30;
            }

            // Falls back to 0.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["DelayStartSec"], out intTemp))
            {
                DelayStartSec = intTemp;
            }
            else
            {
                DelayStartSec = 0;
            }

            // Falls back to 60.
            if (int.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["UpdateGatewayInfoToDBIntervalInSec"], out intTemp))
            {
                UpdateGatewayInfoToDBIntervalInSec = intTemp;
            }
            else
            {
                UpdateGatewayInfoToDBIntervalInSec = 60;
            }

            // Falls back to false.
            if (bool.TryParse(System.Web.Configuration.WebConfigurationManager.AppSettings["IsHideLogosAndRegions"], out booTemp))
            {
                IsHideLogosAndRegions = booTemp;
            }
            else
            {
                IsHideLogosAndRegions = false;
            }

        }

        public static string GetLatestVersionWebServerUrl(string prmBaseUrl, string prmPath = null)
        {
            // A null prmBaseUrl throws NullReferenceException at the Split call below.
            string strRes = prmBaseUrl;

            // Splitting on '/' puts the scheme, an empty string and host:port in the first three
            // items, so more than three items means a path follows. A base without a scheme, such
            // as srv/app, gives only two items and is kept whole.
            string[] strItems = strRes.Split('/');
            if (strItems.Length > 3)
            {

                // Take(3) keeps only scheme and host and drops every path segment. The empty
                // second item restores the double slash when the parts are rejoined.
                strRes = string.Join("/", strItems.Take(3));

            }

            if (!strRes.EndsWith("/"))
            {
                strRes += "/";
            }

            // This is a case-insensitive substring search over the whole URL, so a host name
            // containing "latest" also stops the suffix being added.
            if (!strRes.ToLower().Contains(LatestWebServerURLSuffix.ToLower()))
            {
                strRes += LatestWebServerURLSuffix + "/";
            }

            // prmPath is appended as given: null or blank paths are skipped, and a path starting
            // with '/' leaves a double slash.
            if (!string.IsNullOrWhiteSpace(prmPath))
            {
                strRes += prmPath;
            }

            return strRes;
        }

        public static string ParseUrl(string prmBaseUrl, string prmPath = null)
        {
            string strRes = prmBaseUrl;

            if (!strRes.EndsWith("/"))
            {
                strRes += "/";
            }

            if (!string.IsNullOrWhiteSpace(prmPath))
            {
                strRes += prmPath;
            }

            return strRes;
        }

    }
}
#endregion
