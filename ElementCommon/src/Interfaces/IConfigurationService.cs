/*
 * Read-only settings contract: parser folder paths, metadata file locations, request and cache
 * timing, connection checks and default house, table and menu values. Implementations supply the
 * values; consumers only read them.
 */
namespace Element.Common.Interfaces
{
    public interface IConfigurationService
    {
        string ParserInboxPath { get; }
        string ParserOutBoxPath { get; }
        string ParserCompletePath { get; }
        string ParserDumptedPath { get; }
        string[] MetaDataDirs { get; }
        string LogFilePath { get; }
        string ElementDynamicLists { get; }
        string ElementMenuList { get; }
        string ElementMenuPageElements { get; }
        string ElementTablesGridsMetadata { get; }
        string ElementMDTFields { get; }

        /// <summary>
        /// A second set of five metadata locations, parallel one for one to the Element set above.
        /// </summary>
        string SGPGDynamicLists { get; }
        string SGPGMenuList { get; }
        string SGPGMenuPageElements { get; }
        string SGPGTablesGridsMetadata { get; }
        string SGPGMDTFields { get; }

        string RequestPrefixx { get; }

        bool CanLoadFromCache { get; }
        /// <summary>
        /// Timing and count settings are uint, so they cannot be negative; zero is not excluded by
        /// the type.
        /// </summary>
        uint DashboardCacheRefreshIntervalLow { get; }
        uint DashboardCacheRefreshIntervalMedium { get; }
        uint DashboardCacheRefreshIntervalHigh { get; }
        uint RnblQueueTimeout { get; }
        uint MaxRequestPack { get; }
        uint DashboardCacheShortTimeout { get; }
        uint DashboardCacheLongTimeout { get; }
        uint TableRequestRetry { get; }

        uint ConnectionStatusInterval{get;}
        bool CanCheckConnectionStatus { get; }

		uint BackgroundScanIntervalms  { get; }

        int MinNetVersion { get; }
        int BackgroundTimer { get; }
        int AlarmMenuID { get; }
        int HouseNumDefault { get; }
        string TableDefault { get; }

    }
}
