/*
 * Adapts an RNBL service and a controller manager, both taken from the bootstrapper singleton, to
 * the IRNBLEngine interface. Service events are subscribed in the constructor, converted with the
 * ToInterface extension methods and raised again as this engine's events, with exceptions logged
 * rather than thrown back to the service. Requests such as GetTable, Save and GetControllerStatus
 * forward the fields of their call arguments to the service or manager and answer through the
 * callback carried in those arguments. The parameterised farm scans and rescans share a
 * running-scan counter and a ready flag. GetSiteControllersInfo blocks until that flag is set,
 * either by the service's ready event or by the last running scan ending.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Velvono.Interfaces;
using Element.Common.Interfaces;
using Element.Common.Models;
using Velvono.Interfaces.Models;
using RNBLNext.Bootstrap;
using DalnoMex;
using RNBLNext.Interface.Extensions;
using HouseScan = Element.Common.Models.HouseScan;

namespace RNBLNext.Interface
{
    public class clsRNBLEngine : IRNBLEngine
    {
        #region Variables
        private eInterfaceConfiguration _Touch;
        private GUIConfig _GuiObj;
        private int _numberHousesToSearch;
        private readonly IRnblService _RnblService;
        private readonly IControllerManager _ControllerManager;
        private readonly IRnblLoggerService _Logger;
        #endregion
        #region Events
        public event OnAlarmChangedEventHandler OnAlarmChanged;
        public event OnControllerDTChangedEventHandler OnControllerDTChanged;
        public event OnSystemLockedOKEventHandler OnSystemLockedOK;
        public event OnMenuChangeEventHandler OnMenuChange;
        public event OnSystemNotificationEventHandler OnSystemNotification;
        public event OnTempReminderMsgShowEventHandler OnTempReminderMsgShow;
        public event OnWarningMsgShowEventHandler OnWarningMsgShow;
        public event OnSystemStateChangedEventHandler OnSystemStateChanged;
        public event OnSiteControllersReadyEventHandler OnSiteControllersReady;
        public event OnScanProgressEventHandler OnScanProgress;
        public event OnSiteMappingChangeEventHandler OnSiteMappingChange;
        public event OnSendToAllStatusEventHandler OnSendToAllStatus;
        public event OnTableExitEditModeEventHandler OnTableExitEditMode;
        public event OnControllerLockChangedEventHandler OnControllerLockChanged;
        public event OnSystemConfigChangeEventHandler OnSystemConfigChange;
        public event OnHousesFoundEventHandler OnHousesFound;
        public event OnSwitchesChangedEventHandler OnSwitchesChanged;
        
        public event OnSystemUnLockedOKEventHandler OnSystemUnLockedOK;
        public event OnUnitsChangedEventHandler OnUnitsChanged;
        public event OnTouchReadyEventHandler OnTouchReady;
        public event OnKeepAliveEventHandler OnKeepAlive;
        #endregion
        #region Properties
        public string Name => "RNBL Next";
        public GUIConfig GUIConfigSet { get; set; }
        #endregion
        /// <summary>
        /// Chains to the two-argument constructor first, so the dependencies are resolved and the
        /// service events subscribed before the house count is stored.
        /// </summary>
        public clsRNBLEngine(eInterfaceConfiguration touch, GUIConfig guiObj, int numberHousesToSearch) : this(touch, guiObj)
        {
            _numberHousesToSearch = numberHousesToSearch;
        }
        /// <summary>
        /// Starts false, so GetSiteControllersInfo waits until the service reports its controllers
        /// ready or a scan started here finishes. It is written from event handlers and scan
        /// continuations and polled on whatever thread calls GetSiteControllersInfo.
        /// </summary>
        bool _SiteControllersReady = false;
        int _ScansOn = 0; // the scans asked for here that have not ended: once none is on, the site info is what they loaded, also when none told it ready
        /// <summary>
        /// Resolves the logger, service and manager from Bootstrapper.Instance, so the bootstrapper
        /// must be set up before an engine is constructed. The subscriptions below forward only
        /// events the service raises after this point.
        /// </summary>
        public clsRNBLEngine(eInterfaceConfiguration touch, GUIConfig guiObj)
        {
            _Touch = touch;
            _GuiObj = guiObj;
            GUIConfigSet = guiObj;
            _Logger = RNBLNext.Bootstrap.Bootstrapper.Instance.Logger;
            _RnblService = RNBLNext.Bootstrap.Bootstrapper.Instance.RnblService;
            _ControllerManager = RNBLNext.Bootstrap.Bootstrapper.Instance.ControllerManager;
            _RnblService.OnScanProgress += _RnblService_OnScanProgress;
            _RnblService.OnSiteControllersReady += _RnblService_OnSiteControllersReady;
            _RnblService.OnSystemStateChanged += _RnblService_OnSystemStateChanged;
            _RnblService.OnAlarmChanged += _RnblService_OnAlarmChanged;
            _RnblService.OnMenuChange += _RnblService_OnMenuChange;
            _RnblService.OnSystemNotification += _RnblService_OnSystemNotification;
            _RnblService.OnSiteMappingChange += _RnblService_OnSiteMappingChange;
        }

        private void _RnblService_OnSiteMappingChange(Dictionary<int, SiteMapItem> dictionary)
        {
            try
            {
                // Each forwarding handler wraps both the conversion and the subscriber calls in
                // one try block. An exception thrown by a subscriber is therefore logged by its
                // message only and never reaches the service that raised the event.
                OnSiteMappingChange?.Invoke(this, dictionary.ToInterface());
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        private void _RnblService_OnSystemNotification(int houseNumber, int roomNumber, string tokenId, List<SystemNotification> lsNotification)
        {
            try
            {
                var res = lsNotification.ToInterface();
                OnSystemNotification?.Invoke(this, houseNumber, roomNumber, tokenId, res);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        private void _RnblService_OnMenuChange(int houseNumber, int roomNumber, Element.Common.Models.MenuItem menu)
        {
            try
            {
                var res = menu.ToInterface();
                OnMenuChange?.Invoke(this, houseNumber, roomNumber, res);

            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }
        

        private void _RnblService_OnAlarmChanged(int houseNumber, int roomNumber, List<Element.Common.Models.AlarmData> lsAlarm)
        {
            try
            {
                var res = lsAlarm.ToInterface();
                OnAlarmChanged?.Invoke(this, houseNumber, roomNumber, res);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        private void _RnblService_OnSystemStateChanged(eSystemStates enumNewState)
        {
            try
            {
                OnSystemStateChanged?.Invoke(this, enumNewState);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        /// <summary>
        /// The flag is set and the dictionary converted before the 300 ms delay. A waiting
        /// GetSiteControllersInfo call can therefore return before subscribers of
        /// OnSiteControllersReady are notified. Because the handler is async void, the service's
        /// raise call returns at the await rather than after the subscribers have run.
        /// </summary>
        private async void _RnblService_OnSiteControllersReady(Dictionary<int, ControllerLayout> siteControllers)
        {
            try
            {
                _SiteControllersReady = true;
                var controllers = siteControllers.ToInterface();
                await Task.Delay(300); // delay to get ui ready
                OnSiteControllersReady?.Invoke(this, controllers);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        private void _RnblService_OnScanProgress(int houseNumber, int roomNumber, HouseScan houseScan)
        {
            try
            {
                var res = houseScan.ToInterface();
                OnScanProgress?.Invoke(this, houseNumber, roomNumber, res);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
        }

        /// <summary>
        /// The counter is raised before the flag is cleared, and it is lowered only after the
        /// service call ends, whether it succeeds or throws. Example: two overlapping scans take
        /// the count 0→1→2. When the first ends the count drops to 1 and the flag stays false. When
        /// the second ends the count drops to 0 and the flag turns true. As async void, this
        /// returns to the caller at the first await.
        /// </summary>
        public async void InitializeFarm(int numberOfHouses)
        {
            Interlocked.Increment(ref _ScansOn);
            _SiteControllersReady = false;
            try
            {
                await _RnblService.InitializeFarm(numberOfHouses);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
            // This runs after the catch block, so a failed scan still lowers the count and can
            // release waiting GetSiteControllersInfo callers.
            if (Interlocked.Decrement(ref _ScansOn) == 0)
                _SiteControllersReady = true;
        }

        /// <summary>
        /// This uses the same counter and flag bookkeeping as the house-count overload, but asks
        /// the service to scan only the listed house numbers.
        /// </summary>
        public async void InitializeFarm(List<int> houseNumbersToScan)
        {
            Interlocked.Increment(ref _ScansOn);
            _SiteControllersReady = false;
            try
            {
                await _RnblService.InitializeFarm(houseNumbersToScan);
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.Message);
            }
            if (Interlocked.Decrement(ref _ScansOn) == 0)
                _SiteControllersReady = true;
        }

        public async void GetTable(GetTableCallArguments args )
        {
            try
            {
                var requestId = args.RequestID;
                // The remap changes args.MenuID itself, so the callback below receives 0, not 2.
                if (args.MenuID == 2) // the basic bottom menu is requested as the bottom menu
                    args.MenuID = 0;
                var retArgs = await _RnblService.GetTableAsync(requestId, args.TokenID, args.TargetHouseNumber, args.TargetRoomNumber, args.MenuID, args.ClientLanguageIndex, args.IsIgnoreCache, args.IsForExportData);
                // A null reply from the service is reported as API_ERROR with no dataset. A
                // non-null reply maps its Succeeded flag to API_SUCCESS or API_ERROR.
                if (null == retArgs)
                    args.ResponseCallBack(eRNBLResult.API_ERROR, args.TargetHouseNumber, args.TargetRoomNumber, args.MenuID, requestId, null);
                else
                {
                    var rnblResult = retArgs.Succeeded ? eRNBLResult.API_SUCCESS : eRNBLResult.API_ERROR;
                    var dataset = retArgs.DataSet?.ToInterface();
                    args.ResponseCallBack(rnblResult, args.TargetHouseNumber, args.TargetRoomNumber, args.MenuID, requestId, dataset);
                    // The converted dataset is disposed as soon as the callback returns, so a
                    // callback must copy anything it needs to keep.
                    dataset?.Dispose();
                }
            }
            catch (Exception ex)
            {
                // Failures are logged with the full exception text. When that happens the callback
                // is not invoked at all.
                _Logger.Error(ex.ToString());
            }
        }

        /// <summary>
        /// The loop sleeps 5 ms at a time on the caller's thread and has no time limit. It returns
        /// only after the service reports ready or the last running scan ends; after that the
        /// manager's current info is read and always reported as API_SUCCESS.
        /// </summary>
        public void GetSiteControllersInfo(GetSiteControllersInfoCallArguments arguments)
        {
            while(!_SiteControllersReady)
            {
                Thread.Sleep(5);
            }
            var res = _ControllerManager.GetSiteControllerInfo();
            // A missing result raises an exception to the caller instead of invoking the callback
            // with an error result.
            if (null == res)
                throw new Exception("Error: No SiteControlleInfo found!");

            var dataSet = res.DataSet.ToInterface();
            var HouseDictionary = res.HouseStatusDictionary.ToInterface();

            arguments.ResponseCallback(eRNBLResult.API_SUCCESS, arguments.RequestID, dataSet, HouseDictionary);
        }

        public void InitializeFarm()
        {

        }

        public void Dispose()
        {
        }

        public bool Shutdown()
        {
            return true;
        }
        public void ReScanFarm()
        {
        }

        public void SaveFarmHouses(List<int> houseNumbers)
        {
            _RnblService.SaveFarmHouses(houseNumbers);
        }

        /// <summary>
        /// This shares the scan counter with InitializeFarm: the flag is cleared at the start and
        /// set again when the count returns to zero after ScanFarm completes.
        /// </summary>
        public async void ReScanFarm(int numberOfHouses)
        {
            Interlocked.Increment(ref _ScansOn);
            _SiteControllersReady = false;
            await _RnblService.ScanFarm(numberOfHouses, true);
            if (Interlocked.Decrement(ref _ScansOn) == 0)
                _SiteControllersReady = true;
        }
        /// <summary>
        /// This uses the same counter bookkeeping as the house-count rescan, and it passes
        /// prmIsAllHousesRescan through to the service unchanged.
        /// </summary>
        public async void ReScanFarm(List<int> houseNumbersToScan, bool prmIsAllHousesRescan)
        {
            Interlocked.Increment(ref _ScansOn);
            _SiteControllersReady = false;
            await _RnblService.ScanFarm(houseNumbersToScan, true, prmIsAllHousesRescan);
            if (Interlocked.Decrement(ref _ScansOn) == 0)
                _SiteControllersReady = true;
        }
        /// <summary>
        /// The house's controller status is read from the manager and converted; the callback
        /// always receives API_SUCCESS.
        /// </summary>
        public void GetControllerStatus(GetControllerStatusCallArguments arguments)
        {
            var ctrl = _ControllerManager.GetController(arguments.TargetHouseNumber);
            var res = ctrl.ControllerStatus.ToInterface();
            arguments.ResponseCallBack(eRNBLResult.API_SUCCESS, arguments.TargetHouseNumber, arguments.TargetRoomNumber, arguments.RequestID, res);
        }

        public void GetControllerLayout(GetControllerMenuLayoutCallArguments arguments)
        {
            // The layout is fetched by house number, and only its Menu is converted and passed to
            // the callback.
            var layout = _RnblService.GetControllerLayout(arguments.HouseNumber);
            arguments.ResponseCallback(eRNBLResult.API_SUCCESS, arguments.HouseNumber, arguments.TargetRoomNumber, 
                layout.Menu.ToInterface(), arguments.RequestID);
        }
        public async void Save(SaveCallArguments arguments)
        {
            _Logger.Info($"Saving MenuId: {arguments.MenuID}");
            // A room number of -1 is sent to the service as room 0. The callback also receives 0,
            // because the arguments object itself is modified.
            if (arguments.TargetRoomNumber == -1)
                arguments.TargetRoomNumber = 0;
            bool res = await _RnblService.SendSetCommandAsync(
                arguments.RequestID, arguments.TargetHouseNumber, arguments.TargetRoomNumber, 
                arguments.DataToTransmit.ToRnbl(), arguments.MenuID, arguments.TokenID);
            // On failure this is default(eRNBLResult), the enum's zero value, not an explicit
            // error member. The same expression is repeated in the callback below, so the log and
            // the callback report the same result.
            var resultStr  = res ? eRNBLResult.API_SUCCESS : default(eRNBLResult);
            _Logger.Info($"Save MenuId: {arguments.MenuID} Status: {resultStr}");
            arguments.ResponseCallback(res ? eRNBLResult.API_SUCCESS : default(eRNBLResult), arguments.TargetHouseNumber, arguments.TargetRoomNumber, arguments.MenuID, arguments.RequestID);
        }

        public void SendToAll(SendToAllCallArguments arguments)
        {
        }

        public void CancelSendToAll(CancelSendToAllCallArguments prmArguments)
        {
        }

        public clsCheckValidationResult CheckValidition(CheckValidationCallArguments args)
        {
            DataTable dt = args.OriginTableData.Tables["Data"];
            dt.Rows[args.RowNumber][args.ColumnNumber] = args.Value;
            return new clsCheckValidationResult() { CheckValidationChanges = dt, ErrorCode = (eCheckValidErrorCodes)(-9997), ErrorMsg = "Not in range!!" };
        }
        public clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments args, object UserUnitSettings)
        {
            return new clsNumricMinMaxValueObject() { MinValue = "1", MaxValue = "999", Message = string.Empty };
        }

        /// <summary>
        /// Any exception is logged with its full text and turned into a null result, so callers
        /// must handle null as well as a dictionary.
        /// </summary>
        public async Task<Dictionary<int, clsSiteMapItem>> GetSiteMapping()
        {
            try
            {
                var dict = await _RnblService.GetSiteMapping();
                return dict.ToInterface();
            }
            catch (Exception ex)
            {
                _Logger.Error("error in GetSiteMapping: " + ex.ToString());
                return null;
            }
        }

        public Dictionary<string, int> GetSupportedLanguages()
        {
            // All Lang values except KEY and END_OF_LANGUAGE are included. Each one is keyed by
            // its enum name and mapped to its integer value.
            var languages = Enum.GetValues(typeof(Lang)).Cast<Lang>().Except(new List<Lang> { Lang.KEY, Lang.END_OF_LANGUAGE });
            return languages.ToDictionary(l => l.ToString(), l => (int)l);
        }

        public static List<string> GetAvailableBaudRates()
        {
            // The rates are a fixed list of strings in ascending numeric order, not a list queried
            // from hardware.
            return new List<string>() { "1200", "2400", "4800", "9600", "19200", "38400","56000", "57600", "115200" };
        }

        public static List<string> GetAvaliableComPorts()
        {
            // The scanner is set up for a serial transport and then queried for ports only.
            // PortsList is copied to a new list before sorting.
            var dvs = new clsDeviceScanner(false, false, "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD", "PQM_PNP_WITH_OPEN_FILE", 500) { CurrentModemQueryMethod = "PQM_PNP", TransportConnectionStatus = true, TransportPortIsOpen = true, SelectedConnectionType = Utilities.TransportDevices.Serial };
            dvs.QuerySystemPortsAndModem(clsDeviceScanner._MODEMS_PORTS_SCAN.Port, "", false);
            var l = dvs.PortsList.ToList() ;
            // The default string comparison sorts by text, not by number. For example, "COM10"
            // comes before "COM2".
            l.Sort();
            return l;
        }

        public void InitializeTouch()
        { }

        public void ConfirmSwitchChanges(int houseNumber)
        { }

        public void ConfirmTempReminder(int houseNumber)
        { }

        public void ConfirmWarning(int houseNumber)
        { }

        public bool CancelHouseScan()
        {
            return false;
        }

        public void LogIn(int houseNumber, string userName, string password)
        { }
        public void SystemLocked(int houseNumber)
        { }

        public bool RunComTest(ComTestCallArguments arguments)
        {
            return true;
        }

        public Dictionary<int, Dictionary<int, string>> GetHistoryTables(GetHistoryTablesCallArguments prmGetHistoryTablesCallArguments)
        {
            return null;
        }

        /// <summary>
        /// Every value is returned as a string: room counts and the device model type are converted
        /// with ToString, and FarmName is always empty.
        /// </summary>
        public Dictionary<string, string> GetHouseInfo(int prmHouseNumber)
        {
            var ctrl = _ControllerManager.GetController(prmHouseNumber);
            var cache = _ControllerManager.GetController(prmHouseNumber)?.Cache;
            var ret = new Dictionary<string, string>() {
                { "FarmName" , string.Empty},
                { "ControllerType" , ctrl.ControllerLayout.ControllerInfo.strControllerType},
                { "ControllerVersion" , ctrl.ControllerVersion},
                { "NumberOfRooms" , ctrl.NumberOfRooms.ToString()},
                { "RoomNumber" , ctrl.RoomNumber.ToString()},
                {"ExportDataVersion", "1" },// !!!  IMPORTANT  !!! change with templates updates of exportdata tables!
                { "ControllerTypeId" , ctrl.DeviceModelType.ToString()}
            };
            return ret;
        }

        public DataTable GetHouseInfoDT(int prmHouseNumber)
        {
            return null;
        }
    }
    public class TODO
    {
        public TODO() { }
    }
}
