/*
 * Gathers values for a client-side settings object: the constructor copies refresh intervals and
 * URLs from AppSettings, fills fixed defaults for runtime mode, language, controller status and
 * gateway, and turns each of twenty-six enums into a name-to-number dictionary through
 * clsHelperMngStat_Enum.ConvertToStringIntDictionary. The other settable properties are left at
 * null, zero or false by the constructor, so a caller must fill them after construction. The enum
 * dictionaries are getter-only, so they can be assigned only in the constructor, though their
 * contents stay mutable.
 */
using System.Collections.Generic;
using Velvono.Interfaces.Enums;
using RNBLNext.Interface.Helpers;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Models
{
    public class JsGlobalsResults
    {
        #region Public Ctor
        /// <summary>
        /// appSettings is read with no null check, so it must not be null, and
        /// clsGlobals.MultiLanguageManagerObj is dereferenced below, so it must be set before any
        /// instance is built.
        /// </summary>
        public JsGlobalsResults(AppSettings appSettings)
        {
            DashboardRefreshIntervalInMs = appSettings.DashboardRefreshIntervalInMs;
            DashboardRefreshIntervalInMsInStandbyMode = appSettings.DashboardRefreshIntervalInMsInStandbyMode;
            BackToDashboardRefreshIntervalInMinutes = appSettings.BackToDashboardRefreshIntervalInMinutes;
            UserActivityServerNotificationIntervalInMinutes = appSettings.UserActivityServerNotificationIntervalInMinutes;
            WebServerURL = appSettings.WebServerURL;
            LorviNorURL = appSettings.LorviNorURL;
            // RuntimeMode holds a plain int, so the object carries the numeric value of the
            // Standby member; it lines up with the Standby entry of the eRuntimeModes dictionary
            // built below.
            RuntimeMode = (int)Velvono.Interfaces.Enums.eRuntimeModes.Standby;
            // Display values are always loaded for the "ENGLISH" key, which matches the single
            // language placed in Languages on the next line.
            LanguageDisplayValues = clsGlobals.MultiLanguageManagerObj.GetAllLanguageValues("ENGLISH");
            // Languages starts with English alone, at index 1 and left to right; the other names
            // in clsLanguage.SupportedLanguages are not added here.
            Languages = new List<clsLanguage> { new clsLanguage() { DisplayText = "English", IsRightToLeft = false, LanguageIndex = 1, LanguageName = "ENGLISH" } };
            ControllerStatus = Velvono.Interfaces.Models.eSystemStates.Unknown;
            // The gateway starts marked as a pigs gateway of type PEG, activated and connected,
            // and IsGatewayActivated repeats the activation flag held in GatewayInfo;
            // IsGatewayConnectedToTheInternet is not set and stays false.
            IsPigsGateway = true;
            GatewayInfo =  new clsGatewayInfo { GatewayType = Velvono.Interfaces.Models.eHouseType.PEG,IsActivated = true, IsConnected = true };
            IsGatewayActivated = true;

            // Each call walks Enum.GetValues and maps every member name to its int value, so an
            // enum with members A = 0 and B = 5 gives {"A": 0, "B": 5}. Two names sharing one
            // value produce the same key twice and Add throws, and a value outside int range makes
            // Convert.ToInt32 throw.
            eAccessTypes = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eAccessType));
            eActivationResponseType = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eActivationResponseType));
            eCapacityUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eCapacityUnits));
            eCheckLoginResultCode = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eCheckLoginResultCode));
            eConnectionStatus = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eConnectionStatus));
            eContentType = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eContentType));
            eGatewayDissconnectReason = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eGatewayDissconnectReason));
            eHouseMode = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseMode));
            eHouseType = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eHouseType));
            eLengthUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eLengthUnits));
            ePressureUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(ePressureUnits));
            eRainUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRainUnits));
            eRNBLResult = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRNBLResult));
            eRuntimeModes = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eRuntimeModes));
            eSaveCommndDataResult = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSaveCommndDataResult));
            eSignalRClientType = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSignalRClientType));
            eSirenStatus = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSirenStatus));
            eSpeedUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSpeedUnits));
            eSwitchCardType = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSwitchCardType));
            eSwitchStatus = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSwitchStatus));
            eSystemStates = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eSystemStates));
            eTemperatureSensorsIcon = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eTemperatureSensorsIcon));
            eTempUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eTempUnits));
            eVentilationMode = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eVentilationMode));
            eVolumeFluidUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eVolumeFluidUnits));
            eWeightUnits = clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(eWeightUnits));
        }
        #endregion
        #region Public Properties

        public string AppVersion { get; set; }
        public float BackToDashboardRefreshIntervalInMinutes { get; set; }
        public List<string> Baudrates { get; set; }
        public string C_ControllerSpecialPageIDs { get; set; }
        public string C_IgroredValue { get; set; }
        public int C_LocalUsersMenuID { get; set; }
        public string ComboxSerialNumber { get; set; }
        public List<string> ComPorts { get; set; }
        public eSystemStates ControllerStatus { get; set; }
        public List<string> ControllerUsers { get; set; }
        public string CurrentProductVersion { get; set; }
        public int DashboardRefreshIntervalInMs { get; set; }
        public int DashboardRefreshIntervalInMsInStandbyMode { get; set; }
        public int DefaultBaudrate { get; set; }
        public string DefaultCommPort { get; set; }
        public int DefaultGatewayType { get; set; }
        public Dictionary<string, string> DicChartTypeCommandMapping { get; set; }
        public Dictionary<string, bool> DicHelpFiles { get; set; }
        public Dictionary<string, string> DicUnitSigns { get; set; }
        /// <summary>
        /// Getter-only: each of these holds the dictionary built in the constructor for the enum of
        /// the same name, keyed by member name.
        /// </summary>
        public Dictionary<string, int> eAccessTypes { get; }
        public Dictionary<string, int> eActivationResponseType { get; }
        public Dictionary<string, int> eCapacityUnits { get; }
        public Dictionary<string, int> eCheckLoginResultCode { get; }
        public Dictionary<string, int> eConnectionStatus { get; }
        public Dictionary<string, int> eContentType { get; }
        public Dictionary<string, int> eGatewayDissconnectReason { get; }
        public Dictionary<string, int> eHouseMode { get; }
        public Dictionary<string, int> eHouseType { get; }
        public Dictionary<string, int> eLengthUnits { get; }
        public Dictionary<string, int> ePressureUnits { get; }
        public Dictionary<string, int> eRainUnits { get; }
        public Dictionary<string, int> eRNBLResult { get; }
        public Dictionary<string, int> eRuntimeModes { get; }
        public Dictionary<string, int> eSaveCommndDataResult { get; }
        public Dictionary<string, int> eSignalRClientType { get; }
        public Dictionary<string, int> eSirenStatus { get; }
        public Dictionary<string, int> eSpeedUnits { get; }
        public Dictionary<string, int> eSwitchCardType { get; }
        public Dictionary<string, int> eSwitchStatus { get; }
        public Dictionary<string, int> eSystemStates { get; }
        public Dictionary<string, int> eTemperatureSensorsIcon { get; }
        public Dictionary<string, int> eTempUnits { get; }
        public Dictionary<string, int> eVentilationMode { get; }
        public Dictionary<string, int> eVolumeFluidUnits { get; }
        public Dictionary<string, int> eWeightUnits { get; }
        public clsFarmUser UserInfo { get; set; }
        public clsGatewayInfo GatewayInfo { get; set; }
        public bool IsControllerLocked { get; set; }

        public bool IsGatewayActivated { get; set; }
        public bool IsGatewayConnectedToTheInternet { get; set; }
        public bool IsPigsGateway { get; set; }
        public bool IsPresentationMode { get; set; }
        public bool IsUserLoggedIn { get; set; }
        /// <summary>
        /// Filled with the English values in the constructor; assigning another dictionary later
        /// does not change Languages, so the two are kept in step only by the caller.
        /// </summary>
        public Dictionary<string, string> LanguageDisplayValues { get; set; }
        public List<clsLanguage> Languages { get; set; }
        public int MaxHousesToScanOptions { get; set; }
        public int MinimumPasswordLength { get; set; }
        public string ProductVersion { get; set; }
        /// <summary>
        /// Typed as int rather than eRuntimeModes, so any integer can be stored without a cast and
        /// is not checked against the enum.
        /// </summary>
        public int RuntimeMode { get; set; }
        public string LorviNorURL { get; set; }
        public float UserActivityServerNotificationIntervalInMinutes { get; set; }
        public string WebServerURL { get; set; }

        #endregion
    }
}
