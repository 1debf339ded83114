/*
 * Reads settings from the application's appSettings through ConfigurationManager on every property
 * access and builds file paths from them. Parser paths hang off the ParserFolder setting. Metadata
 * and MDT paths hang off folders under the assembly's own directory, fixed once in the
 * constructor. Numeric and boolean helpers fall back to defaults when a key is missing or
 * unparsable, and each helper has its own default.
 */
using Element.Common.Interfaces;
using System;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;

namespace Element.Net.Services
{
    public class ConfigurationService : IConfigurationService
    {
        const string ParserFolder = "ParserFolder";
        const string LogFile_Path = "LogFilePath";

        /// <summary>
        /// These stay null when the assembly directory cannot be derived.
        /// </summary>
        readonly string _DataFolder;
        readonly string _DataMTDFolder;

        #region --- Property Paths  ---

        /// <summary>
        /// ParserFolder "C:\p" gives "C:\p\parserfolder_InBox". A missing setting gives the
        /// relative path "parserfolder_InBox".
        /// </summary>
        public string ParserInboxPath { get { return Path.Combine(GetValue(ParserFolder), "parserfolder_InBox"); } }

        public string ParserOutBoxPath { get { return Path.Combine(GetValue(ParserFolder), "parserfolder_OutBox"); } }

        public string ParserCompletePath { get { return Path.Combine(GetValue(ParserFolder), "parserfolder_Complete"); } }

        public string ParserDumptedPath { get { return Path.Combine(GetValue(ParserFolder), "parserfolder_Dumped"); } }

        public string LogFilePath { get { return GetValue(LogFile_Path); } }

        /// <summary>
        /// Lists files, not folders, whose names start with "_T", and the folder is read again on
        /// every access.
        /// </summary>
        public string[] MetaDataDirs => GetMDTPaths();

        public string ElementDynamicLists { get { return Path.Combine(_DataFolder, "ELEMENT_DynamicLists.txt"); } }

        public string ElementMenuList { get { return Path.Combine(_DataFolder, "ELEMENT_MenuList.txt"); } }

        public string ElementMenuPageElements { get { return Path.Combine(_DataFolder, "ELEMENT_MenuPageElements.txt"); } }

        public string ElementTablesGridsMetadata { get { return Path.Combine(_DataFolder, "ELEMENT_TablesGridsMetadata.txt"); } }

        public string ElementMDTFields { get { return Path.Combine(_DataFolder, "ElementMDTFields.xml"); } }

        public string SGPGDynamicLists { get { return Path.Combine(_DataFolder, "SGPG_DynamicLists.txt"); } }

        public string SGPGMenuList { get { return Path.Combine(_DataFolder, "SGPG_MenuList.txt"); } }

        public string SGPGMenuPageElements { get { return Path.Combine(_DataFolder, "SGPG_MenuPageElements.txt"); } }

        public string SGPGTablesGridsMetadata { get { return Path.Combine(_DataFolder, "SGPG_TablesGridsMetadata.txt"); } }

        public string SGPGMDTFields { get { return Path.Combine(_DataFolder, "SGPGMDTFields.xml"); } }

        public string RequestPrefixx { get { return "MATRIX_"; } } 

        #endregion

        /// <summary>
        /// False when the key is missing or not a valid boolean.
        /// </summary>
        public bool CanLoadFromCache { get { return GetBoolValue("CanLoadFromCache"); } }
        public bool CanCheckConnectionStatus { get {  return GetBoolValue("CanCheckConnectionStatus"); } }

        /// <summary>
        /// A missing or unparsable value gives 0, because TryParse sets its output to 0 on failure.
        /// </summary>
        public uint DashboardCacheRefreshIntervalLow { get { return GetUintValue("DashboardCacheRefreshIntervalLow"); } }
        public uint DashboardCacheRefreshIntervalMedium { get { return GetUintValue("DashboardCacheRefreshIntervalMedium"); } }
        public uint DashboardCacheRefreshIntervalHigh { get { return GetUintValue("DashboardCacheRefreshIntervalHigh"); } }
       
