/*
 * Holds the application's configuration as plain settable properties with no logic or initial
 * values, so anything left unset stays false, zero or null. The settings cover simulation,
 * dashboard refresh timing, the gateway serial link and exchange folders, database connections,
 * wait limits, logging and outgoing mail.
 */
namespace RNBLNext.Interface.Models
{
    public class AppSettings
    {
        public bool IsUsingSimulation { get; set; }
        public bool AnalyticsIsWriteSimulationsFiles { get; set; }
        public string SimulationsPath { get; set; }
        public bool IsCheckUnmachedData { get; set; }
        public string UnmachedDataLogFilePath { get; set; }
        /// <summary>
        /// Units follow each name's suffix: milliseconds here, and seconds or minutes for the
        /// intervals and waits further down.
        /// </summary>
        public int DashboardRefreshIntervalInMs { get; set; }
        public int DashboardRefreshIntervalInMsInStandbyMode { get; set; }
        public int BackToDashboardRefreshIntervalInMinutes { get; set; }
        public bool IsConnectToWeb { get; set; } 
        public string WebServerURL { get; set; }
        public int MaxHousesToScan { get; set; }
        public int MaxHousesToScanOptions { get; set; }
        /// <summary>
        /// Baudrate and ComPort describe the serial link, and GatewayType is kept as a plain int
        /// code.
        /// </summary>
        public int Baudrate { get; set; }
        public string ComPort { get; set; }
        public int GatewayType { get; set; }
        public bool IsOfflineCommunication { get; set; }
        public string RNBLWorkingFolder { get; set; }
        /// <summary>
        /// The inbox, outbox and error folders are separate paths, each set on its own rather than
        /// derived from RNBLWorkingFolder.
        /// </summary>
        public string ProtocolInboxFolder { get; set; }
        public string ProtocolOutboxFolder { get; set; }
        public string ProtocolErrorFolder { get; set; }
        public string GatewayCommExePath { get; set; }
        public string ParserUIExePath { get; set; }
        public string ConnectionString { get; set; }
        public string GatewayDBConnectionString { get; set; }
        public string GatewayDBFolder { get; set; }
        public string DemoGatewayName { get; set; }
        public int UserSessionTimeoutInMinutes { get; set; }
        public int UserActivityServerNotificationIntervalInMinutes { get; set; }
        public int ActiveUnifiedDashboardSyncIntervalInSeconds { get; set; }
        /// <summary>
        /// The controller and request wait limits are whole seconds, while ThreadSleepMilliseconds,
        /// which sits among them, is in milliseconds.
        /// </summary>
        public int MaxWaitForControllerToGetReadyInSeconds { get; set; }
        public int MaxWaitForCommandDataRequestInSeconds { get; set; }
        public int MaxWaitForSaveDataRequestInSeconds { get; set; }
        public int ThreadSleepMilliseconds { get; set; }
        public int MaxWaitForGetSiteControllersInfoRequestInSeconds { get; set; }
        public int GatewayTryToReconnectAfterInSeconds { get; set; }
        public int MaxWaitForGatewayReponseInSeconds { get; set; }
        public string MultiLanguagePath { get; set; }
        public string LogDetailsMode { get; set; }
        public string LogFileName { get; set; }
        /// <summary>
        /// These three flags are strings rather than bools, unlike the switches above.
        /// </summary>
        public string IsLogCommandData { get; set; }
        public string IsWriteAllLogToFile { get; set; }
        public string IsShowServerInfo { get; set; }
        public string ServiceActivatorPath { get; set; }

        /// <summary>
        /// In the mail settings SmtpPort is an int, EnableSSL is text, and the credentials are
        /// plain strings.
        /// </summary>
        public string SmtpServerName { get; set; }
        public int SmtpPort { get; set; }
        public string EnableSSL { get; set; }
        public string CredentialUserName { get; set; }
        public string CredentialPassword { get; set; }
        public string SystemFromEmailAddress { get; set; }
        public string AdminBcc { get; set; }
        public string LorviNorURL { get; set; }
        public string LorviNorPath { get; set; }
        public string UrlToCheckInternetConncetion { get; set; }
        public string ProductTypeID { get; set; }        

    }
}
