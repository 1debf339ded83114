/*
 * Scans a farm for house controllers through the HAL service, prepares each controller and then
 * hands cached data to subscribers through events. A public ScanFarm or InitializeFarm call goes
 * to ScanFarmInternalAsync. That method runs one of the two SearchHouses overloads, which do a net
 * search, refresh the site map and prepare each house with CheckNetVersion and
 * SetControllerLayout. It then replays each controller's cached dashboard, alarm and hot tables as
 * menu-change events and starts one long-running background task that polls the tables the user is
 * viewing. Houses that fail preparation go to WatchController. The state shared across these steps
 * is the _Sync lock, the _IsRescanOn flag, m_MySystemState, the background-task fields and the
 * controller manager's dictionaries. A controller must be registered and have ControllerMDTVersion
 * set before its layout or data is loaded, because every metadata lookup matches on the first four
 * characters of that version.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Delegates;
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.RNBLNext.Std.Extensions;
using Element.RNBLNext.Std.Models;
using Base.Extensions;
using Base.DataStructures;
using System.Threading;
using Velvono.Interfaces.Models;
using System.Diagnostics;
using static System.String;


namespace Element.RNBLNext.Services
{
    // ReSharper disable once InconsistentNaming
    public partial class RnblService : IRnblService
    {
        // region private fields
        #region private fields

        private readonly IHalService _HalService;
        /// <summary>
        /// Writes log lines at Debug, Info and Error level, each prefixed with the class and method
        /// name.
        /// </summary>
        private readonly IRnblLoggerService _Logger;
        private readonly IMetaDataService _MetaDataService;
        private readonly IDataConverterService _DataConverterService;
        private readonly IControllerManager _ControllerManager;
        private readonly IConfigurationService _ConfigurationService;
        private ConnectionStatusTimer _ConnectionStatusTimer;

        /// <summary>
        /// Dashboard timers keyed by a pair of integers. Tuple keys compare by value, so a pair
        /// built separately with the same two numbers finds the same entry.
        /// </summary>
        private readonly Dictionary<Tuple<int, int>, DashboardTimer> _DashboardTimers =
            new Dictionary<Tuple<int, int>, DashboardTimer>();

        /// <summary>
        /// Active-alarm timers, keyed by an integer pair in the same way as the dashboard timers.
        /// </summary>
        private readonly Dictionary<Tuple<int, int>, ActiveAlarmsTimer> _ActiveAlarmsTimers =
            new Dictionary<Tuple<int, int>, ActiveAlarmsTimer>();

        /// <summary>
        /// Set under _Sync when a scan starts. It is cleared when a search fails and again at the
        /// end of ScanFarmInternalAsync, and while it is set any further scan request returns at
        /// once.
        /// </summary>
        private bool _IsRescanOn;
        /// <summary>
        /// Denominator of the per-house progress percentage. The count overload of SearchHouses
        /// sets it to the site-map size, and the list overload sets it to the number of houses
        /// requested.
        /// </summary>
        private int _NumberOfHousesToSearch;
        /// <summary>
        /// Holds the list passed to SaveFarmHouses as the same reference, so later changes the
        /// caller makes to that list show here.
        /// </summary>
        private List<int> _HouseNumbersToScan;
        /// <summary>
        /// The background task reads -1 here as "no menu in view". ScanFarmInternalAsync raises
        /// per-table alarm refresh events only when this equals the controller's Access room.
        /// </summary>
        private int _LastMenuRequest;

        /// <summary>
        /// The last site map accepted. UpdateSiteMapInternal swaps the whole dictionary for a new
        /// one only when it finds a difference.
        /// </summary>
        private Dictionary<int, SiteMapItem> _SiteMapDictionary = new Dictionary<int, SiteMapItem>();
        /// <summary>
        /// Guards the check-and-set of _IsRescanOn. ValidateCache also holds it while it resolves
        /// metadata and starts its polling task.
        /// </summary>
        private readonly object _Sync = new object();
        /// <summary>
        /// Numerator of the per-house progress percentage. It is reset to zero at the start of each
        /// SearchHouses run.
        /// </summary>
        private int _NumberOfHousesToSearchCount = 0;
        private bool _CanContinueScan = false;

        /// <summary>
        /// Cancelling this source stops ValidateCache's polling loop at its next check, which comes
        /// before each table pass, each hot table and each retry.
        /// </summary>
        private CancellationTokenSource _dashBoardCancellationTokenSource = new CancellationTokenSource();
        private CancellationToken _dashBoardCancellationToken;
        private Task _dashBoardCollectorTask;

        /// <summary>
        /// The background polling task. Only the task stored here may keep looping, because the
        /// loop compares its own Id with this field on every pass.
        /// </summary>
        private Task m_backgroundScanTask = null;
        /// <summary>
        /// Set to true by the background task when it starts. SearchHouses sets it to false to make
        /// the running task leave its loop.
        /// </summary>
        private bool m_bIsBackgroundScanTaskRunning = false;
        /// <summary>
        /// Set when WatchController receives the pair (-1, null).
        /// </summary>
        private bool m_bIsFullScanInBackgroundScheduled = false;
        private bool m_bIsBackgroundScan = false;

        private bool _ConnectionStatusTimer_PingEvent_IsRunning = false;
        #endregion

        // regionEnd private fields

        // region c'tor
        #region c'tor


        public RnblService(IHalService halService, IRnblLoggerService rnblLogger, IMetaDataService metaDataService,
            IDataConverterService dataConverterService, IControllerManager controllerManager, IConfigurationService configurationService)
        {
            // Stores the six collaborators. Every other method reaches the controllers, metadata,
            // HAL traffic and configuration through these fields.
            _HalService = halService;
            _Logger = rnblLogger;
            _MetaDataService = metaDataService;
            _DataConverterService = dataConverterService;
            _ControllerManager = controllerManager;
            _ConfigurationService = configurationService;
            // HAL system notifications are forwarded to this service's own subscribers, and the
            // service listens to its own state event so that m_MySystemState follows every state
            // raised through it.
            _HalService.OnSystemNotification += RaiseOnSystemNotification;
            OnSystemStateChanged += RnblService_OnSystemStateChanged;
            _Logger.Debug("RNBLNext-RnblService-Constructor - stacktrace::::" + TeldaRo.cTeldaRo.getStackTrace());
        }
        #endregion

        // regionEnd c'tor
        
        // region IRnblService members
        #region IRnblService members

        public event OnSystemStateChangedEventHandler OnSystemStateChanged;

        /// <summary>
        /// The background loop does its work only while this is Ready. SearchHouses and
        /// ScanFarmInternalAsync assign Ready directly, without raising OnSystemStateChanged.
        /// </summary>
        private eSystemStates m_MySystemState;
        /// <summary>
        /// Records the new state and logs it together with the keys of the failed controllers, for
        /// example "3,7" when houses 3 and 7 are in FailedControllers.
        /// </summary>
        private void RnblService_OnSystemStateChanged(eSystemStates enumNewState)
        {
            m_MySystemState = enumNewState;
            _Logger.Info("RNBLNext-RnblService-RnblService_OnSystemStateChanged-(m_SystemState:" + m_MySystemState.ToString() + ") (FailedControllers:" + string.Join(",", _ControllerManager.FailedControllers.Select( e => e.Key).ToList()) + ")");
            // Only when the new state equals the enum value 11 does the handler also log a stack
            // trace.
            eSystemStates p = (eSystemStates)(11);
            if (m_MySystemState == p)
            {
                _Logger.Debug("RNBLNext-RnblService-RnblService_OnSystemStateChanged- stacktrace::::" + TeldaRo.cTeldaRo.getStackTrace());
            }
        }
        public event OnSiteControllersReadyEventHandler OnSiteControllersReady;

        /// <summary>
        /// Delegates to LoadSiteMapping. The SearchHouses overloads treat a null result as a failed
        /// scan.
        /// </summary>
        public async Task<Dictionary<int, SiteMapItem>> GetSiteMapping()
        {
            return await LoadSiteMapping();
        }

        /// <summary>
        /// Same path as ScanFarm(int): the count is passed to ScanFarmInternalAsync, where only a
        /// positive value selects the search by count.
        /// </summary>
        public async Task InitializeFarm(int numberOfHouses)
        {
            _Logger.Debug("RNBLNext-RnblService-InitializeFarm-numberOfHouses:" + numberOfHouses + " - stacktrace ::::" + TeldaRo.cTeldaRo.getStackTrace());
            await ScanFarmInternalAsync(numberOfHouses: numberOfHouses);
        }

        public event OnScanProgressEventHandler OnScanProgress;

        public event OnAlarmChangedEventHandler OnAlarmChanged;

        public event OnMenuChangeEventHandler OnMenuChange;

        public event OnSystemNotificationEventHandler OnSystemNotification;

        public event OnSiteMappingChangeEventHandler OnSiteMappingChange;

        /// <summary>
        /// Sends the language index first, and if that fails the caller gets an empty response
        /// carrying only requestId. Otherwise the menu id becomes a table name through the metadata
        /// service, an empty string when unknown, and the call goes to the overload that reads by
        /// table name with the cache and export flags.
        /// </summary>
        public async Task<RnblResponseEventArgs> GetTableAsync(string requestId, string tokenId, int houseNum, int roomNum, int menuId, int languageInx = 0, bool isIgnoreCache = false, bool IsForExportData = false)
        {
            GetResponseEventArgs response = await _HalService.SendLanguageInxCommandAsync(NewId(), languageInx);

            if (response == null || !response.Succeeded)
            {
                return new RnblResponseEventArgs(requestId);
            }

            string tableName = _MetaDataService.GetTableNameFromMenuId(houseNum, roomNum, menuId) ?? "";
            return await GetTableAsync(requestId, tokenId, houseNum, roomNum, tableName, isIgnoreCache, IsForExportData);            
        }

        /// <summary>
        /// Reads the table straight from the HAL service, bypassing the cache, and converts it to
        /// an RnblDataSet tagged with the house, room and table name.
        /// </summary>
        public async Task<RnblResponseEventArgs> GetDataSetTestAsync(string requestId, int houseNum, int roomNum, string tableName, string tokenId = "")
        {
            GetResponseEventArgs getresponse = await _HalService.SendGetCommandAsync(NewId(), tableName, houseNum, roomNum, tokenId, true);
            HalTable hal = getresponse.Table;
            return new RnblResponseEventArgs(requestId, null, houseNum, await _DataConverterService.ConvertHalToRnblDataSet(hal, false), roomNum, true, tableName);
        }

        /// <summary>
        /// Scans by house count. resScan is not passed on, so the call behaves the same for either
        /// value.
        /// </summary>
        public async Task ScanFarm(int numberOfHouses, bool resScan = false)
        {
            _Logger.Debug("RNBLNext-RnblService-ScanFarm - numberOfHouses:" + numberOfHouses + " - stacktrace::::" + TeldaRo.cTeldaRo.getStackTrace());

            await ScanFarmInternalAsync(numberOfHouses: numberOfHouses);            
        }

        /// <summary>
        /// Passes false for prmIsAllHousesRescan, so SearchHouses finishes without its final 100
        /// percent Scan End event and subscribers see only the per-house progress.
        /// </summary>
        public async Task InitializeFarm(List<int> houseNumbersToScan)
        {
            _Logger.Debug("RNBLNext-RnblService-InitializeFarm - houseNumbersToScan:" + formatList(houseNumbersToScan) + " - stacktrace::::" + TeldaRo.cTeldaRo.getStackTrace());
            await ScanFarmInternalAsync(houseNumbersToScan: houseNumbersToScan, prmIsAllHousesRescan: false); // default = not rescan

        }

        /// <summary>
        /// Forwards the list and both flags unchanged to ScanFarmInternalAsync.
        /// </summary>
        public async Task ScanFarm(List<int> houseNumbersToScan, bool resScan = false, bool prmIsAllHousesRescan = true)
        {
            _Logger.Debug("RNBLNext-RnblService-ScanFarm - houseNumbersToScan:" + formatList(houseNumbersToScan) + " - stacktrace::::" + TeldaRo.cTeldaRo.getStackTrace());
            await ScanFarmInternalAsync(houseNumbersToScan: houseNumbersToScan, resScan: resScan, prmIsAllHousesRescan: prmIsAllHousesRescan);
        }

        public void SaveFarmHouses(List<int> houseNumbers)
        {
            _HouseNumbersToScan = houseNumbers;
        }

        /// <summary>
        /// Returns null, after logging an error, when no controller is registered for the house.
        /// </summary>
        public ControllerLayout GetControllerLayout(int houseNum)
        {
            return GetControllerLayoutInternal(houseNum);
        }

        /// <summary>
        /// Writes a data set to a controller as a set command made of the table name, an underscore
        /// and the converted data. On success it marks the cached table dirty, so the next read
        /// goes to the controller. It then re-reads every table that the metadata lists as affected
        /// by a set point on that table and raises one Table End progress event at "50" for each. A
        /// failed set returns false before any cache change.
        /// </summary>
        public async Task<bool> SendSetCommandAsync(string requestId, int houseNumber, int roomNumber, DataSet dataSet, int menuId, string tokenID = "")
        {
            var controller = _ControllerManager.GetController(houseNumber);
            var tableName = _MetaDataService.GetTableNameFromMenuId(houseNumber, roomNumber, menuId);
            var setCommand = tableName + '_' + (await _DataConverterService.ConvertRnblToHalDataSet(dataSet));
            var result = (await _HalService.SendSetCommandAsync(NewId(), setCommand, controller.Id, roomNumber, tokenID));
            if (!result.Succeeded)
                return false;
            CacheOf(controller, roomNumber).SetDirty(tableName);


            // Picks the metadata entry whose key contains the version prefix. For
            // ControllerMDTVersion "_T44_V12" that prefix is "_T44". When nothing matches,
            // FirstOrDefault returns a default pair whose Key is null, and the next check stops
            // there.
            var setPointAffectedTables = _MetaDataService.ControllersSetPointAffectedTablesDictionary.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4)));

            if (setPointAffectedTables.Key != null && setPointAffectedTables.Value.TryGetValue(tableName, out var affectedTablesText))
            {
                // The affected tables are stored as comma-separated text. "Alarms, Temp,," becomes
                // "Alarms" and "Temp": each name is trimmed and empty names are dropped.
                var affectedTables = affectedTablesText.Split(',').Select(s => s.Trim()).Where(s => s.IsNotEmpty());

                foreach (var affectedTable in affectedTables)
                {

                    // get the data
                    var getTableResponse = await GetTableAsync(Guid.NewGuid().ToString(), "", controller.Id, roomNumber, affectedTable);

                    OnScanProgress?.Invoke(controller.Id, roomNumber,
                        new HouseScan(controller.Id, roomNumber, ScanUpdateType.Table,
                            ScanUpdateResult.End, ScanUpdateMessage.CostumeMessage, "50", ""));
                }

            }
            return true;
        }

        #endregion
        // regionEnd IRnblService members

        // region private methods
        #region private methods

        #region convert

        private void ClearAndFormatDisplayValues(ref HalTable halTable)
        {
            foreach (var halRow in halTable)
            {
                var value = halRow.Value;
                if (value.ToUpper().Contains("LANG"))
                    halRow.Value = "0";

                switch (halRow.UnitType)
                {
                    case "UT_Time":
                        if (value.Contains(":"))
                            halRow.Value = value.FromTimeToNum();
                        break;
                }
            }
        }

        /// <summary>
        /// Copies value into the row unless it contains "Heater" or "Timer " (with the trailing
        /// space) or equals "------". UT_Time and UT_Date rows are then converted from value
        /// regardless of that filter, so the filter only affects rows of other unit types.
        /// </summary>
        private void HandleSpecialTables(ref HalDataItem halRow, string value)
        {
            if (!value.Contains("Heater") && !value.Contains("Timer ") && !value.Equals("------"))
            {
                halRow.Value = value;
            }
            switch (halRow.UnitType)
            {
                case "UT_Time":
                    halRow.Value = value.FromTimeToNum();
                    break;
                case "UT_Date":
                    halRow.Value = value.UtDateToDos();
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Replaces the stored map and raises OnSiteMappingChange in any of these cases: no map is
        /// stored yet, the counts differ, an old key is missing from the new map, or an item's
        /// Compare returns false. With equal counts and every old key present, the key sets match.
        /// For example, old {1,2} and new {1,3} is caught when key 2 is missing. When nothing
        /// differs, the old instance is kept and no event is raised.
        /// </summary>
        private void UpdateSiteMapInternal(Dictionary<int, SiteMapItem> dict)
        {



            if (_SiteMapDictionary == null || _SiteMapDictionary.Count != dict.Count)
            {
                _SiteMapDictionary = dict;
                OnSiteMappingChange?.Invoke(dict);
                return;
            }

            foreach (var item in _SiteMapDictionary)
            {

                // For a missing key, FirstOrDefault returns a default pair whose Value is null,
                // and the next check treats that as a removed house.
                var checkItem = dict.FirstOrDefault(x => x.Key == item.Key).Value;
                if (checkItem == null)
                {
                    _SiteMapDictionary = dict;
                    OnSiteMappingChange?.Invoke(dict);
                    return;
                }

                if (item.Value.Compare(checkItem))
                    continue;

                _SiteMapDictionary = dict;
                OnSiteMappingChange?.Invoke(dict);
                return;

            }
        }

        /// <summary>
        /// Finds houses by count and prepares every house in the returned site map. The progress
        /// events use -1 for house and room to mean the whole scan. They run at 0 on start, 25
        /// after the net search, per-house percentages, and 100 at the end or on failure. Returns
        /// false on a timeout, a gateway failure or no site map; otherwise true, even when some
        /// houses failed and went to WatchController.
        /// </summary>
        private async Task<bool> SearchHouses(int numberOfHouses)
        {

            // The old background task is only let go: the flag is cleared and the reference
            // dropped. It is neither awaited nor cancelled, and it leaves its loop on its next
            // pass, when it sees the flag or the Id mismatch.
            if (m_backgroundScanTask != null)
            {
                m_bIsBackgroundScanTaskRunning = false;
                m_backgroundScanTask = null;
            }

            m_MySystemState = eSystemStates.Ready;

            _Logger.Debug("m_SystemState:" + m_MySystemState.ToString());

            _Logger.Debug("RNBLNext-RnblService-SearchHouses-with-numberOfHouses:" + numberOfHouses.ToString() + "");

            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.Start,
                ScanUpdateMessage.Searching, "0",
                ""));

            var result =
                await
                    _HalService.SendNetSearchAsync(NewId(), numberOfHouses, true);

            // A null result is reported as a timeout. Both outcomes end the scan at "100" with a
            // Timeout message.
            if (result == null || result.GwResult == GwResult.Timeout)
            {
                _Logger.Error("RNBLNext-RnblService-SearchHouses-with-numberOfHouses:" + numberOfHouses.ToString() + "-result:" + result?.GwResult);
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Timeout, "100", ""));
                return false;
            }
            if (result.GwResult == GwResult.Failed)
            {
                _Logger.Info("RNBLNext-RnblService-SearchHouses-with-numberOfHouses:" + numberOfHouses.ToString() + "-result:" + result.GwResult);
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Failed, "100", ""));
                return false;
            }

            // The "25" step carries the HAL result message on to subscribers.
            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Success, "25", result.Message));

            var dict = await GetSiteMapping();
            if (dict == null)
            {
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Failed, "100", ""));
                return false;
            }

            UpdateSiteMapInternal(dict);
            _Logger.Info("RNBLNext-RnblService-SearchHouses-with-numberOfHouses:" + numberOfHouses.ToString() + "- siteMap size:" + dict.Count);

            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.Start,
                ScanUpdateMessage.InitializeNetscan, "25", ""));
            _NumberOfHousesToSearch = dict.Count;
            _NumberOfHousesToSearchCount = 0;
            int i = 0;
            // A house whose cache was not loaded has its controller slot cleared and its net
            // version checked. A house that fails that check or SetControllerLayout goes to
            // WatchController and is left out of the count, so with a failure the per-house
            // percentage never reaches 100.
            foreach (var kv in dict)
            {
               

                await LoadController(kv.Key, out bool isCacheLoaded);

                if (!isCacheLoaded)
                {
                    _ControllerManager.SetController(kv.Key, null);
                    if (!await CheckNetVersion(kv.Value.Controller)) { WatchController(new KeyValuePair<int, Controller>(kv.Key, kv.Value.Controller)); continue; }
                }
                if (!await SetControllerLayout(kv.Value.Controller)) { WatchController(new KeyValuePair<int, Controller>(kv.Key, kv.Value.Controller)); continue; }

                _NumberOfHousesToSearchCount++;
                // Integer percentage: with 3 houses in the map, the second success gives 2*100/3 =
                // 66.
                RaiseOnScanProgress(kv.Key, -1, new HouseScan(kv.Key, -1, ScanUpdateType.House, ScanUpdateResult.Start,
                    ScanUpdateMessage.InitializeNetscan,
                    ((_NumberOfHousesToSearchCount * 100) / _NumberOfHousesToSearch).ToString()));
                i++;


            }
            m_MySystemState = eSystemStates.Ready;
            _Logger.Debug("m_SystemState:" + m_MySystemState.ToString());
            _Logger.Debug("_ControllerManager.Controllers.Count msg4=:"+ _ControllerManager.Controllers.Count);
            _Logger.Debug("_ControllerManager.FailedControllers.Count msg5=:" + _ControllerManager.FailedControllers.Count);

            // The closing Success event at "100" is always raised here, including when every house
            // failed preparation.
            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End,
                ScanUpdateMessage.Success, "100", ""));
            return true;

        }

        /// <summary>
        /// Same flow as the count overload, with four differences. The net search is sent the
        /// explicit list and false. Only mapped houses that were requested are handled. Houses
        /// already Connected are counted without being reloaded. The final Scan End event is raised
        /// only when prmIsAllHousesRescan is true.
        /// </summary>
        private async Task<bool> SearchHouses(ICollection<int> houseNumbersToScan, bool prmIsAllHousesRescan)
        {
            if (m_backgroundScanTask != null)
            {
                m_bIsBackgroundScanTaskRunning = false;
                m_backgroundScanTask = null;
            }

            m_MySystemState = eSystemStates.Ready;

            _Logger.Debug("m_SystemState:" + m_MySystemState.ToString());

            _Logger.Debug("RNBLNext-RnblService-SearchHouses-with-houseNumbersToScan-count:" + houseNumbersToScan.Count.ToString() + "-houseNumbersToScan:" + formatList(houseNumbersToScan?.ToList()) + ")");
            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.Start,
                ScanUpdateMessage.Searching, "0",
                ""));

            var result =
                await _HalService.SendNetSearchAsync(NewId(), houseNumbersToScan.ToList(), false);
                
            if (result == null || result.GwResult == GwResult.Timeout)
            {
                _Logger.Error("RNBLNext-RnblService-SearchHouses-with-houseNumbersToScan-result:" + result?.GwResult);
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Timeout, "100", ""));
                return false;
            }
            else if (result.GwResult == GwResult.Failed)
            {
                _Logger.Info("RNBLNext-RnblService-SearchHouses-with-houseNumbersToScan-result:" + result.GwResult);
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Failed, "100", ""));
                return false;
            }
            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Success, "25", result.Message));


            var dict = await GetSiteMapping();
            if (dict == null)
            {
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End, ScanUpdateMessage.Failed, "100", ""));
                return false;
            }

            UpdateSiteMapInternal(dict);
            _Logger.Info("RNBLNext-RnblService-SearchHouses-with-houseNumbersToScan-result:" + result.GwResult + "- dict size:" + dict.Count);

            RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.Start,
                ScanUpdateMessage.InitializeNetscan, "25", ""));

            // The denominator is the number of houses requested, not the number found. Asking for
            // [1,2,3] when the map holds only 1 and 2 gives 33 and 66 and never 100.
            _NumberOfHousesToSearch = houseNumbersToScan.Count;
            _NumberOfHousesToSearchCount = 0;

            foreach (var kv in dict.Where(kvp => houseNumbersToScan.Contains(kvp.Key)))
            {
                if (houseNumbersToScan != null && !houseNumbersToScan.Contains(kv.Key)) continue;

                // The per-house status is built from the device status code. Its MainStatus comes
                // from casting DeviceStatus to ScanUpdateMessage, so the two enums must share
                // their numeric values for the status to read correctly.
                var status = HouseScan.GetStatus(kv.Value.Controller.DeviceStatus.GetHashCode());
                _Logger.Debug("device status: " + kv.Value.Controller.DeviceStatus + "(" + kv.Value.Controller.DeviceStatus.GetHashCode() + ")");
                status.MainStatus = (ScanUpdateMessage)kv.Value.Controller.DeviceStatus;

                // Only houses not yet Connected are loaded and laid out again. Connected houses
                // keep their current controller, layout and cache.
                if (kv.Value.Controller.DeviceStatus != DeviceStatus.Connected)
                {
                    await LoadController(kv.Key, out bool isCacheLoaded);
                    if (!isCacheLoaded)
                    {
                        // only "remove" a controller with its existing connection type (gw or LAN-Mix)
                        _ControllerManager.SetController(kv.Key, null);
                        if (!await CheckNetVersion(kv.Value.Controller)) { WatchController(new KeyValuePair<int, Controller>(kv.Key, kv.Value.Controller)); continue; }

                    }
                    if (!await SetControllerLayout(kv.Value.Controller)) { WatchController(new KeyValuePair<int, Controller>(kv.Key, kv.Value.Controller)); continue; }
                }
                _NumberOfHousesToSearchCount++;
                RaiseOnScanProgress(kv.Key, -1, new HouseScan(kv.Key, -1, ScanUpdateType.House, ScanUpdateResult.Start,
                    ScanUpdateMessage.InitializeNetscan,
                    ((_NumberOfHousesToSearchCount * 100) / _NumberOfHousesToSearch).ToString(), "",status: status));
            }
            m_MySystemState = eSystemStates.Ready;
            _Logger.Debug("m_SystemState:" + m_MySystemState.ToString());

            _Logger.Debug("prmIsAllHousesRescan msg3=:" + prmIsAllHousesRescan.ToString());
            _Logger.Debug("_ControllerManager.Controllers.Count msg4=:"+ _ControllerManager.Controllers.Count);
            _Logger.Debug("_ControllerManager.FailedControllers.Count msg5=:" + _ControllerManager.FailedControllers.Count);
                Debug.WriteLine("-=prmIsAllHousesRescan msg3=:" + prmIsAllHousesRescan.ToString());
                Debug.WriteLine("-=_ControllerManager.Controllers.Count msg4=:" + _ControllerManager.Controllers.Count);
                Debug.WriteLine("-=_ControllerManager.FailedControllers.Count msg5=:" + _ControllerManager.FailedControllers.Count);
            // With false, as InitializeFarm(List) passes, subscribers receive no overall
            // completion event from this method.
            if (prmIsAllHousesRescan == true)
            {
                _Logger.Debug("entered if prmIsAllHousesRescan == true msg5=:" + prmIsAllHousesRescan.ToString());
                RaiseOnScanProgress(-1, -1, new HouseScan(-1, -1, ScanUpdateType.Scan, ScanUpdateResult.End,
                    ScanUpdateMessage.Success, "100", ""));
            }
            return true;
        }

        /// <summary>
        /// Returns false without any progress event when the ComVersion row is missing or not an
        /// integer. When the version is below MinNetVersion, the house's progress is ended with
        /// "Invalid NET version" and false is returned. ComVersion and ControllerMDTVersion are set
        /// before the minimum check, so they are updated even for a rejected controller.
        /// </summary>
        private async Task<bool> CheckNetVersion(Controller controller)
        {
            // the controller's communication version chooses its metadata (a SUPERGUARD, 45, reads a PIGGUARD's, 44)
            var netVersion = (await _HalService.SendNetVersionAsync(controller.Id, 0))?.Table?.Rows.FirstOrDefault(x => x.Name == "ComVersion");
            if (!int.TryParse(netVersion?.Value, out var getval))
                return false;
            controller.ComVersion = getval;
            // Model 30 with version 7 gives "_T30_V7", and later lookups match on its first four
            // characters, "_T30".
            controller.ControllerMDTVersion = "_T" + (controller.DeviceModelType == 45 ? 44 : controller.DeviceModelType) + "_V" + getval;
            if (getval < _ConfigurationService.MinNetVersion)
            {
                OnScanProgress?.Invoke(controller.Id, -1,
                    new HouseScan(controller.Id, -1, ScanUpdateType.Scan, ScanUpdateResult.End,
                        ScanUpdateMessage.Failed, "50", "Invalid NET version"));
                return false;                
            }
            return true;
        }

        /// <summary>
        /// The controller is removed first and added back only once its version check passes, so a
        /// controller that fails stays out of Controllers. The removal also keeps Add from meeting
        /// an existing key. It must be registered before the steps that follow, because
        /// LoadControllerConfig and LoadControllerDataAsync find it through GetController. An
        /// exception from LoadControllerDataAsync is not caught here and reaches the SearchHouses
        /// caller.
        /// </summary>
        private async Task<bool> SetControllerLayout(Controller controller)
        {
            _ControllerManager.Controllers.Remove(controller.Id);
            if (!await CheckNetVersion(controller))
                return false;
            _ControllerManager.Controllers.Add(controller.Id, controller);

            // the layout: the menus and pages of the controller's menu list and page elements
            if (!await InitializeRoomMenus(controller))
                return false;
            // Stores the controller's layout on the controller and in ControllerLayoutDict.
            // ScanFarmInternalAsync's background task reads its tables from that dictionary.
            LoadControllerConfig(controller.Id);
            // the tables read at loading, the dashboard and the cache signatures, once per controller (LoadController's isCacheLoaded)
            if (!controller.Cache.ContainsKey(controller.Id))
                LoadControllerDataAsync(controller.Id, controller.Access);
            // the hot tables, read once with the dashboard, then kept fresh by ValidateCache: the menus read at loading whose data the controller changes by itself
            if (await CheckDashboard(controller.Id, controller.Access))
                foreach (var menu in _MetaDataService.ControllersMenuList.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value.Values.Where(m => m.CacheAtSystemLoading && (m.IsHotMenu || m.Lines[0].Contains("heater"))))
                    if (controller.HotTables.All(t => t.Item1 != menu.CommandName + ",false") && (await GetTableAsync(NewId(), "", controller.Id, controller.Access, menu.CommandName, true)).Succeeded)
                        controller.HotTables.Add(Tuple.Create(menu.CommandName + ",false", controller.Access));
            // Starts the timers for this controller, using its Access value as the room number, as
            // the rest of this class does.
            StartTimers(controller.Id, controller.Access);
            return true;
        }

        /// <summary>
        /// The pair (-1, null) only schedules a full background scan. Any other pair is added to
        /// FailedControllers once, and a house already there is not added again. Both paths then
        /// call backgroundScanOn.
        /// </summary>
        private void WatchController(KeyValuePair<int, Controller> kv)
        {
            if (kv.Key == (-1) && kv.Value == null)
            {
                m_bIsFullScanInBackgroundScheduled = true;
            }
            else
            {

                if (!_ControllerManager.FailedControllers.ContainsKey(kv.Key))
                {
                    _ControllerManager.FailedControllers.Add(kv.Key, kv.Value);
                }
            }

            backgroundScanOn();
        }

        /// <summary>
        /// For every registered controller that is not Connected, removes its entry from
        /// FailedControllers. Connected controllers are skipped, so their failed entries stay.
        /// </summary>
        private void RemoveExistingControllersFromRemovedList()
        {
            foreach (var item in _ControllerManager.Controllers)
            {
                if (item.Value.DeviceStatus == DeviceStatus.Connected)
                    continue;
                if (_ControllerManager.FailedControllers.ContainsKey(item.Key))
                {
                    _ControllerManager.FailedControllers.Remove(item.Key);
                }
            }
        }

        /// <summary>
        /// Any exception, including one from the Add into ControllerLayoutDict, is logged and not
        /// rethrown. A layout assigned to the controller before the exception stays in place.
        /// </summary>
        private void LoadControllerConfig(int houseNumber)
        {
            try
            {
                var controllerLayout = GetControllerLayoutInternal(houseNumber);

                var c = _ControllerManager.GetController(houseNumber);
                if (c != null)
                    c.ControllerLayout = controllerLayout;

                _ControllerManager.ControllerLayoutDict.Add(houseNumber, controllerLayout);
            }
            catch (Exception e)
            {
                _Logger.Error(string.Format("houseNumber:{0}, {1}", houseNumber, e.ToString()));
            }
        }

        /// <summary>
        /// Despite its name, this runs synchronously and blocks on every HAL call through .Result.
        /// It reads the dashboard and both cache signatures, then every menu flagged
        /// CacheAtSystemLoading, and builds a cache for one room that it stores under
        /// controller.Cache[house][room]. SetControllerLayout calls it only while that house key is
        /// absent. Any failure is logged and rethrown as a new exception that keeps only the
        /// message, not the original type or stack.
        /// </summary>
        private void LoadControllerDataAsync(int houseNumber, int roomNumber)
        {
            try
            {
                var controller = _ControllerManager.GetController(houseNumber);
                var menuList = _MetaDataService.ControllersMenuList.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;
                var tableRequestRetry = _ConfigurationService.TableRequestRetry;


                // Command names of the menus cached at loading, in descending name order, with
                // empty names dropped. The order decides the order of the requests and of the
                // progress events.
                var menuListDictionaryAsync =
                    menuList.Where(m => m.Value.CacheAtSystemLoading).OrderByDescending(t => t.Value.CommandName)
                        .Select(x => x.Value.CommandName).Where(s => s.IsNotEmpty()).ToList();


                // The dashboard counts as one step of progress. With 4 tables the events run
                // 1*100/5 = 20, then 40, 60, 80 and 100.
                var rowsCountPlus1 = menuListDictionaryAsync.Count + 1;

                GetResponseEventArgs getDashboardResponse = _HalService.SendDashboardAsync(Guid.NewGuid().ToString(),
                    controller.Id, roomNumber, "", false).Result;
                if (getDashboardResponse == null || getDashboardResponse.Table == null)
                {
                    // Retries up to TableRequestRetry times. The loop stops on the first non-null
                    // response even when its table is null, and the check that follows then
                    // throws.
                    for (uint i = tableRequestRetry; i != 0; i--)
                    {
                        getDashboardResponse = _HalService.SendDashboardAsync(Guid.NewGuid().ToString(), controller.Id,
                            roomNumber, "", false).Result;
                        if (getDashboardResponse != null) break;
                    }
                }
                if (getDashboardResponse == null || getDashboardResponse.Table == null)
                    throw new Exception("No Dashboard for Controller");

                // With loading from the cache turned off, nothing is stored in controller.Cache,
                // so the house key stays absent and SetControllerLayout will load again on its
                // next run.
                if (!_ConfigurationService.CanLoadFromCache)
                    return;




                // SingleOrDefault gives null when the row is missing and throws when more than one
                // row has this name.
                var primarySignatureText = getDashboardResponse.Table.Rows.Where(x => x.Name == "DashBoard_PrimarySignature").Select(m => m.Value).SingleOrDefault();

                GetResponseEventArgs getCacheSignatureResponse = null;

                getCacheSignatureResponse = _HalService.SendCacheSignatureAsync(Guid.NewGuid().ToString(), controller.Id, roomNumber, "").Result;

                string secondaryCacheSignatureText = "";

                if (getCacheSignatureResponse?.Succeeded == true)
                {
                    secondaryCacheSignatureText =
                        getCacheSignatureResponse.Table.Rows.Where(
                                x => x.Name == "CacheSignature_SecondaryCacheSignature")
                            .Select(v => v.Value)
                            .SingleOrDefault();
                }
                else
                {
                    // Only a timeout marks the house disconnected and aborts. Any other failure is
                    // logged, and the secondary signature stays "", which Split turns into an
                    // array holding one empty string.
                    if (getCacheSignatureResponse?.GwResult == GwResult.Timeout)
                    {
                        SetControllerDisconnected(houseNumber);
                        throw new Exception($"house number {houseNumber} disconnected!");
                    }
                    _Logger.Error(
                        $"CacheSignatue Load Failed! houseNumber:{houseNumber}, roomNumber:{roomNumber}");
                }


                //cache all tables
                var controllerCache = controller.Cache;

                var roomNumberToCacheDict = new Dictionary<int, Cache>();
                var cache = new Cache();
                roomNumberToCacheDict.Add(roomNumber, cache);


                roomNumberToCacheDict[roomNumber].CacheSignature = primarySignatureText;
                roomNumberToCacheDict[roomNumber].SecondaryCacheSignature = secondaryCacheSignatureText?.Split(',');


                var dashboardDataSet =
                    _DataConverterService.ConvertHalToRnblDataSet(getDashboardResponse.Table, false).Result;

                roomNumberToCacheDict[roomNumber].Dashboard = dashboardDataSet;
                var counter = 1;

                OnScanProgress?.Invoke(houseNumber, roomNumber,
                    new HouseScan(houseNumber, roomNumber, ScanUpdateType.Table, ScanUpdateResult.Start,
                        ScanUpdateMessage.CostumeMessage, (counter * 100 / (rowsCountPlus1)).ToString(), ""));
                foreach (string commandName in menuListDictionaryAsync)
                {


                    GetResponseEventArgs getResponse = _HalService
                        .SendGetCommandAsync(Guid.NewGuid().ToString(), commandName, controller.Id, roomNumber, "", true)
                        .Result;

                    // ValidateResponse returns a nullable result. Only true stores the table;
                    // false or null leaves it out of the cache while the progress still advances.
                    bool? resultValidation = ValidateResponse(getResponse, roomNumberToCacheDict[roomNumber], commandName,
                        TableType.UserMenu, controller.Id, roomNumber);

                    if (resultValidation == true)
                    {
                        var dataSet =
                            _DataConverterService.ConvertHalToRnblDataSet(getResponse.Table, false).Result;
                        roomNumberToCacheDict[roomNumber].UpdateTable(commandName, dataSet, getResponse.Table);
                    }


                    counter++;


                    OnScanProgress?.Invoke(houseNumber, roomNumber,
                        new HouseScan(houseNumber, roomNumber, ScanUpdateType.Table, ScanUpdateResult.Start,
                            ScanUpdateMessage.CostumeMessage, (counter * 100 / (rowsCountPlus1)).ToString(), ""));
                }

                // A house already in the cache gains this room. Otherwise the one-room dictionary
                // built above becomes the house's entry.
                if (controllerCache.ContainsKey(houseNumber))
                {
                    controllerCache[houseNumber].Add(roomNumber, roomNumberToCacheDict[roomNumber]);
                }
                else
                {
                    controllerCache.Add(houseNumber, roomNumberToCacheDict);
                }
            }
            catch (Exception e)
            {
                _Logger.Error($"error: houseNumber:{houseNumber}, {e.ToString()}");
                throw new Exception(e.Message);
            }
        }

        private ControllerLayout GetControllerLayoutInternal(int houseNum)
        {

            var controller = _ControllerManager.GetController(houseNum);
            if (controller == null)
            {
                _Logger.Error(string.Format("cannot find controller for house number {0}", houseNum));
                return null;
            }

            return controller.ControllerLayout;
        }

        /// <summary>
        /// Holds _Sync only while it resolves the controller and its metadata and starts the
        /// polling task. The async body runs after the lock is released, and exceptions thrown
        /// inside it are not caught by this method's catch. The task walks the layout's
        /// ';'-separated tables. For each table it may add set-point-affected tables to HotTables,
        /// then re-reads every hot table, storing and announcing the ones whose data set differs
        /// from the cached one.
        /// </summary>
        private void ValidateCache(int houseNum, int roomNum)
        {
            lock (_Sync)
            {
                try
                {



                    var controller = _ControllerManager.GetController(houseNum);
                    var tableRequestRetry = _ConfigurationService.TableRequestRetry;
                    var currentMenuList = _MetaDataService.ControllersMenuList.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;

                    var currentSetPointAffectedTablesDictionary = _MetaDataService.ControllersSetPointAffectedTablesDictionary.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;
                    Task.Factory.StartNew(async () =>
                    {
                        _dashBoardCancellationToken = _dashBoardCancellationTokenSource.Token;
                        // Layout tables are entries of the form "name,flag" separated by ';'. The
                        // loop runs once per entry.
                        var tables = controller.ControllerLayout.Tables.Split(new[] { ';' });

                        int i = 0;
                        do
                        {
                            if (_dashBoardCancellationToken.IsCancellationRequested) break;

                            var hotTables = controller.HotTables;
                            if (currentSetPointAffectedTablesDictionary != null && currentSetPointAffectedTablesDictionary.ContainsKey(tables[i]))
                            {
                                var setPointAffectedTables = currentSetPointAffectedTablesDictionary[tables[i]].Split(',');

                                // Adds every layout entry whose name before the comma is in the
                                // affected list, paired with this room, to the controller's
                                // HotTables list itself, not to a copy.
                                hotTables.AddRange(controller.ControllerLayout.Tables.Split(';').Where(t =>
                                        setPointAffectedTables.Any(sp => sp == t.Split(',')[0]))
                                    .Select(x => new Tuple<string, int>(x, roomNum)));
                            }



                            if (hotTables.Count > 0)
                            {
                                foreach (var hotTable in hotTables)
                                {

                                    if (_dashBoardCancellationToken.IsCancellationRequested) break;

                                    // A hot table's entry holds "name,flag", for example
                                    // "Temp,false". The name before the comma is what is
                                    // requested.
                                    var getResponse = await _HalService.SendGetCommandAsync(Guid.NewGuid().ToString(),
                                        hotTable.Item1.Split(',')[0], controller.Id, roomNum, "", true);

                                    if (getResponse == null || !getResponse.Succeeded || getResponse.Table == null)
                                    {
                                        // Retries up to TableRequestRetry times and stops at the
                                        // first complete response. A table still missing after the
                                        // retries is logged and skipped, and the other hot tables
                                        // are still read.
                                        for (uint k = tableRequestRetry; k != 0; k--)
                                        {
                                            if (_dashBoardCancellationToken.IsCancellationRequested) break;
                                            getResponse = await _HalService.SendGetCommandAsync(
                                                 Guid.NewGuid().ToString(), hotTable.Item1.Split(',')[0],
                                                controller.Id,
                                                roomNum, "", true);

                                            if (getResponse != null && getResponse.Succeeded &&
                                                getResponse.Table != null)
                                            {
                                                break;
                                            }
                                        }

                                        if (_dashBoardCancellationToken.IsCancellationRequested) break;

                                        if (getResponse == null || !getResponse.Succeeded ||
                                            getResponse.Table == null)
                                        {
                                            _Logger.Error(string.Format(
                                                "cannot load table from house equipment: house number {0}, frame number {1}, table name {2}. Maybe timeout was too low?",
                                                controller.Id, roomNum, hotTable.Item1));

                                            continue;
                                        }

                                    }

                                    var currentHashFrame =
                                        _DataConverterService.ConvertHalToRnblDataSet(getResponse.Table, false).Result;

                                    // The cache is updated and subscribers notified only when this
                                    // != comparison with the cached data set is true. The flag
                                    // after the comma is parsed with bool.Parse, so it must read
                                    // "true" or "false".
                                    if (controller.Cache[controller.Id][roomNum].Tables[hotTable.Item1.Split(',')[0]].RnblDataSet != currentHashFrame)
                                    {
                                        controller.Cache[controller.Id][roomNum]
                                            .UpdateTable(hotTable.Item1.Split(',')[0],
                                                currentHashFrame, getResponse.Table);
                                        var dataSetReady = new DataSetReadyEventArgs(hotTable.Item1.Split(',')[0],
                                            houseNum,
                                            roomNum,
                                            currentHashFrame,
                                            getResponse.Table, bool.Parse(hotTable.Item1.Split(',')[1]), "");
                                        RaiseOnMenuChange(dataSetReady);
                                    }


                                }
                            }

                        } while (++i < tables.Length);
                    });
                }
                catch (Exception e)
                {
                    _Logger.Error(string.Format("houseNum:{0}, {1}", houseNum, e.ToString()));
                }
            }
        }


        /// <summary>
        /// Joins with commas and no spaces: [1,2,3] gives "1,2,3". A null list gives null.
        /// </summary>
        private string formatList(List<int> lst)
        {
            if (lst == null)
                return null;
            else
                return string.Join(",", lst.ToArray());
        }

        private async Task ScanFarmInternalAsync(int numberOfHouses = -1, List<int> houseNumbersToScan = null, bool resScan = false, bool prmIsAllHousesRescan = true)
        {
            bool found;
            // one scan at a time: a scan asked for while another is on is not started
            lock (_Sync) { if (_IsRescanOn) return; _IsRescanOn = true; }

            // Only a positive count selects the search by count. Any other value takes the list
            // branch with the list passed in.
            if (numberOfHouses > 0)
            {
                found = await SearchHouses(numberOfHouses);

            } else { 

                found = await SearchHouses(houseNumbersToScan, prmIsAllHousesRescan);
            }

            // On failure the scan flag is cleared so that a later scan can run, foundNothing is
            // called with the same argument that was searched, and the replay and background steps
            // are skipped.
            if (!found)
            {
                _IsRescanOn = false;
                if (numberOfHouses > 0)
                {
                    foundNothing(numberOfHouses);

                } else { 
                    foundNothing(houseNumbersToScan);
                }
                return;
            }

            // When the configured default house has a controller, a menu change for the configured
            // default table is raised on that controller's Access room.
            var houseSelected = _ControllerManager.GetController(_ConfigurationService.HouseNumDefault);
            if (houseSelected != null)
            {
                var roomSelected = _ControllerManager.GetController(_ConfigurationService.HouseNumDefault);
                if (roomSelected != null)
                {
                    RaiseOnMenuChange(houseSelected.Id, roomSelected.Access, _ConfigurationService.TableDefault);
                }

            }

            // Replays each prepared controller's cached data to subscribers. Controllers without a
            // cache entry under their own id are skipped.
            foreach (var kv in _ControllerManager.Controllers)
            {
                var id = kv.Key;
                var controller = kv.Value;
                if (controller.Cache == null || !controller.Cache.ContainsKey(id))
                    continue;



                if (controller.Cache[id].ContainsKey(controller.Access))
                {
                    var cacheSignature = controller.Cache[id][controller.Access].SecondaryCacheSignature;
                    var currentDataSet = controller.Cache[id][controller.Access].Tables["DashBoard"].RnblDataSet;
                    var currentHalDataTable = await _DataConverterService.ConvertRnblToHalDataSet(currentDataSet);
                    // From here on Cache[id][controller.Access] reads the room named by the
                    // dashboard's DashBoard_RoomNum row. When that row is missing, SingleOrDefault
                    // yields 0.
                    controller.Access = controller.Cache[id][controller.Access].Tables["DashBoard"].HalTable.Rows.Where(x => x.Name == "DashBoard_RoomNum").Select(v => Convert.ToInt32(v.Value)).SingleOrDefault();

                    if (controller.Cache[id][controller.Access].Tables.TryGetValue("MiscData_LoginPreferences", out var loginPreferences) && loginPreferences.RnblDataSet != null)
                    {
                        controller.LoginPreferences = new DataSet();
                        controller.LoginPreferences
                            .Align(controller.Cache[id][controller.Access].Tables["MiscData_LoginPreferences"]
                                .RnblDataSet);

                        // This function is for populate\depopulate values in LoginPreferences that currently
                        // do not exist in controller.
                        updateLoginPreferenceDataSet(id, controller.Cache[id][controller.Access]);
                    }

                    // An AlarmMenuID of -1 turns the alarm replay off. Otherwise the alarm table
                    // name is resolved with -1 for house and room, and the cached
                    // "PredefinedTable_Alarms" entry must exist.
                    if (_ConfigurationService.AlarmMenuID != -1)
                    {
                        RaiseOnMenuChange(kv.Key, controller.Access, _MetaDataService.GetTableNameFromMenuId(-1, -1, _ConfigurationService.AlarmMenuID) ?? "", controller.Cache[id][controller.Access].Tables["PredefinedTable_Alarms"].HalTable, controller.Cache[id][controller.Access].Tables["PredefinedTable_Alarms"].RnblDataSet);
                    }

                    foreach (var hotTable in controller.HotTables)
                    {
                        var arr = hotTable.Item1.Split(',');
                        _Logger.Debug("raise onmenuchange for hottable (firstinfunc identifier for 701 event");
                        RaiseOnMenuChange(kv.Key, controller.Access, arr[0],
                            controller.Cache[id][controller.Access].Tables[arr[0]].HalTable,
                            controller.Cache[id][controller.Access].Tables[arr[0]].RnblDataSet,
                            bool.Parse(arr[1]));
                    }

                    _Logger.Debug("OnSiteControllersReady(700) lock:" + controller.Id);
                    // The controller is reported ready, and its hot tables were replayed just
                    // before, even when no refresh follows.
                    RaiseOnSiteControllersReady(controller.Id, controller.Access);
                    _NumberOfHousesToSearchCount++;
                    // Only a secondary signature of exactly 17 entries leads on to the refresh
                    // below. This continue also skips the background-task start at the end of the
                    // loop body for this controller.
                    if (cacheSignature == null || cacheSignature.Length != 17)
                        continue;
                    controller.Access = controller.Cache[id][controller.Access].Tables["DashBoard"].HalTable.Rows.Where(x => x.Name == "DashBoard_RoomNum").Select(v => Convert.ToInt32(v.Value)).SingleOrDefault();

                    // This second read of the login preferences indexes the table directly, so the
                    // "MiscData_LoginPreferences" entry must exist in the cache.
                    if (controller.Cache[id][controller.Access].Tables["MiscData_LoginPreferences"].RnblDataSet != null)
                    {
                        controller.LoginPreferences = new DataSet();
                        controller.LoginPreferences.Align(controller.Cache[id][controller.Access].Tables["MiscData_LoginPreferences"].RnblDataSet);

                        // This function is for populate\depopulate values in LoginPreferences that currently
                        // do not exist in controller.
                        updateLoginPreferenceDataSet(id, controller.Cache[id][controller.Access]);

                    }

                    // When the controller's Identifier differs from the cached dashboard data set,
                    // a fresh secondary signature is requested. It replaces the cached one only on
                    // success.
                    if (kv.Value.Identifier != currentDataSet)
                    {
                        _Logger.Debug("kv.Value identifier != currentDataSet");
                        var getResponse = await _HalService.SendCacheSignatureAsync(NewId(), id, controller.Access, "");

                        if (getResponse.Succeeded)
                        {
                            cacheSignature = getResponse.Table.Rows.Where(x => x.Name == "CacheSignature_SecondaryCacheSignature").Select(v => v.Value).SingleOrDefault().Split(',');
                        }
                    }

                    // When the alarm data set's size differs from the dashboard's, every dashboard
                    // row whose value differs from the signature entry at the same index has its
                    // table read again. Otherwise only the ready event and the hot-table replay
                    // follow.
                    if (controller.Cache[id][controller.Access].Tables["PredefinedTable_Alarms"].RnblDataSet.DataSetSize != currentDataSet.DataSetSize)
                    {
                        _Logger.Debug("controller.Cache[id][controller.Access].Tables[\"PredefinedTable_Alarms\"].RnblDataSet.DataSetSize != currentDataSet.DataSetSize");
                        // Only as many entries as both sides hold are compared. With 17 signature
                        // entries and 20 dashboard rows, indexes 0 to 16 are checked.
                        var hashCount = Math.Min(cacheSignature.Length, currentHalDataTable.Rows.Count);

                        for (var hashIndex = 0; hashIndex < hashCount; hashIndex++)
                        {
                            var hash = cacheSignature[hashIndex];

                            if (hash == currentHalDataTable.Rows[hashIndex].Value) continue;

                            var tableName = currentHalDataTable.Rows[hashIndex].Name.AfterNarrow("_");

                            var getResponse = await _HalService.SendGetCommandAsync(NewId(), tableName, id, controller.Access, "", true);

                            if (getResponse == null || !getResponse.Succeeded || getResponse.Table == null)
                            {
                                _Logger.Error($"GET error! tableName:{tableName}");
                                continue;
                            }

                            var currentHashFrame =
                                await _DataConverterService.ConvertHalToRnblDataSet(getResponse.Table, false);
                            _Logger.Debug("update controller.Cache alarms.");
                            // When the cache already holds a data set for the table, the HAL table
                            // is stored along with the new data. Otherwise only the converted data
                            // set is stored.
                            if (controller.Cache[id][controller.Access].Tables[tableName].RnblDataSet != null)
                            {
                                controller.Cache[id][controller.Access]
                                    .UpdateTable(tableName,
                                        currentHashFrame, getResponse.Table);
                            }
                            else
                            {
                                controller.Cache[id][controller.Access]
                                    .UpdateTable(tableName,
                                        currentHashFrame);

                            }

                            // Refreshed tables are announced only when _LastMenuRequest equals the
                            // controller's Access room. The cache is updated either way.
                            if (_LastMenuRequest != controller.Access)
                                continue;

                            // At index AlarmMenuID + 1, for example 4 when AlarmMenuID is 3,
                            // subscribers get the cached dashboard data set instead of the table
                            // just read.
                            RaiseOnMenuChange(id, controller.Access, tableName, getResponse.Table,
                                hashIndex == _ConfigurationService.AlarmMenuID + 1
                                    ? currentDataSet
                                    : currentHashFrame);
                        }
                        _Logger.Debug("OnSiteControllersReady(701) lock:" + controller.Id);
                        RaiseOnSiteControllersReady(controller.Id, controller.Access);
                        foreach (var hotTable in controller.HotTables)
                        {
                            var arr = hotTable.Item1.Split(',');
                            _Logger.Debug("hottable loop (second identifier for 701).  raisemenuchange");
                            RaiseOnMenuChange(id, controller.Access, arr[0],
                                controller.Cache[id][controller.Access].Tables[arr[0]].HalTable,
                                controller.Cache[id][controller.Access].Tables[arr[0]].RnblDataSet,
                                bool.Parse(arr[1]));
                        }
                    }
                    else
                    {
                        _Logger.Debug("controller.Cache[id][controller.Access].Tables[\"PredefinedTable_Alarms\"].RnblDataSet.DataSetSize == currentDataSet.DataSetSize");
                        _Logger.Debug("OnSiteControllersReady(702) lock:" + controller.Id);
                        RaiseOnSiteControllersReady(kv.Key, controller.Access);

                        foreach (var hottable in controller.HotTables)
                        {
                            var arr = hottable.Item1.Split(',');
                            RaiseOnMenuChange(id, controller.Access, arr[0],
                                controller.Cache[id][controller.Access].Tables[arr[0]].HalTable,
                                controller.Cache[id][controller.Access].Tables[arr[0]].RnblDataSet,
                                bool.Parse(arr[1]));
                        }
                    }
                    _NumberOfHousesToSearchCount++;

                }
                else
                    _Logger.Debug("controller.Cache[id] !contain key controller.Access");

                // Only one background task exists at a time. It captures the controller of the
                // loop pass that created it, later passes find the field set and skip this block,
                // so the task polls only that one controller.
                if (m_backgroundScanTask == null && m_bIsBackgroundScanTaskRunning == false)
                {
                    _Logger.Debug("m_backgroundScanTask == null && m_bIsBackgroundScanTaskRunning == false");
                    // LongRunning asks the scheduler for a dedicated thread for the endless loop.
                    // The task is built first and started after, so m_backgroundScanTask already
                    // holds it when its first Id check runs.
                    m_backgroundScanTask = new Task((nu) =>
                    {
                        //get frame if various
                        m_bIsBackgroundScanTaskRunning = true;
                        _Logger.Debug("start background scan 4. Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                        while (true)
                        {
                            try
                            {
                                // a task that a later scan has stopped and replaced ends too (the flag is the new task's)
                                if (!m_bIsBackgroundScanTaskRunning || m_backgroundScanTask?.Id != Task.CurrentId)
                                {
                                    _Logger.Debug("breaking 4.1 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                    break;
                                }

                                // While the state is not Ready, a pass does nothing but wait for
                                // the delay.
                                if (m_MySystemState == eSystemStates.Ready )
                                {
                                    _Logger.Debug("start background scan 4.0 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                    bool userIsInMenu = (_LastMenuRequest != -1);

                                    if (userIsInMenu)
                                    {
                                        ControllerLayout controllerLayout;
                                        // A missing layout, or a state that left Ready just after,
                                        // breaks out of the while loop itself and ends the task.
                                        // The breaks inside the table loop below only end the
                                        // current pass.
                                        if (_ControllerManager.ControllerLayoutDict.ContainsKey(controller.Id))
                                            controllerLayout = _ControllerManager.ControllerLayoutDict[controller.Id];
                                        else
                                            break;
                                        if (m_MySystemState != eSystemStates.Ready)
                                        {
                                            _Logger.Debug("breaking 4.05 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                            break;
                                        }

                                        // First throws when no menu list matches the version
                                        // prefix. The exception is logged by the catch below and
                                        // the loop goes on after the delay.
                                        var hotSubMenus = _MetaDataService.ControllersMenuList.First(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value.Where(kvp => kvp.Value.CacheAtSystemLoading && (kvp.Value.IsHotMenu || kvp.Value.Lines[0].Contains("heater"))).Select(v => v.Value.CommandName).ToList();

                                        var tables = (controllerLayout.Tables ?? "").Split(new[] { ';' });

                                        foreach (var arrTable in tables)
                                        {
                                            if (m_MySystemState != eSystemStates.Ready)
                                            {
                                                _Logger.Debug("breaking 4.1 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                break;
                                            }

                                            var table = arrTable.Split(new[] { ',' })[0];

                                            if (m_MySystemState != eSystemStates.Ready)
                                            {
                                                _Logger.Debug("breaking 4.11 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                break;
                                            }
                                            // Only the table of the selected menu item, or one of
                                            // the hot submenus, is polled. Both comparisons ignore
                                            // letter case.
                                            if (MenuTemplateController.SelectedMenuItemCommandName.ToLower() != table.ToLower() &&
                                                !hotSubMenus.Select(s => s.ToLower()).Contains(table.ToLower()))
                                            {
                                                _Logger.Debug("start background scan 4.1 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                _Logger.Debug("NOT in sub menu.  SelectedMenuItemCommandName:" + MenuTemplateController.SelectedMenuItemCommandName.ToLower() + " and table.ToLower():" + table.ToLower());


                                                continue;
                                            }

                                            // Size and bytes are taken before the request, so a
                                            // change can be detected once the new data is stored.
                                            var preValue = controller.Cache[controller.Id][controller.Access].Tables[table].RnblDataSet.DataSetSize;
                                            var preBytes = controller.Cache[controller.Id][controller.Access].Tables[table].RnblDataSet.DataBytesArray;
                                            if (m_MySystemState != eSystemStates.Ready)
                                            {
                                                _Logger.Debug("breaking 4.111 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                break;
                                            }
                                            GetResponseEventArgs getResponse;
                                            if (m_MySystemState != eSystemStates.Ready)
                                            {
                                                _Logger.Debug("breaking 4.2 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                break;
                                            }
                                            var sendGetTask = Task.Run(() =>
                                            {
                                                return _HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), table, controller.Id, controller.Access, "", true).GetAwaiter().GetResult();
                                            });
                                            // The HAL request runs on the thread pool with a
                                            // 30-second wait. If it has not finished by then, the
                                            // request is left running and this pass ends.
                                            sendGetTask.Wait(TimeSpan.FromSeconds(30));
                                            if (sendGetTask.IsCompleted)
                                            {
                                                getResponse = sendGetTask.Result;
                                            }
                                            else
                                            {
                                                _Logger.Debug("breaking 4.21 Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                                                break;
                                            }

                                            bool shouldRaiseEvent = false;
                                            var resultValidation = ValidateResponse(getResponse, controller.Cache[controller.Id][controller.Access],
                                                table, TableType.UserMenu, controller.Id, controller.Access);

                                            if (resultValidation == true)
                                            {
                                                _Logger.Debug("get from user menu");
                                                _Logger.Debug("controller: " + controller.Id + ", is Successful: " + getResponse.Succeeded + ", message: " + getResponse.GwErrorCode + "." + getResponse.Message);
                                                var currentDataSet = _DataConverterService.ConvertHalToRnblDataSet(getResponse.Table, true).Result;
                                                controller.Cache[controller.Id][controller.Access].UpdateTable(table, currentDataSet, getResponse.Table);

                                                var currentData = controller.Cache[controller.Id][controller.Access].Tables[table];

                                                var postValue = currentData.RnblDataSet.DataSetSize;
                                                // A size change raises one menu change and moves on
                                                // to the next table, skipping the alarm event and
                                                // the DataSetReady event below.
                                                if (preValue != postValue)
                                                {
                                                    shouldRaiseEvent = true;
                                                    RaiseOnMenuChange(controller.Id, controller.Access, table,
                                                        getResponse.Table,
                                                        currentDataSet);
                                                    continue;
                                                }

                                                // Bytes are compared only when the current submenu's
                                                // "<TableName>_FrameNum" row equals the controller's
                                                // Access room. The first differing byte raises the
                                                // change and ends the comparison.
                                                var frameInList = MenuTemplateController.CurrnetSubMenu.Model.Table.Rows.FirstOrDefault(e => e.Name == MenuTemplateController.TableName + "_FrameNum");
                                                if (Convert.ToInt32(frameInList.Value) == controller.Access)
                                                {
                                                    for (var i = 0; i < currentDataSet.DataBytesArray.Length; i++)
                                                    {
                                                        if (preBytes[i] != currentDataSet.DataBytesArray[i])
                                                        {
                                                            RaiseOnMenuChange(controller.Id, controller.Access, table,
                                                                getResponse.Table, currentDataSet);
                                                            shouldRaiseEvent = true;
                                                            break;

                                                        }
                                                    }


                                                }

                                            }


                                            // A change found by the byte comparison also raises
                                            // the alarm event and a DataSetReady menu change built
                                            // from the table now in the cache.
                                            if (shouldRaiseEvent)
                                            {
                                                var currentData = controller.Cache[controller.Id][controller.Access].Tables[table];
                                                RaiseOnAlarmChanged(controller.Id, controller.Access, table);
                                                var dataSetReady = new DataSetReadyEventArgs(table, controller.Id, controller.Access,
                                                    currentData.RnblDataSet,
                                                    currentData.HalTable, currentData.IsPredefinedTable, "");
                                                RaiseOnMenuChange(dataSetReady);
                                            }
                                        }
                                    }
                                }

                            }
                            catch (Exception e)
                            {
                                _Logger.Error("error on the done task: " + e.ToString());
                            }
                            _Logger.Debug("wait 34s for next background scan menu");
                            // The pause between passes is BackgroundTimer seconds with a floor of
                            // 15: a setting of 10 waits 15 seconds, and 40 waits 40.
                            Task.Delay(TimeSpan.FromSeconds(_ConfigurationService.BackgroundTimer > 15 ? _ConfigurationService.BackgroundTimer : 15)).Wait();
                        }

                        _Logger.Debug("end background scan 4. Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                    }, TaskCreationOptions.LongRunning);
                    _Logger.Debug("m_backgroundScanTask.Start scan 4. Various. (m_SystemState:" + m_MySystemState.ToString() + ")");
                    m_backgroundScanTask.Start();
                }
            }
            // After all controllers are replayed, the scan flag is cleared, the state is set to
            // Ready and backgroundScanOn is called.
            _IsRescanOn = false;
            m_MySystemState = eSystemStates.Ready;
            _Logger.Debug("m_SystemState:" + m_MySystemState.ToString());
            backgroundScanOn();
        }
        #endregion
        // regionEnd private methods
    }
}
