/*
 * Gathers application settings, enum name-to-number tables, translation-key maps, the current user
 * and gateway, controller state and help-file names into one object of read-only properties. Each
 * value comes from static managers or the current HTTP request. Nothing is cached: every getter
 * repeats its lookups on each read. Several getters branch on clsMngStat_AppSettings.RuntimeMode.
 * Touch mode reads from clsRNBLAPI, Gateway mode from clsGlobals.GatewayRequestsManagerObj, and
 * Central_Farm_Web from the logged-in user's gateway connection in clsMngIns_GatewaysRequests_Web.
 * IsPigsGateway and IsAlarmSystemEnabled build on GatewayInfo, so a change to its mode handling
 * also changes them.
 */
using SelleTor.Model;
using Velvono.Interfaces;
using Velvono.Interfaces.Enums;
using Velvono.Interfaces.Models;
using LorviNor.Contract;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.BaseClasses.BaseClasses.CollectData;
using DalraZo.GatewayBL;
using DalraZo.Helpers;
using DalraZo.TestCommbox.BL;
using DalraZo.Helpers.Enums;
// Velvono.Interfaces.Enums repeats these: the site's own are meant.
using eActivationResponseType = DalraZo.Contract.VelvonoUsers.Enums.eActivationResponseType;
using eRuntimeModes = DalraZo.Contract.Enums.eRuntimeModes;
using eSignalRClientType = DalraZo.Contract.Enums.eSignalRClientType;
using eAccessType = DalraZo.Contract.VelvonoUsers.Enums.eAccessType;
using eCheckLoginResultCode = DalraZo.Contract.Enums.eCheckLoginResultCode;
using eSaveCommndDataResult = DalraZo.Contract.Enums.eSaveCommndDataResult;

namespace DalraZo.WebSite.Services
{
    /// <summary>
    /// The class has no fields or constructor logic, so creating an instance is cheap. Two reads of
    /// the same property can return different results if the statics behind it change between the
    /// reads.
    /// </summary>
    public class clsJsGlobals_Results
    {
        #region Public Properties

        //CentralFarm
        public string RegionASIAUrl { get { return clsMngStat_AppSettings.RegionASIAUrl; } }
        /// <summary>
        /// The region URLs, name and code are read straight from application settings on every
        /// access. They are not tied to the runtime mode, unlike RegionUrl further down.
        /// </summary>
        public string RegionUSAUrl { get { return clsMngStat_AppSettings.RegionUSAUrl; } }
        public string RegionCHINAUrl { get { return clsMngStat_AppSettings.RegionCHINAUrl; } }
        public string RegionName { get { return clsMngStat_AppSettings.RegionName; } }
        public string RegionCode { get { return clsMngStat_AppSettings.RegionCode; } }
        public int TouchScanCheckReloadIntervalMilliseconds { get { return clsMngStat_AppSettings.TouchScanCheckReloadIntervalMilliseconds; } }
        public int AskForOpenGatewayEditAccountsModalIntervalInMinutes { get { return clsMngStat_AppSettings.AskForOpenGatewayEditAccountsModalIntervalInMinutes; } }


        public string AppVersion { get { return clsGlobals.AppVersion; } }
        public string ProductVersion { get { return clsGlobals.ProductVersion; } }
        /// <summary>
        /// Returns null when no current system version is known; callers must handle that case.
        /// </summary>
        public string CurrentProductVersion
        {
            get
            {
                string ret = null;
                if (clsGlobals.CurrentSystemVersion != null)
                {
                    // Joins Version and BuildNumber with a dot. For example, a Version of 4.2 and
                    // a BuildNumber of 17 give "4.2.17".
                    ret = clsGlobals.CurrentSystemVersion.Version + "." + clsGlobals.CurrentSystemVersion.BuildNumber;
                }

                return ret;
            }
        }



