using System;
using System.Linq;
using System.Web.Configuration;
using System.Configuration;
using LorviNor.Contract;

namespace LorviNor.WebSite.BL
{
    /// <summary>
    /// Hold all the application settings read from the web.config
    /// </summary>
    public class clsMngStat_AppSettings
    {
        public static string LogFileName { get; set; }

        /// <summary>
        /// Error no Error Details Minimal  OnlMinimalErr  Detailed
        /// </summary>
        public static string LogDetailsMode { get; set; }

        public static string ProdPath { get; set; }
        public static string UpgradePath { get; set; }

        public static bool UpgradesAvailableOnlyFromRemovableDrives { get; set; }

        public static bool IsShowFormBorder { get; set; }

        /// <summary>
        /// RuntimeMode can be RuntimeMode="Gateway" Or RuntimeMode="Web" but not application
        /// </summary>
        public static Contract.Enums.eProductType ProductType { get; set; }

        public static string MainAppUrl { get; set; }

        public static string MultiLanguagePath { get; set; }

        /// <summary>
        /// Url to the web server where the LorviNor packages are located
        /// </summary>
        public static string WebServerURL { get; set; }

        /// <summary>
        /// Suffix for web server URL's that contain the Latest versions,
        /// For example: If the specific version URL is: http://192.168.0.200/LorviNor/13.1.1.33, 
        ///              the Latest version URL is: http://192.168.0.200/LorviNor/13.1.1.33/Latest
        /// </summary>
        public static string LatestWebServerURLSuffix { get; set; }

        /// <summary>
        ///  Maximum number for retry times to reconnect system action handler
        /// </summary>
        public static int AcionMaxRetryTimes { get; set; }

        /// <summary>
        /// Time of waiting between retry to reconneact system action handler
        /// </summary>
        public static int AcionRetryWaitTimeInSeconds { get; set; }

        public static bool IsAlarmSystemEnabled { get; set; }

        /// <summary>
        /// Controls how is the Polling for the Upgrade firmware Executable Done, in milliseconds
        /// </summary>
        public static int FirmwareUpdateStatusPollingInMs { get; set; }

        public static bool IsHideLogosAndRegions { get; set; }

