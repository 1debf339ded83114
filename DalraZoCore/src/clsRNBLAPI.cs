using System;
using System.Collections.Generic;
using System.Data;
using DalnoMex;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;

namespace DalraZo.Core
{
    /// <summary>
    /// The engines' menu IDs and table names and the shared helpers that the gateway and the command helpers use.
    /// Table names are DalnoMex.ParameterTable's; main-screen IDs are those the classic engine requests (0 main, 1 fast main).
    /// </summary>
    public static class clsRNBLAPI
    {
        public const int C_MainTable = 0;
        public const int C_FastMainTable = 1;
        public const int C_MainTableForComparison = 2;
        // "Silo" in the engine's shipped menu list (Data/Setting/Metadata/PlatinumPro_MenuList.json)
        public const int C_Silo = 24;
        // PlatinumPro tables by their command IDs: HouseDimensions, LevelsOfVentilation (exhaust and tunnel levels), RelaysTest
        public const int C_HouseDimentionsMenuID = 67;
        public const int C_ExhaustAndTunnelFansMenuID = 153;
        public const int C_SwitchesAndRelays = 72;
        // Gateway pages under "System" in the shipped menu lists ("Local Users", "Software Update")
        public const int C_LocalUsersMenuID = 100901;
        public const int C_LorviNorMenuID = 100902;

        public const string C_GeneralTableName = nameof(ParameterTable.General);
        public const string C_TempSensorTableName = nameof(ParameterTable.TempSensor);
        public const string C_ConsumptionTableName = nameof(ParameterTable.Consumption);
        public const string C_AverageWeightTableName = nameof(ParameterTable.AvgWeight);
        public const string C_FeedInvTableName = nameof(ParameterTable.FeedInv);
        public const string C_DigitalDevicesTableName = nameof(ParameterTable.DigitalOut);
        public const string C_AnalogDevicesTableName = nameof(ParameterTable.AnalogOut);
        public const string C_HistoryTempTableName = nameof(ParameterTable.HistoryTemp);
        public const string C_HistoryWeightTableName = nameof(ParameterTable.HistoryWeight);
        public const string C_Silo1TableName = nameof(ParameterTable.Silo1);
        public const string C_Silo2TableName = nameof(ParameterTable.Silo2);

        public const string C_ResultTableName = "Result";

        public static Dictionary<string, clsLanguage> DicSupportedLanguages { get; set; }
        public static DataTable MainScreenMDT { get; set; }

        /// <summary>Puts the request's result in the data set's "Result" table (one row), replacing an earlier one.</summary>
        public static void AddResultToDataSet(DataSet prmdsData, eRNBLResult prmResult)
        {
            if (prmdsData == null)
                return;
            if (prmdsData.Tables.Contains(C_ResultTableName))
                prmdsData.Tables.Remove(C_ResultTableName);
            DataTable dtResult = new DataTable(C_ResultTableName);
            dtResult.Columns.Add("Result");
            dtResult.Rows.Add(prmResult.ToString());
            prmdsData.Tables.Add(dtResult);
        }

        /// <summary>The engine's languages (name to index), keyed by upper-case name.</summary>
        public static Dictionary<string, clsLanguage> GetSupportedLanguages(IRNBLEngine prmSender)
        {
            Dictionary<string, clsLanguage> result = new Dictionary<string, clsLanguage>(StringComparer.OrdinalIgnoreCase);
            Dictionary<string, int> dicEngineLanguages = prmSender == null ? null : prmSender.GetSupportedLanguages();
            if (dicEngineLanguages == null)
                return result;
            foreach (KeyValuePair<string, int> item in dicEngineLanguages)
            {
                string name = item.Key.ToUpper();
                string displayText;
                result[name] = new clsLanguage
                {
                    LanguageIndex = item.Value,
                    LanguageName = name,
                    DisplayText = clsLanguage.DicLanguagesDispalyTexts.TryGetValue(name, out displayText) ? displayText : item.Key,
                    IsRightToLeft = clsLanguage.RightToLeftLanguages.Contains(name)
                };
            }
            return result;
        }

        public static int GetLanguageIdByLanguageName(string prmLanguageName)
        {
            clsLanguage language;
            if (DicSupportedLanguages != null && !string.IsNullOrEmpty(prmLanguageName) && DicSupportedLanguages.TryGetValue(prmLanguageName.ToUpper(), out language))
                return language.LanguageIndex;
            return 0;
        }

        /// <summary>The main screen's fields ("MDT": FieldName, UnitType, DisplayFormat) from DalnoMex's main-screen parameter file.</summary>
        public static DataTable GetMainScreenMDT()
        {
            DataTable dtMDT = new DataTable("MDT");
            dtMDT.Columns.Add("FieldName");
            dtMDT.Columns.Add("UnitType");
            dtMDT.Columns.Add(Utilities.MDT_DISPLAY_FORMAT);
            clsMainScreenParametersManager manager = new clsMainScreenParametersManager(modConsts.LanguageFolder + "LanguageMainScreen.CSV", Lang.ENGLISH);
            foreach (MainScreenParametersKeys key in Enum.GetValues(typeof(MainScreenParametersKeys)))
            {
                string unitType = manager.GetItemUnitTypeByKey(key);
                if (!string.IsNullOrEmpty(unitType))
                    dtMDT.Rows.Add(key.ToString(), unitType, string.Empty);
            }
            return dtMDT;
        }