        /// <summary>
        /// Every enum table below is built fresh on each read by passing the enum type to
        /// clsHelperMngStat_Enum.ConvertToStringIntDictionary. A change to the enum therefore
        /// appears here without any edit to this class.
        /// </summary>
        public Dictionary<string, int> eCollectState { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(CollectStateEnum)); } }
        public Dictionary<string, int> eDeliveryType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(DeliveryTypeEnum)); } }
        public Dictionary<string, int> eExportType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(ExportTypeEnum)); } }
        public Dictionary<string, int> eFTPErrorMessageEnum { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(FTPErrorMessageEnum)); } }



        /// <summary>
        /// These four name their enum types in full instead of relying on the usings at the top.
        /// </summary>
        public Dictionary<string, int> eScanUpdateMessage { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Velvono.Interfaces.Models.eScanUpdateMessage)); } }
        public Dictionary<string, int> eScanUpdateType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Velvono.Interfaces.Models.eScanUpdateType)); } }
        public Dictionary<string, int> eScanUpdateResult { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Velvono.Interfaces.Models.eScanUpdateResult)); } }
        public Dictionary<string, int> eAlarmSystemDataTypes { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(DalraZo.Contract.AlarmSystem.Enums.eAlarmSystemDataTypes)); } }


        /// <summary>
        /// Builds the reverse direction of the eScanUpdateMessage table: the enum's numeric value
        /// maps to a translation key, not to a plain name.
        /// </summary>
        public Dictionary<int, string> eScanUpdateMessageTranslate
        {
            get
            {
                Dictionary<int, string> ret = new Dictionary<int, string>();
                // Enum.GetValues returns one entry per member. Dictionary.Add throws if two
                // members share a numeric value, so every member needs a distinct number.
                foreach (Velvono.Interfaces.Models.eScanUpdateMessage val in Enum.GetValues(typeof(Velvono.Interfaces.Models.eScanUpdateMessage)))
                {
                    // The key is the prefix plus the member name. For example, a member named Done
                    // with value 3 becomes the entry 3 → "AP_HouseScanMessage_Done". Renaming a
                    // member changes the key, which must then also exist in the language content.
                    ret.Add((int)val, string.Format("AP_HouseScanMessage_{0}", val.ToString()));
                }

                return ret;
            }
        }
        /// <summary>
        /// Same pattern as eScanUpdateMessageTranslate, using the prefix "AP_HouseScanResult_" and
        /// the eScanUpdateResult members.
        /// </summary>
        public Dictionary<int, string> eScanUpdateResultTranslate
        {
            get
            {
                Dictionary<int, string> ret = new Dictionary<int, string>();
                foreach (Velvono.Interfaces.Models.eScanUpdateResult val in Enum.GetValues(typeof(Velvono.Interfaces.Models.eScanUpdateResult)))
                {
                    ret.Add((int)val, string.Format("AP_HouseScanResult_{0}", val.ToString()));
                }

                return ret;
            }
        }
        /// <summary>
        /// Same pattern again with the prefix "AP_HouseScan_". The prefix is shorter than the other
        /// two, so a member named Full maps to "AP_HouseScan_Full".
        /// </summary>
        public Dictionary<int, string> eScanUpdateTypeTranslate
        {
            get
            {
                Dictionary<int, string> ret = new Dictionary<int, string>();
                foreach (Velvono.Interfaces.Models.eScanUpdateType val in Enum.GetValues(typeof(Velvono.Interfaces.Models.eScanUpdateType)))
                {
                    ret.Add((int)val, string.Format("AP_HouseScan_{0}", val.ToString()));
                }

                return ret;
            }
        }


        public Dictionary<string, int> eContentType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eContentType)); } }

        /// <summary>
        /// The enum types in these tables resolve through the using aliases at the top where an
        /// alias exists. Adding a using that brings in another type with the same name can make
        /// typeof ambiguous.
        /// </summary>
        public Dictionary<string, int> eActivationResponseType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eActivationResponseType)); } }

        public Dictionary<string, int> eRuntimeModes { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRuntimeModes)); } }

        public Dictionary<string, int> eSignalRClientType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSignalRClientType)); } }

        public Dictionary<string, int> eSystemStates { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSystemStates)); } }

        public Dictionary<string, int> eRNBLResult { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRNBLResult)); } }

        public Dictionary<string, int> eHouseMode { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseMode)); } }

        public Dictionary<string, int> eSirenStatus { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSirenStatus)); } }

        public Dictionary<string, int> eTemperatureSensorsIcon { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eTemperatureSensorsIcon)); } }

        public Dictionary<string, int> eVentilationMode { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eVentilationMode)); } }

        public Dictionary<string, int> eHouseType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseType)); } }

        public Dictionary<string, int> eConnectionStatus { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eConnectionStatus)); } }

        public Dictionary<string, int> eTempUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eTempUnits)); } }
        /// <summary>
        /// The unit tables (temperature, weight, pressure, capacity, length, fluid volume, speed,
        /// rain) all use the same conversion and differ only in the enum passed in.
        /// </summary>
        public Dictionary<string, int> eWeightUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eWeightUnits)); } }
        public Dictionary<string, int> ePressureUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(ePressureUnits)); } }
        public Dictionary<string, int> eCapacityUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eCapacityUnits)); } }
        public Dictionary<string, int> eLengthUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eLengthUnits)); } }
        public Dictionary<string, int> eVolumeFluidUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eVolumeFluidUnits)); } }
        public Dictionary<string, int> eSpeedUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSpeedUnits)); } }
        public Dictionary<string, int> eRainUnits { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRainUnits)); } }

        public Dictionary<string, int> eAccessTypes { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eAccessType)); } }
        public Dictionary<string, int> eCheckLoginResultCode { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eCheckLoginResultCode)); } }

        public Dictionary<string, int> eSwitchStatus { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSwitchStatus)); } }
        public Dictionary<string, int> eSwitchCardType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSwitchCardType)); } }

        public Dictionary<string, int> eSaveCommndDataResult { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSaveCommndDataResult)); } }

        public Dictionary<string, int> eHouseControllerType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseControllerType)); } }
        public Dictionary<string, int> eHouseControllerModel { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseControllerModel)); } }
        public Dictionary<string, int> eHouseControllerMode { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseControllerMode)); } }

        public Dictionary<string, int> eSystemError { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSystemError)); } }

        public Dictionary<string, int> eNotificationType { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eNotificationType)); } }

        public Dictionary<string, int> eGateway_InternetConnection { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eGateway_InternetConnection)); } }

        public Dictionary<string, int> ePigsSectionName { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(ePigsSectionName)); } }

        public Dictionary<string, int> eDealers { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eDealers)); } }

        /// <summary>
        /// These three dashboard intervals are whole milliseconds. The next two settings are floats
        /// in minutes, so a consumer must convert before mixing them.
        /// </summary>
        public int DashboardRefreshIntervalInMs { get { return clsMngStat_AppSettings.DashboardRefreshIntervalInMs; } }
        public int DashboardRefreshIntervalInMsInStandbyMode { get { return clsMngStat_AppSettings.DashboardRefreshIntervalInMsInStandbyMode; } }
        public int DashboardRefreshFastIntervalInMs { get { return clsMngStat_AppSettings.DashboardRefreshFastIntervalInMs; } }
        public float BackToDashboardRefreshIntervalInMinutes { get { return clsMngStat_AppSettings.BackToDashboardRefreshIntervalInMinutes; } }
        public float UserActivityServerNotificationIntervalInMinutes { get { return clsMngStat_AppSettings.UserActivityServerNotificationIntervalInMinutes; } }
        /// <summary>
        /// Exposed as the enum's underlying int, the same kind of number the eRuntimeModes table
        /// above holds as its values.
        /// </summary>
        public int RuntimeMode { get { return (int)clsMngStat_AppSettings.RuntimeMode; } }

        /// <summary>
        /// The source depends on the runtime mode. Gateway mode asks the local gateway requests
        /// manager. Central_Farm_Web takes the info from the gateway the current user is connected
        /// to. Touch and any other mode return null. A missing object anywhere along either chain
        /// also yields null instead of throwing.
        /// </summary>
        public clsGatewayInfo GatewayInfo
        {
            get
            {
                clsGatewayInfo ret = null;
                if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Gateway)
                {
                    if (clsGlobals.GatewayRequestsManagerObj != null)
                    {
                        ret = clsGlobals.GatewayRequestsManagerObj.GatewayData.GetGatewayInfo(false);
                    }
                }
                else if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Central_Farm_Web)
                {
                    // The singleton and its CurrUser must both exist before the user's connected
                    // gateway is read. Without a logged-in user, the result stays null.
                    if (clsMngIns_GatewaysRequests_Web.Instace != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                    {
                        clsGatewayConnections GatewayConnectionObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;
                        // A connection without CommandHelpers, for example one not yet fully set
                        // up, is treated the same as having no connection.
                        if (GatewayConnectionObj != null && GatewayConnectionObj.CommandHelpers != null)
                        {
                            ret = GatewayConnectionObj.CommandHelpers.GatewayInfo;
                        }
                    }
                }

                return ret;
            }
        }

        /// <summary>
        /// Picks the user source by runtime mode: the Touch user in Touch mode, the gateway
        /// manager's user in Gateway mode, and the web singleton's user in Central_Farm_Web. Any
        /// other mode returns null. Unlike GatewayInfo, the Central_Farm_Web branch does not need a
        /// connected gateway.
        /// </summary>
        public clsFarmUser UserInfo
        {
            get
            {
                clsFarmUser ret = null;
                if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Touch)
                {
                    ret = clsRNBLAPI.TouchUser;
                }
                else if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Gateway)
                {
                    if (clsGlobals.GatewayRequestsManagerObj != null)
                    {
                        ret = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                    }
                }
                else if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Central_Farm_Web)
                {
                    if (clsMngIns_GatewaysRequests_Web.Instace != null)
                    {
                        ret = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                    }
                }

                return ret;

            }
        }

        /// <summary>
        /// Returns every display value for one language. The language starts as "ENGLISH" and is
        /// replaced only by a "userLanguage" request header that is non-blank and is a key of the
        /// loaded language content. A header naming a language that was never loaded falls back to
        /// ENGLISH. HttpContext.Current is dereferenced without a null check, so this must be read
        /// during a request.
        /// </summary>
        public Dictionary<string, string> LanguageDisplayValues
        {
            get
            {
                Dictionary<string, string> ret = new Dictionary<string, string>();
                string language = "ENGLISH";
                if (HttpContext.Current.Request.Headers != null &&
                    !string.IsNullOrWhiteSpace(HttpContext.Current.Request.Headers["userLanguage"]) &&
                    clsGlobals.MultiLanguageManagerObj.DicAllMultiLanguageContent.ContainsKey(HttpContext.Current.Request.Headers["userLanguage"]))
                {
                    language = HttpContext.Current.Request.Headers["userLanguage"];
                }

                // The lookup goes through GetAllLanguageValues. The local dictionary created above
                // is not what is returned.
                return clsGlobals.MultiLanguageManagerObj.GetAllLanguageValues(language);
            }
        }

        /// <summary>
        /// Always returns a new empty dictionary; no unit signs are filled in here.
        /// </summary>
        public Dictionary<string, string> DicUnitSigns
        {
            get
            {
                return new Dictionary<string, string>();
            }
        }

        /// <summary>
        /// IMPORTANT  - for some reason in order for this property to work properly it must be typecasted.
        /// the way we typecast is by using it like this {{teste | json}} in the template
        /// see the filter defined on app.js baseUrlFilter
        /// </summary>
        public Dictionary<string, string> DicChartTypeCommandMapping
        {
            // Hands back the dictionary held in clsGlobals as it is, with no filtering or
            // conversion.
            get
            {
                return clsGlobals.DicChartTypeCommandMapping;
            }
        }

        /// <summary>
        /// Lists only the loaded languages that also appear in clsLanguage.SupportedLanguages. Each
        /// one gets its index, a right-to-left flag and a display text, and the list is ordered by
        /// ascending LanguageIndex. A language that is loaded but not supported is left out.
        /// </summary>
        public List<clsLanguage> Languages
        {
            get
            {
                List<clsLanguage> ret = new List<clsLanguage>();
                // DicLanguageIndexs is indexed directly. A supported, loaded language with no
                // index entry makes the whole getter throw KeyNotFoundException. A language with
                // no display text shows its own name instead.
                return clsGlobals.MultiLanguageManagerObj.DicAllMultiLanguageContent.Keys.Where(item => (clsLanguage.SupportedLanguages.Contains(item)))
                                                                                        .Select(item =>
                                            new clsLanguage()
                                            {
                                                LanguageIndex = clsGlobals.MultiLanguageManagerObj.DicLanguageIndexs[item],
                                                LanguageName = item,
                                                IsRightToLeft = clsLanguage.RightToLeftLanguages.Contains(item),
                                                DisplayText = clsLanguage.DicLanguagesDispalyTexts.ContainsKey(item) ? clsLanguage.DicLanguagesDispalyTexts[item] : item
                                            }
                                        ).OrderBy(item => item.LanguageIndex).ToList();
            }
        }

        /// <summary>
        /// Maps each file name found in the app's partials/help folder to true, so the presence of
        /// a help file can be tested by name. A missing folder gives an empty dictionary. This
        /// needs HttpContext.Current, so it only works during a request.
        /// </summary>
        public Dictionary<string, bool> DicHelpFiles
        {
            get
            {
                Dictionary<string, bool> ret = new Dictionary<string, bool>();
                string rootHelpFilesPath = HttpContext.Current.Server.MapPath("~\\app\\partials\\help");
                if (Directory.Exists(rootHelpFilesPath))
                {
                    // EnumerateFiles without a search option looks only at the folder itself.
                    // Files in subfolders are not listed.
                    foreach (string path in Directory.EnumerateFiles(rootHelpFilesPath))
                    {
                        // Only the name and extension are kept. For example, a file at
                        // help/login.html is stored under the key "login.html".
                        string fileName = Path.GetFileName(path);
                        // The guard keeps Add from throwing if the same name turns up twice.
                        if (!ret.ContainsKey(fileName))
                        {
                            ret.Add(fileName, true);
                        }
                    }
                }

                return ret;
            }
        }

        /// <summary>
        /// Outside Touch mode, the answer comes from GatewayInfo's gateway type, so it is false
        /// whenever GatewayInfo is null. In Touch mode it comes from the workspace of the selected
        /// house, and it is false if the helpers, the workspace dictionary or that house's entry is
        /// missing.
        /// </summary>
        public bool IsPigsGateway
        {
            get
            {
                bool doesHouseExist = false;
                if (clsMngStat_AppSettings.RuntimeMode != DalraZo.Contract.Enums.eRuntimeModes.Touch)
                {
                    // GatewayInfo is read once into a local. Its getter redoes the whole mode
                    // lookup, and the local keeps the null check and the type test on the same
                    // object.
                    clsGatewayInfo _GatewayInfo = GatewayInfo;
                    if (_GatewayInfo != null && _GatewayInfo.GatewayType == Velvono.Interfaces.Models.eHouseType.PigsHouses)
                    {
                        doesHouseExist = true;
                    }
                }
                else if (clsRNBLAPI.CommandHelpers != null && clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces != null &&
                    clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces.ContainsKey(clsRNBLAPI.SelectedHouseNumber))
                {
                    // Only a Touch house whose workspace is present reaches here; its IsPigsHouse
                    // flag is returned as it is.
                    doesHouseExist = clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces[clsRNBLAPI.SelectedHouseNumber].IsPigsHouse;
                }

                return doesHouseExist;
            }
        }

        /// <summary>
        /// Get the list of all available Baudrates
        /// Baudrates are used to communicate with the Velvono hardware
        /// as part of the Serial Communication protocol
        /// Serial Communication involves the used of COM Ports (RS232)
        /// </summary>
        public List<string> Baudrates
        {
            get
            {
                // Passed straight through from the gateway RNBL API, whatever list it currently
                // holds.
                return clsRNBLAPI_Gateway.AvailableBaudRates;
            }
        }

        /// <summary>
        /// Get the list of all available COM Ports
        /// COM Ports are used to physically connect the Gateway
        /// to the Velvono Hardware
        /// available COM Ports are determined by the vendors of the Gateway,
        /// number of physical COM Ports, DB cofnifuration
        /// </summary>
        public List<string> ComPorts
        {
            get
            {
                // Same pass-through as Baudrates, for the COM port names.
                return clsRNBLAPI_Gateway.AvaliableComPorts;
            }
        }

        /// <summary>
        /// Returns the list of ControllerUsers
        /// Controllers have Input and Output devices (Analog and Digital)
        /// User has a control over only a portion of the Inputs and Outputs
        /// PermissionUsed gives the user the right to Read/Write data, 
        /// or just Read Data
        /// </summary>
        public List<clsTouchUser> ControllerUsers
        {
            get
            {
                return clsRNBLAPI.LstControllerUsers;
            }
        }

        public bool IsGatewayConnectedToTheInternet
        {
            get
            {
                return clsSvc_RNBL_Gateway.IsGatewayConnectedToTheInternet;
            }
        }

        public bool IsControllerLocked
        {
            get
            {
                // Taken from clsRNBLAPI whatever the runtime mode, unlike ControllerStatus below.
                return clsRNBLAPI.IsControllerLocked;
            }
        }

        public bool? IsPasswordProtected
        {
            get
            {
                // The nullable value is passed on unchanged, so callers can tell null apart from
                // false.
                return clsRNBLAPI.IsPasswordProtected;
            }
        }

        /// <summary>
        /// Touch mode reads the status from clsRNBLAPI. Every other mode, Central_Farm_Web
        /// included, reads it from clsRNBLAPI_Gateway. Both branches assign, so the Standby start
        /// value is always replaced.
        /// </summary>
        public eSystemStates ControllerStatus
        {
            get
            {
                eSystemStates ret = Velvono.Interfaces.Models.eSystemStates.Standby;
                if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Touch)
                {
                    ret = clsRNBLAPI.ControllerStatus;
                }
                else
                {
                    ret = clsRNBLAPI_Gateway.ControllerStatus;
                }

                return ret;
            }
        }
        /// <summary>
        /// Both marker values are sent as text made by ToString, not as their numeric type. A
        /// consumer comparing them must compare strings.
        /// </summary>
        public string C_IgnoredValue { get { return clsMngStat_UnitsConverter.C_IgnoredValue.ToString(); } }

        public string C_NotApplicableValue { get { return clsMngStat_UnitsConverter.C_NotApplicableValue.ToString(); } }

        public bool IsGatewayActivated { get { return clsMngStat_GatewayDB.IsGatewayActivated; } }

        public string WebServerURL { get { return clsMngStat_AppSettings.WebServerURL; } }

        public string LorviNorURL { get { return clsMngStat_AppSettings.LorviNorURL; } }

        public int MaxHousesToScanOptions { get { return clsMngStat_AppSettings.MaxHousesToScanOptions; } }
        public int MaxHousesToSelectForScan { get { return clsMngStat_AppSettings.MaxHousesToSelectForScan; } }

        /// <summary>
        /// Exposed as the default port and baudrate; the settings themselves are named ComPort and
        /// Baudrate.
        /// </summary>
        public string DefaultCommPort { get { return clsMngStat_AppSettings.ComPort; } }
        public int DefaultBaudrate { get { return clsMngStat_AppSettings.Baudrate; } }

        public eHouseType DefaultGatewayType { get { return clsMngStat_AppSettings.DefaultGatewayType; } }

        public int C_LocalUsersMenuID { get { return clsRNBLAPI.C_LocalUsersMenuID; } }

        public int MinimumPasswordLength { get { return clsMngStat_AppSettings.MinimumPasswordLength; } }


        /// <summary>
        /// Returns null, not an empty list, when the test runner or its dictionary is missing.
        /// Otherwise it returns a new list of the registered tests, in the dictionary's enumeration
        /// order.
        /// </summary>
        public List<ITestable> LstCommboxTests
        {
            get
            {
                List<ITestable> ret = null;
                if (clsGlobals.TestsRunnerManager != null && clsGlobals.TestsRunnerManager.DicTests != null)
                {
                    ret = clsGlobals.TestsRunnerManager.DicTests.Values.ToList();
                }

                return ret;
            }
        }

        public bool IsUserLoggedIn
        {
            get
            {
                // Based only on GetLoggedInUser, so it can be true while UserInfo is null, for
                // example in a mode that UserInfo's branches do not cover.
                return clsFarmUser.GetLoggedInUser() != null;
            }
        }

        /// <summary>
        /// Gets the serial number as it exists in the Gateway
        /// </summary>
        public string ComboxSerialNumber { get { return clsMngStat_GatewayDB.ComboxSerialNumber; } }

        /// <summary>
        /// for SignalR clients to show the reason for the disconnect
        /// </summary>
        public Dictionary<string, int> eGatewayDissconnectReason { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eGatewayDissconnectReason)); } }

        public double HouseScanStatusPoolIntervalInSeconds { get { return clsMngStat_AppSettings.HouseScanStatusPoolIntervalInSeconds; } }

        /// <summary>
        /// Every Hour the App pool recreates itself
        /// We ignore SignalR Disconnects during this time
        /// </summary>
        public double LorviNorUpdatingWebAppPoolIntervalInSeconds { get { return clsMngStat_AppSettings.LorviNorUpdatingWebAppPoolIntervalInSeconds; } }

        /// <summary>
        /// In Central_Farm_Web with a known gateway, the gateway's own flag wins. When the gateway
        /// info is null, or in any other mode, the application setting is used.
        /// </summary>
        public bool IsAlarmSystemEnabled
        {
            get
            {
                // GatewayInfo is read twice here, once for the test and once for the value, and
                // each read runs its full lookup again.
                if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Central_Farm_Web && GatewayInfo != null)
                {
                    return GatewayInfo.IsAlarmSystemEnabled;
                }
                else
                {
                    return clsMngStat_AppSettings.IsAlarmSystemEnabled;
                }
            }
        }
        public bool IsDataCollectEnabled { get { return clsMngStat_AppSettings.IsDataCollectEnabled; } }

        public clsSwitchesChangedResponse SwitchesChangedStatus { get { return clsRNBLAPI.SwitchesChangedResponse; } }

        /// <summary>
        /// Returns null in every mode except Central_Farm_Web. There, a non-blank configured
        /// RegionUrl is used as it is. Otherwise the URL is built from the current request.
        /// </summary>
        public string RegionUrl
        {
            get
            {
                string ret = null;
                if (clsMngStat_AppSettings.RuntimeMode == DalraZo.Contract.Enums.eRuntimeModes.Central_Farm_Web)
                {
                    ret = clsMngStat_AppSettings.RegionUrl;
                    if (string.IsNullOrWhiteSpace(ret) && HttpContext.Current != null && HttpContext.Current.Request != null)
                    {
                        // GetLeftPart(Authority) gives the scheme, host and port with no trailing
                        // slash, and ApplicationPath adds the virtual path. A site at the root
                        // yields the authority followed by "/", while one under a virtual
                        // directory named farm yields the authority followed by "/farm".
                        ret = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) + HttpContext.Current.Request.ApplicationPath;
                    }
                }
                return ret;
            }
        }

        public string LatestWebServerURLSuffix { get { return clsMngStat_AppSettings.LatestWebServerURLSuffix; } }

        public int MaxWaitForSaveDataRequestInSeconds { get { return clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds; } }

        public clsHouseScanResults HouseScanResults { get { return clsRNBLAPI.HouseScanResults; } }

        /// <summary>
        /// The enum type is named in full because no using brings in its namespace.
        /// </summary>
        public Dictionary<string, int> DeviceStatus { get { return clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Element.Common.Models.DeviceStatus)); } }

        /// <summary>
        /// after a certain amount of items, we switch to Statistical view
        /// instead of row view. in small screens this number should be smaller
        /// because grid items have larger width requirement
        /// </summary>
        public int MaxComparisonItemsToShow { get { return clsMngStat_AppSettings.MaxComparisonItemsToShow; } }

        /// <summary>
        /// Returns null when the gateway database holds no gateway data. Otherwise it reads
        /// AvailableLorviNors from the runtime data, which is expected to be present whenever
        /// GatewayData is.
        /// </summary>
        public clsAvailableLorviNors AvailableLorviNors
        {
            get
            {
                clsAvailableLorviNors ret = null;
                if (clsMngStat_GatewayDB.GatewayData != null)
                {
                    ret = clsMngStat_GatewayDB.GatewayData.GatewayData_RuntimeData.AvailableLorviNors;
                }

                return ret;
            }
        }

        public bool IsHideLogosAndRegions { get { return clsMngStat_AppSettings.IsHideLogosAndRegions; } }


        #endregion Public Properties
    }
}