        public uint RnblQueueTimeout { get { return GetUintValue("RnblQueueTimeout"); } }
        public uint MaxRequestPack { get { return GetUintValue("MaxRequestPack"); } }

        public uint DashboardCacheShortTimeout { get => GetUintValue("DashboardCacheShortTimeout"); }
        /// <summary>
        /// Falls back to 3 retries, and ConnectionStatusInterval falls back to 30000, when the
        /// value is missing or invalid.
        /// </summary>
        public uint TableRequestRetry { get => GetTableRequestRetry("TableRequestRetry");  }

        public uint DashboardCacheLongTimeout { get { return GetUintValue("DashboardCacheLongTimeout"); } }

        /// <summary>
        /// The default "120000" applies only to a missing key; a present but invalid value gives 0.
        /// </summary>
        public uint BackgroundScanIntervalms { get { return GetUintValue("BackgroundScanIntervalms", "120000"); } }

        public uint ConnectionStatusInterval { get => GetConnectionStatusInterval("ConnectionStatusInterval"); }

        // The lowest NET version a controller must have; seconds between two background reads of the open menu;
        // the active-alarms menu (-1: none); the house and table shown first after a scan.
        public int MinNetVersion { get { return GetIntValue("MinNetVersion", 0); } }
        public int BackgroundTimer { get { return GetIntValue("BackgroundTimer", 34); } }
        public int AlarmMenuID { get { return GetIntValue("AlarmMenuID", -1); } }
        public int HouseNumDefault { get { return GetIntValue("HouseNumDefault", 1); } }
        public string TableDefault { get { return GetValue("TableDefault", "DashBoard"); } }

        /// <summary>
        /// Missing or invalid text gives defaultval, so "abc" for AlarmMenuID gives -1.
        /// </summary>
        int GetIntValue(string key, int defaultval)
        {
            int value;
            return int.TryParse(GetValue(key), out value) ? value : defaultval;
        }

        bool GetBoolValue(string key)
        {
            bool value;
            bool.TryParse(GetValue(key), out value);
            return value;
        }


        /// <summary>
        /// The default string is parsed too, so an empty default or a negative value such as "-5"
        /// gives 0.
        /// </summary>
        uint GetUintValue(string key, string defaultval = "")
        {
            uint value;
            uint.TryParse(GetValue(key, defaultval), out value);
            return value;
        }

        uint GetConnectionStatusInterval(string key)
        {
            if (uint.TryParse(GetValue(key), out uint value))
            {
                return value;
            }
            return 30000;
        }


        uint GetTableRequestRetry(string key)
        {
            if (uint.TryParse(GetValue(key), out uint value))
            {
                return value;
            }
            return 3;
        }


        /// <summary>
        /// A key with an empty value returns "", not the default. The default applies only to an
        /// absent key or to a configuration that fails to load.
        /// </summary>
        string GetValue(string key, string defaultval = "")
        {
            try
            {
                NameValueCollection appSettings = ConfigurationManager.AppSettings;
                return appSettings[key] ?? defaultval;
            }
            catch (ConfigurationErrorsException)
            {
                return defaultval;
            }
        }

        /// <summary>
        /// A missing folder raises a DirectoryNotFoundException, an IOException, so callers get one
        /// empty string rather than an empty array.
        /// </summary>
        string[] GetMDTPaths()
        {
            try
            {
                return Directory.GetFiles(_DataMTDFolder, "_T*");
            }
            catch (IOException)
            {
                return new[] { "" };
            }
        }

        /// <summary>
        /// CodeBase is a file URI, so it goes through Uri.LocalPath before the directory part is
        /// taken.
        /// </summary>
        public ConfigurationService()
        {
            string codeBase = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase;
            Uri uri = new Uri(codeBase);
            var directory = Path.GetDirectoryName(uri.LocalPath);
            if (directory != null)
            {
                _DataFolder = Path.Combine(directory, "Data\\Setting\\Metadata");
                _DataMTDFolder = Path.Combine(directory, "Data\\MDT");
            }
        }
    }
}
