/*
 * Defines the contract between a client and an engine that scans houses, reads and edits
 * controller tables and reports changes back. Most requests return void, so their results reach
 * the caller later, either through a callback carried in the argument object or through one of the
 * events below. Most events pass the sender plus a house and room number, so one handler can serve
 * many controllers. A handler attached after InitializeFarm, InitializeTouch or ReScanFarm has
 * started cannot receive events raised before it was attached.
 */
using Velvono.Interfaces.Models;
using DalnoMex;
using System.Collections.Generic;
using System.Data;
using System.Threading.Tasks;

namespace Velvono.Interfaces
{
    /// <summary>
    /// Call backs Delegates for  RNBLEngineActions
    /// </summary>
    public delegate void OnScanProgressEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsHouseScan houseScan);
    /// <summary>
    /// Delivers the whole list of houses found in a single call rather than one house at a time.
    /// </summary>
    public delegate void OnHousesFoundEventHandler(IRNBLEngine sender, List<clsHouseStatus> housesFound);
    public delegate void OnSystemStateChangedEventHandler(IRNBLEngine sender, eSystemStates enumNewState);
    public delegate void OnAlarmChangedEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, List<AlarmData> lsAlarm);
    public delegate void OnControllerDTChangedEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsOverviewStatus overviewStatus);
    public delegate void OnControllerLockChangedEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, bool isLocked);
    public delegate void OnMenuChangeEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsMenuItem menu);
    public delegate void OnSwitchesChangedEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, List<clsSwitchInfo> switches);
    public delegate void OnSystemConfigChangeEventHandler(IRNBLEngine sender, clsSystemConfig systemConfig);
    public delegate void OnSystemNotificationEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, string tokenId, List<clsSystemNotification> lsNotification);
    public delegate void OnTableExitEditModeEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, string tokenId, int tableId);
    public delegate void OnTempReminderMsgShowEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsTempReminderStatus tempReminderMsg);
    public delegate void OnTouchReadyEventHandler(IRNBLEngine sender, ControllerInfo touchControllerInfo);
    public delegate void OnUnitsChangedEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, clsUnits units);
    public delegate void OnSystemUnLockedOKEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, bool result);
    public delegate void OnSystemLockedOKEventHandler(IRNBLEngine sender, int houseNumber, int roomNumber, bool result);
    public delegate void OnSiteControllersReadyEventHandler(IRNBLEngine sender, Dictionary<int, clsControllerLayout> siteControllers);
    public delegate void OnKeepAliveEventHandler(IRNBLEngine sender);
    public delegate void OnSiteMappingChangeEventHandler(IRNBLEngine sender, Dictionary<int, clsSiteMapItem> dictionary);
    /// <summary>
    /// Carries a single house number with an eRNBLResult and error text, so the status of a
    /// SendToAll across several destination houses comes as one invocation per reported house.
    /// </summary>
    public delegate void OnSendToAllStatusEventHandler(IRNBLEngine sender, int houseNumber, eRNBLResult result, string errMsg);

    public interface IRNBLEngine
    {
        #region Properties

        string Name { get; }
        GUIConfig GUIConfigSet { get; set; }
        #endregion

        #region EventHandlers

        event OnAlarmChangedEventHandler OnAlarmChanged;
        event OnControllerDTChangedEventHandler OnControllerDTChanged;
        event OnControllerLockChangedEventHandler OnControllerLockChanged;
        event OnHousesFoundEventHandler OnHousesFound;
        event OnMenuChangeEventHandler OnMenuChange;
        event OnScanProgressEventHandler OnScanProgress;
        event OnSiteControllersReadyEventHandler OnSiteControllersReady;
        event OnSwitchesChangedEventHandler OnSwitchesChanged;
        event OnSystemConfigChangeEventHandler OnSystemConfigChange;
        event OnSystemLockedOKEventHandler OnSystemLockedOK;
        event OnSystemNotificationEventHandler OnSystemNotification;
        event OnSystemStateChangedEventHandler OnSystemStateChanged;
        event OnSystemUnLockedOKEventHandler OnSystemUnLockedOK;
        event OnTableExitEditModeEventHandler OnTableExitEditMode;
        event OnTempReminderMsgShowEventHandler OnTempReminderMsgShow;
        event OnTouchReadyEventHandler OnTouchReady;
        event OnUnitsChangedEventHandler OnUnitsChanged;
        event OnKeepAliveEventHandler OnKeepAlive;
        event OnSiteMappingChangeEventHandler OnSiteMappingChange;
        event OnSendToAllStatusEventHandler OnSendToAllStatus;
        event OnWarningMsgShowEventHandler OnWarningMsgShow;

        #endregion

        #region Methods

        /// <summary>
        /// Synchronous: the validation result is returned directly, unlike most requests here.
        /// </summary>
        clsCheckValidationResult CheckValidition(CheckValidationCallArguments args);
        void ConfirmSwitchChanges(int houseNumber);
        void ConfirmTempReminder(int houseNumber);
        void ConfirmWarning(int houseNumber);
        bool CancelHouseScan();
        /// <summary>
        /// Declared as a plain member rather than by inheriting IDisposable, so a variable typed as
        /// this interface cannot appear in a using statement and Dispose must be called explicitly.
        /// </summary>
        void Dispose();
        void GetControllerLayout(GetControllerMenuLayoutCallArguments arguments);
        void GetControllerStatus(GetControllerStatusCallArguments arguments);
        /// <summary>
        /// prmUserUnitSettings is typed object, so passing the wrong settings type is not caught at
        /// compile time.
        /// </summary>
        clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments arguments, object prmUserUnitSettings);
        void GetSiteControllersInfo(GetSiteControllersInfoCallArguments arguments);
        Dictionary<string, int> GetSupportedLanguages();
        void GetTable(GetTableCallArguments args);
        /// <summary>
        /// Three overloads start a farm scan: with no argument, with a number of houses, or with an
        /// explicit list of house numbers.
        /// </summary>
        void InitializeFarm();
        void InitializeFarm(int numberOfHouses);
        void InitializeFarm(List<int> houseNumbersToScan);
        void InitializeTouch();
        void LogIn(int houseNumber, string userName, string password);
        void ReScanFarm();
        void ReScanFarm(int numberOfHouses);
        /// <summary>
        /// Only this overload takes prmIsAllHousesRescan, a flag passed alongside the explicit
        /// list.
        /// </summary>
        void ReScanFarm(List<int> houseNumbersToScan, bool prmIsAllHousesRescan);
        void SaveFarmHouses(List<int> houseNumbers);
        /// <summary>
        /// RunComTest and Shutdown report success as a bool, while RunComTest's arguments also
        /// carry a callback.
        /// </summary>
        bool RunComTest(ComTestCallArguments arguments);
        void Save(SaveCallArguments arguments);
        void SendToAll(SendToAllCallArguments arguments);
        void CancelSendToAll(CancelSendToAllCallArguments prmArguments);
        bool Shutdown();
        void SystemLocked(int houseNumber);
        /// <summary>
        /// The only member returning a Task, so callers must await it to obtain the site map.
        /// </summary>
        Task<Dictionary<int, clsSiteMapItem>> GetSiteMapping();
        Dictionary<int, Dictionary<int, string>> GetHistoryTables(GetHistoryTablesCallArguments getHistoryTablesCallArguments);
        /// <summary>
        /// Returns the same house information in two shapes: name-value pairs here, or a DataTable
        /// from GetHouseInfoDT.
        /// </summary>
        Dictionary<string, string> GetHouseInfo(int HouseNumber);
        DataTable GetHouseInfoDT(int HouseNumber);

        #endregion Methods
    }
}