        /// <summary>
        /// Read web.config parameters of our app
        /// </summary>
        public static void ReadSettings()
        {
            bool boolTemp;
            int intTemp;

            LogFileName = WebConfigurationManager.AppSettings["LogFileName"];
            LogDetailsMode = WebConfigurationManager.AppSettings["LogDetailsMode"];
            ProdPath = ConfigurationManager.AppSettings["ProdPath"];
            UpgradePath = ConfigurationManager.AppSettings["UpgradePath"];

            if (bool.TryParse(WebConfigurationManager.AppSettings["UpgradesAvailableOnlyFromRemovableDrives"], out boolTemp))
            {
                UpgradesAvailableOnlyFromRemovableDrives = boolTemp;
            }
            else
            {
                UpgradesAvailableOnlyFromRemovableDrives = true;
            }

            Contract.Enums.eProductType tempProductType;
            if (Enum.TryParse<Contract.Enums.eProductType>(WebConfigurationManager.AppSettings["ProductType"], out tempProductType))
                ProductType = tempProductType;
            else
                ProductType = Contract.Enums.eProductType.TP4NS;

            MainAppUrl = WebConfigurationManager.AppSettings["MainAppUrl"];
            if (string.IsNullOrWhiteSpace(MainAppUrl))
            {
                if (ProductType == Contract.Enums.eProductType.TP4NS)
                    MainAppUrl = "http://localhost/Main.html";
                else
                    MainAppUrl = "http://localhost/velvonoWebApp/Main.html";
            }

            MultiLanguagePath = @"[WebSiteRoot]GeneralResources\MultiLanguage.csv";
            if (!System.IO.File.Exists(MultiLanguagePath))
            {
                MultiLanguagePath = WebConfigurationManager.AppSettings["MultiLanguagePath"];
                if (string.IsNullOrWhiteSpace(MultiLanguagePath))
                {
                    MultiLanguagePath = @"[WebSiteRoot]GeneralResources\MultiLanguage.csv";
                }
            }

            LatestWebServerURLSuffix = "Latest";
            WebServerURL = WebConfigurationManager.AppSettings["WebServerURL"];

            if (bool.TryParse(WebConfigurationManager.AppSettings["IsAlarmSystemEnabled"], out boolTemp))
                IsAlarmSystemEnabled = boolTemp;

            //Check if we there is an app with the same name
            System.IO.FileInfo fiAppWebConfig = new System.IO.FileInfo(@"C:\WebApps\DalraZo.WebSite\Web.config");
            if (fiAppWebConfig.Exists)
            {
                System.Web.Configuration.VirtualDirectoryMapping vMapping = new System.Web.Configuration.VirtualDirectoryMapping(fiAppWebConfig.DirectoryName, true, fiAppWebConfig.Name);
                System.Configuration.Configuration webConfig = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(new System.Web.Configuration.WebConfigurationFileMap() { VirtualDirectories = { { "/", vMapping } } }, "/", "website");
                if (webConfig != null && webConfig.AppSettings != null && webConfig.AppSettings.Settings != null)
                {

                    if (string.IsNullOrWhiteSpace(WebServerURL))
                    {
                        if (webConfig.AppSettings.Settings.AllKeys.Any(key => key == "WebServerURL"))
                        {
                            WebServerURL = webConfig.AppSettings.Settings["WebServerURL"].Value;
                        }
                    }

                    if (ProductType == Contract.Enums.eProductType.Unknown && webConfig.AppSettings.Settings.AllKeys.Any(key => key == "RuntimeMode"))
                    {
                        switch (webConfig.AppSettings.Settings["RuntimeMode"].Value)
                        {
                            case "Web":
                                ProductType = Contract.Enums.eProductType.TP5;
                                break;
                            case "Gateway":
                                ProductType = Contract.Enums.eProductType.TP4Gateway;
                                break;
                            default:
                                ProductType = Contract.Enums.eProductType.TP4NS;
                                break;
                        }
                    }

                    if (webConfig.AppSettings.Settings.AllKeys.Any(key => key == "IsAlarmSystemEnabled"))
                    {
                        if (bool.TryParse(webConfig.AppSettings.Settings["IsAlarmSystemEnabled"].Value, out boolTemp))
                        {
                            IsAlarmSystemEnabled = boolTemp;
                        }
                    }
                }
            }
            if (ProductType == Contract.Enums.eProductType.Unknown)
                ProductType = Contract.Enums.eProductType.TP4NS;

            if (int.TryParse(WebConfigurationManager.AppSettings["AcionMaxRetryTimes"], out intTemp))
                AcionMaxRetryTimes = intTemp;
            else
                AcionMaxRetryTimes = 5; //Default

            if (int.TryParse(WebConfigurationManager.AppSettings["AcionRetryWaitTimeInSeconds"], out intTemp))
                AcionRetryWaitTimeInSeconds = intTemp;
            else
                AcionRetryWaitTimeInSeconds = 5; //Default to 5 seconds

            if (int.TryParse(WebConfigurationManager.AppSettings["FirmwareUpdateStatusPollingInMs"], out intTemp))
                FirmwareUpdateStatusPollingInMs = intTemp;
            else
                FirmwareUpdateStatusPollingInMs = 5000; //Default to 5 seconds

            if (bool.TryParse(WebConfigurationManager.AppSettings["IsHideLogosAndRegions"], out boolTemp))
                IsHideLogosAndRegions = boolTemp;
            else
                IsHideLogosAndRegions = false; 

        }

        /// <summary>
        /// Returns the “Latest” Web server URL by appending to the base URL the suffix and the optional Path (prmPath), used mainly for Skins and other initially downloaded web resources
        /// 
        /// If the web server URL already contains the latest suffix ("/Latest"), the original URL will be returned
        /// </summary>
        /// <param name="prmBaseUrl"></param>
        /// <param name="prmPath"></param>
        /// <returns></returns>
        public static string GetLatestVersionWebServerUrl(string prmBaseUrl, string prmPath = null)
        {
            string result = prmBaseUrl;

            //Start with a forward slash
            if (!result.EndsWith("/"))
            {
                result += "/";
            }

            if (!result.ToLower().Contains(LatestWebServerURLSuffix.ToLower()))
            {
                //Append latest version suffix
                result += LatestWebServerURLSuffix + "/";
            }

            if (!string.IsNullOrWhiteSpace(prmPath))
            {
                //Append path
                result += prmPath;
            }

            return result;
        }
    }

}