        /// <summary>Restarts the gateway's computer (after a reset of the combox).</summary>
        public static void RestartComputer()
        {
            System.Diagnostics.Process.Start("shutdown", Environment.OSVersion.Platform == PlatformID.Unix ? "-r now" : "/r /t 0");
        }

        /// <summary>A scanned controller's type as text: the engine's type name (a number is turned into its name).</summary>
        public static string GetControllerTypeInfo(string prmControllerType)
        {
            ControllerType enumType;
            return Enum.TryParse(prmControllerType, true, out enumType) ? enumType.ToString() : prmControllerType;
        }

        public static clsControllerTypeInfo GetControllerTypeInfo(clsControllerInfo prmControllerInfo)
        {
            return new clsControllerTypeInfo(prmControllerInfo)
            {
                ControllerName = prmControllerInfo.ControllerName,
                ControllerMemoryVersion = prmControllerInfo.ControllerMemoryVersion,
                ControllerVersionMajor = prmControllerInfo.ControllerVersionMajor,
                ControllerVersionMinor = prmControllerInfo.ControllerVersionMinor,
                ControllerVersionRevision = prmControllerInfo.ControllerVersionRevision,
                MainScreenIndex = prmControllerInfo.MainScreenIndex,
                ClassName = prmControllerInfo.ClassName,
                ControllerTypeStr = prmControllerInfo.ControllerType.ToString(),
                Mode = prmControllerInfo.ControllerType.ToString().Contains("PIG") ? eHouseControllerMode.Pigs : eHouseControllerMode.Unknown
            };
        }
            #region Touch mode: one controller on a serial port through the classic engine (the gateway's jobs for a farm are clsRNBLAPI_Gateway's)

        public static IRNBLEngine RNBLObj = null;
        public static clsMngIns_Log LogManagerObj;
        public static clsMngIns_CommandHelpers CommandHelpers { get; set; }
        public static clsFarmUser TouchUser { get; set; }
        public static eSystemStates ControllerStatus { get; set; }
        public static bool IsControllerLocked { get; set; }
        public static bool? IsPasswordProtected { get; set; }
        public static List<clsTouchUser> LstControllerUsers { get; set; } = new List<clsTouchUser>();
        public static int SelectedHouseNumber { get; set; }
        public static clsSwitchesChangedResponse SwitchesChangedResponse { get; set; }
        public static clsHouseScanResults HouseScanResults { get; set; }

        public static event Action<List<AlarmData>> OnAlarmChanged;
        public static event Action<clsOverviewStatus> OnControllerDTChanged;
        public static event Action<clsMenuItem> OnMenuChange;
        public static event Action<List<clsSystemNotification>> OnSystemNotification;
        public static event Action<eSystemStates> OnSystemStateChanged;
        public static event Action<clsTempReminderStatus> OnTempReminderMsgShow;
        public static event Action<clsWarningStatus> OnWarningMsgShow;
        public static event Action<clsSwitchesChangedResponse> OnSwitchesChanged;
        public static event Action<bool> OnSystemLockedOK;
        public static event Action<bool> OnSystemUnLockedOK;
        public static event Action<Dictionary<string, string>> OnUnitsChanged;
        public static event Action<clsHouseScanResults> OnScanProgress;

