/*
 * Sets up application-wide state when the web application starts and sends unhandled errors to a
 * shared log. Application_Start calls clsGlobals.Init. Init loads settings, copies the retry
 * settings into the file-system helpers and creates the log manager. It then builds the
 * multi-language manager, hands it to the API layer and derives AppVersion from the current
 * version info. Request handlers and the error hooks read the static properties set there, so Init
 * must run before any of them. SetUpgradeDeviceType fills in a device type for an upgrade that has
 * none.
 */
using System;
using System.Web;
using System.Web.SessionState;
using LorviNor.WebSite.BL;
using LorviNor.Contract;

namespace LorviNor.WebSite
{
    public class clsGlobals
    {
        #region Constants

        public const string C_ServiceActivatorAppName = "DalraZo.ServiceActivator";
        public const string C_UpgradeHistoryFilename = "VersionHistory.json";

        #endregion

        #region Properties

        /// <summary>
        /// Stays null if version info is unavailable or if Init's try block throws before this is
        /// assigned.
        /// </summary>
        public static string AppVersion { get; set; }

        public static Helpers.MultiLnaguages.clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }

        public static clsMngIns_Log LogManagerObj { get; set; }

        #endregion

        #region Public Functions

        /// <summary>
        /// Initialize Global BL Class. Needs to be manually called only once.
        /// </summary>
        public static void Init()
        {
            // Settings are read first because every value below comes from them, including the log
            // file name.
            clsMngStat_AppSettings.ReadSettings();
            clsMngStat_FileSystemHelpers.AcionMaxRetryTimes = clsMngStat_AppSettings.AcionMaxRetryTimes;
            clsMngStat_FileSystemHelpers.AcionRetryWaitTimeInSeconds = clsMngStat_AppSettings.AcionRetryWaitTimeInSeconds;

            // The file name is set on the class before the log instance is created and
            // initialized.
            clsMngIns_Log.LogFileName = clsMngStat_AppSettings.LogFileName;
            // Created outside the try block so the catch below can log through it.
            LogManagerObj = new clsMngIns_Log();
            LogManagerObj.Init();

            // Failures in this block are logged, not rethrown, so the application still starts,
            // possibly with MultiLanguageManagerObj or AppVersion left unset.
            try
            {
                MultiLanguageManagerObj = new Helpers.MultiLnaguages.clsHelperMngIng_MultiLanguage(clsMngStat_AppSettings.MultiLanguagePath, "ENGLISH");
                // The API layer receives this same manager instance before its API object is
                // initialized.
                clsLorviNorAPI.MultiLanguageManagerObj = MultiLanguageManagerObj;
                clsMngStat_LorviNorAPI.InitLorviNorAPIObject();

                if (LorviNor.clsGlobals.CurrentLorviNorObj != null && LorviNor.clsGlobals.CurrentLorviNorObj.CurrentLorviNorVersionInfoObj != null)
                {
                    AppVersion = LorviNor.clsGlobals.CurrentLorviNorObj.CurrentLorviNorVersionInfoObj.Version.ToString();
                    if (AppVersion == "0.0.0.0" && LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo != null)
                    {
                        AppVersion = LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo.LorviNorWebAppVersion;
                    }
                }
            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "clsGlobals.Init");
            }
        }

        /// <summary>
        /// Only changes an upgrade whose DeviceTypeID is 0 and keeps any nonzero value. Critical
        /// upgrades, and those whose path ends in "_99.upd", get 99, and all others get 1. For
        /// example, a non-critical upgrade at "pkg_99.upd" becomes 99, while one at "pkg.upd"
        /// becomes 1.
        /// </summary>
        public static void SetUpgradeDeviceType(Classes.clsAvailableUpdate prmSelectedUpgrade)
        {
            if (prmSelectedUpgrade.DeviceTypeID == 0)
            {
                if (prmSelectedUpgrade.IsCritical || (!String.IsNullOrWhiteSpace(prmSelectedUpgrade.FullFilePath) && prmSelectedUpgrade.FullFilePath.EndsWith("_99.upd")))
                {
                    prmSelectedUpgrade.DeviceTypeID = 99;
                }
                else
                {
                    prmSelectedUpgrade.DeviceTypeID = 1;
                }
            }
        }
        #endregion
    }

    public class Global : HttpApplication
    {

        #region Events

        protected void Application_Start(object sender, EventArgs e)
        {
            clsGlobals.Init();
            // The handler is attached after Init, so LogManagerObj already exists when it runs.
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
        }

        void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            var ex = e.ExceptionObject as Exception;
            if (ex != null)
            {
                // When an inner exception exists, only that inner exception is logged, not the
                // wrapper.
                if (ex.InnerException != null)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex.InnerException, "");
                    return;
                }
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "");
            }
        }

        protected void Session_Start(object sender, EventArgs e)
        {

        }

        protected void Application_BeginRequest(object sender, EventArgs e)
        {

        }

        protected void Application_AuthenticateRequest(object sender, EventArgs e)
        {

        }

        protected void Application_Error(object sender, EventArgs e)
        {
            // Logs the last server error recorded for the current request.
            clsGlobals.LogManagerObj.AddExceptionMessageToLog(HttpContext.Current.Server.GetLastError(), "");
        }

        protected void Session_End(object sender, EventArgs e)
        {

        }

        protected void Application_End(object sender, EventArgs e)
        {

        }

        #endregion



    }
}