        /// <summary>Starts the engine on the controller's serial port (touch configuration); the controller is ready when the engine says so.</summary>
        public static void InitController(string prmComPort, string prmRNBLWorkingFolder, string prmProtocolInboxFolder, string prmProtocolOutboxFolder,
            string prmProtocolErrorFolder, string prmProtocolCompleteFolder, int prmBaudrate, bool prmIsOfflineCommunication, Dictionary<string, string> prmDicRNBLAppSettings)
        {
            CommandHelpers = CommandHelpers ?? new clsMngIns_CommandHelpers(LogManagerObj);
            CommandHelpers.DicHouseWorkSpaces = CommandHelpers.DicHouseWorkSpaces ?? new System.Collections.Concurrent.ConcurrentDictionary<int, clsMngIns_HouseWorkSpace>();
            TouchUser = TouchUser ?? new clsFarmUser { UserName = "controller" };
            MainScreenMDT = GetMainScreenMDT();
            ControllerStatus = eSystemStates.Connecting;
            GUIConfig guiObj = new GUIConfig
            {
                COM_PORT = prmComPort, WorkingFolder = prmRNBLWorkingFolder, Baudrate = prmBaudrate, AppSettingsDictionary = prmDicRNBLAppSettings,
                ProtocolInboxFolder = prmProtocolInboxFolder, ProtocolOutboxFolder = prmProtocolOutboxFolder, ProtocolErrorFolder = prmProtocolErrorFolder,
                ProtocolCompleteFolder = prmProtocolCompleteFolder, IsOfflineCommunication = prmIsOfflineCommunication, CommunicationType = eCommType.SerialPort,
                GlobalFolderAvailbleForWritingFiles = clsMngStat_AppSettings.GlobalFolderAvailbleForWritingFiles
            };
            // the panel's one controller, at the line's first address
            RNBLObj = new RNBLEngine.clsRNBLEngine(eInterfaceConfiguration.TOUCH, guiObj, new List<int> { 1 });
            RNBLObj.OnTouchReady += (s, info) =>
            {
                SelectedHouseNumber = info.ControllerID;
                DicSupportedLanguages = GetSupportedLanguages(s);
                CommandHelpers.DicHouseWorkSpaces[info.ControllerID] = new clsMngIns_HouseWorkSpace { HouseNumber = info.ControllerID, DicSupportedLanguages = DicSupportedLanguages,
                    HouseControllerTypeInfo = GetControllerTypeInfo(new clsControllerInfo { ControllerID = info.ControllerID, ControllerName = info.ControllerName, ControllerMemoryVersion = info.ControllerMemoryVersion,
                        ControllerVersionMajor = info.ControllerVersionMajor, ControllerVersionMinor = info.ControllerVersionMinor, ControllerVersionRevision = info.ControllerVersionRevision,
                        MainScreenIndex = info.MainScreenIndex, ClassName = info.ClassName, ControllerType = info.ControllerType }) };
                setControllerStatus(eSystemStates.Ready);
            };
            RNBLObj.OnSystemStateChanged += (s, state) => { if (state != eSystemStates.Ready || CommandHelpers.DicHouseWorkSpaces.ContainsKey(SelectedHouseNumber)) setControllerStatus(state); };
            RNBLObj.OnAlarmChanged += (s, h, r, lst) => OnAlarmChanged?.Invoke(lst);
            RNBLObj.OnControllerDTChanged += (s, h, r, status) => OnControllerDTChanged?.Invoke(status);
            RNBLObj.OnControllerLockChanged += (s, h, r, isLocked) => IsControllerLocked = isLocked;
            RNBLObj.OnMenuChange += (s, h, r, menu) => OnMenuChange?.Invoke(menu);
            RNBLObj.OnSystemNotification += (s, h, r, token, lst) => OnSystemNotification?.Invoke(lst);
            RNBLObj.OnTempReminderMsgShow += (s, h, r, msg) => OnTempReminderMsgShow?.Invoke(msg);
            RNBLObj.OnWarningMsgShow += (s, h, r, msg) => OnWarningMsgShow?.Invoke(msg);
            RNBLObj.OnSystemLockedOK += (s, h, r, ok) => { IsControllerLocked = ok; OnSystemLockedOK?.Invoke(ok); };
            RNBLObj.OnSystemUnLockedOK += (s, h, r, ok) => { IsControllerLocked = !ok; OnSystemUnLockedOK?.Invoke(ok); };
            RNBLObj.OnSwitchesChanged += (s, h, r, switches) =>
            {
                SwitchesChangedResponse = new clsSwitchesChangedResponse { SwitchesGroups = new List<List<clsSwitchInfo>> { switches } };
                OnSwitchesChanged?.Invoke(SwitchesChangedResponse);
            };
            RNBLObj.OnUnitsChanged += (s, h, r, units) =>
            {
                Dictionary<string, string> dicUnits = new Dictionary<string, string>();
                foreach (var property in typeof(clsUnits).GetProperties()) dicUnits[property.Name] = Convert.ToString(property.GetValue(units));
                OnUnitsChanged?.Invoke(dicUnits);
            };
            RNBLObj.OnScanProgress += (s, h, r, scan) =>
            {
                HouseScanResults = HouseScanResults ?? new clsHouseScanResults(h);
                HouseScanResults.RoomNumber = r;
                HouseScanResults.Description = scan.strController;
                HouseScanResults.Type = scan.strControllerType;
                OnScanProgress?.Invoke(HouseScanResults);
            };
            RNBLObj.InitializeTouch();
        }

        private static void setControllerStatus(eSystemStates prmState)
        {
            ControllerStatus = prmState;
            OnSystemStateChanged?.Invoke(prmState);
        }

        /// <summary>Simulation: no controller, the site is ready at once.</summary>
        public static void SetControllerToReadyState()
        {
            CommandHelpers = CommandHelpers ?? new clsMngIns_CommandHelpers(LogManagerObj);
            TouchUser = TouchUser ?? new clsFarmUser { UserName = "controller" };
            setControllerStatus(eSystemStates.Ready);
        }

        /// <summary>The first browser that connects gets the controller's state.</summary>
        public static void HandleFirstSignalrUserConnected()
        {
            OnSystemStateChanged?.Invoke(ControllerStatus);
        }

        public static void Shutdown()
        {
            if (RNBLObj != null)
            {
                RNBLObj.Shutdown();
                RNBLObj.Dispose();
                RNBLObj = null;
            }
            ControllerStatus = eSystemStates.Shutdown;
        }

        #endregion
    }
}
