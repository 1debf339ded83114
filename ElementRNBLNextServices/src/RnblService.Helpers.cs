using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.Common.Std;
using Element.RNBLNext.Std.Models;

namespace Element.RNBLNext.Services
{
    // The members of RnblService that its other files call and none of them holds.
    public partial class RnblService
    {
        private static string NewId() => Guid.NewGuid().ToString();

        /// <summary>Reads a table of a house and room, from the cache while it is up to date.</summary>
        private async Task<RnblResponseEventArgs> GetTableAsync(string requestId, string tokenId, int houseNum, int roomNum, string tableName, bool isIgnoreCache = false, bool IsForExportData = false)
        {
            if (!_ControllerManager.Controllers.TryGetValue(houseNum, out var controller))
            {
                _Logger.Error($"cannot find controller for house number {houseNum}");
                return new RnblResponseEventArgs(requestId);
            }
            if (controller.NumberOfRooms == 0 && roomNum == -1)
                roomNum = 0;

            var cache = CacheOf(controller, roomNum);
            if (_ConfigurationService.CanLoadFromCache && !isIgnoreCache && cache.IsUpdated(tableName))
                return new RnblResponseEventArgs(requestId, cache[tableName], TableType.Front, true);

            var output = await _HalService.SendGetCommandAsync(requestId, tableName, houseNum, roomNum, tokenId, false);
            if (ValidateResponse(output, cache, tableName, TableType.Front, houseNum, roomNum) != true)
                return new RnblResponseEventArgs(requestId, null, TableType.Front, false);

            var dataSet = await _DataConverterService.ConvertHalToRnblDataSet(output.Table, IsForExportData);
            cache.UpdateTable(tableName, dataSet, output.Table);
            MenuTemplateController.Show(tableName, output.Table);
            return new RnblResponseEventArgs(requestId, dataSet, TableType.Front, true);
        }

        /// <summary>The cache of a controller's room, made when it is first used.</summary>
        private static Cache CacheOf(Controller controller, int roomNumber)
        {
            if (!controller.Cache.TryGetValue(controller.Id, out var rooms))
                controller.Cache.Add(controller.Id, rooms = new Dictionary<int, Cache>());
            if (!rooms.TryGetValue(roomNumber, out var cache))
                rooms.Add(roomNumber, cache = new Cache());
            return cache;
        }

        /// <summary>null: no answer at all; false: the gateway failed or the table came back empty; true: a table to use.</summary>
        private bool? ValidateResponse(GetResponseEventArgs response, Cache cache, string commandName, TableType tableType, int houseNumber, int roomNumber)
        {
            if (response == null)
            {
                _Logger.Error($"no answer for {commandName} ({tableType}) of house {houseNumber}.{roomNumber}");
                return null;
            }
            if (response.IsEmptyTable)
            {
                cache?.SetIsEmptyTable(commandName, true);
                return false;
            }
            if (!response.Succeeded || response.Table == null)
            {
                _Logger.Error($"{commandName} of house {houseNumber}.{roomNumber} failed: {response.GwResult}");
                if (response.GwResult == GwResult.SocketError || response.GwResult == GwResult.GW_NOT_CONNECTED)
                    SetControllerDisconnected(houseNumber);
                return false;
            }
            return true;
        }

        private void SetControllerDisconnected(int houseNumber)
        {
            if (!_ControllerManager.Controllers.TryGetValue(houseNumber, out var controller))
                return;
            controller.DeviceStatus = DeviceStatus.Offline;
            controller.IsConnected = false;
            WatchController(new KeyValuePair<int, Controller>(houseNumber, controller));
        }

        /// <summary>A house scanned before keeps its controller and cache: the site map's item stands for it.</summary>
        private Task LoadController(int houseNumber, out bool isCacheLoaded)
        {
            _ControllerManager.Controllers.TryGetValue(houseNumber, out var known);
            isCacheLoaded = known?.ControllerMDTVersion != null && known.Cache.ContainsKey(houseNumber);
            if (isCacheLoaded && _SiteMapDictionary.TryGetValue(houseNumber, out var item))
            {
                known.DeviceStatus = item.deviceStatus;
                item.Controller = known;
            }
            return Task.CompletedTask;
        }

        /// <summary>Keeps in the controller's login preferences only the tables that the controller holds.</summary>
        private void updateLoginPreferenceDataSet(int houseNumber, Cache cache)
        {
            var held = cache.Tables["MiscData_LoginPreferences"].RnblDataSet;
            _ControllerManager.GetController(houseNumber).LoginPreferences.RemoveAll(table => held.All(h => h.Name != table.Name));
        }

        private void foundNothing(int numberOfHouses) => foundNothing("the first " + numberOfHouses);

        private void foundNothing(List<int> houseNumbersToScan) => foundNothing(string.Join(",", houseNumbersToScan ?? new List<int>()));

        private void foundNothing(string houses)
        {
            _Logger.Info("RNBLNext-RnblService-no house found of " + houses);
            OnSystemStateChanged?.Invoke(Velvono.Interfaces.Models.eSystemStates.HouseNotFound);
            backgroundScanOn();
        }

        /// <summary>Rescans, after a pause, the houses whose scan failed (the whole farm when that is scheduled).</summary>
        private void backgroundScanOn()
        {
            lock (_Sync)
            {
                if (m_bIsBackgroundScan || (_ControllerManager.FailedControllers.Count == 0 && !m_bIsFullScanInBackgroundScheduled))
                    return;
                m_bIsBackgroundScan = true;
            }
            Task.Run(async () =>
            {
                try
                {
                    await Task.Delay(TimeSpan.FromMilliseconds(_ConfigurationService.BackgroundScanIntervalms));
                    var houses = m_bIsFullScanInBackgroundScheduled && _HouseNumbersToScan != null
                        ? _HouseNumbersToScan.ToList()
                        : _ControllerManager.FailedControllers.Keys.ToList();
                    m_bIsFullScanInBackgroundScheduled = false;
                    // through ScanFarmInternalAsync as every scan: one at a time, and its end starts again the background menu task that SearchHouses stops
                    await ScanFarmInternalAsync(houseNumbersToScan: houses, prmIsAllHousesRescan: false);
                    // a house is no longer failed once the rescan has loaded it
                    foreach (var house in houses.Where(h => _ControllerManager.Controllers.ContainsKey(h)))
                        _ControllerManager.FailedControllers.Remove(house);
                }
                catch (Exception e)
                {
                    _Logger.Error("background scan: " + e);
                }
                finally
                {
                    m_bIsBackgroundScan = false;
                }
                backgroundScanOn();
            });
        }

        /// <summary>Starts, once, the timers that read a house room's dashboard and active alarms every BackgroundTimer seconds.</summary>
        private void StartTimers(int houseNumber, int roomNumber)
        {
            var key = Tuple.Create(houseNumber, roomNumber);
            var period = TimeSpan.FromSeconds(_ConfigurationService.BackgroundTimer);
            lock (_Sync)
            {
                if (!_DashboardTimers.ContainsKey(key))
                    _DashboardTimers.Add(key, new DashboardTimer(() => { ValidateCache(houseNumber, roomNumber); return CheckDashboard(houseNumber, roomNumber); }, period, _Logger));
                if (!_ActiveAlarmsTimers.ContainsKey(key))
                    _ActiveAlarmsTimers.Add(key, new ActiveAlarmsTimer(() => CheckActiveAlarms(houseNumber, roomNumber), period, _Logger));
            }
        }

        /// <summary>Reads a room's dashboard into its cache ("DashBoard") and tells the client when it changed; false when it could not be read.</summary>
        private async Task<bool> CheckDashboard(int houseNumber, int roomNumber)
        {
            var response = await _HalService.SendDashboardAsync(NewId(), houseNumber, roomNumber);
            var controller = _ControllerManager.GetController(houseNumber);
            if (controller == null || response?.Succeeded != true || response.Table == null)
                return false;
            var cache = CacheOf(controller, roomNumber);
            var previous = cache.GetOriginalTable("DashBoard");
            var dataSet = await _DataConverterService.ConvertHalToRnblDataSet(response.Table, false);
            cache.Dashboard = dataSet;
            cache.UpdateTable("DashBoard", dataSet, response.Table);
            if (previous == null || !previous.Rows.Select(r => r.Value).SequenceEqual(response.Table.Rows.Select(r => r.Value)))
                RaiseOnMenuChange(houseNumber, roomNumber, "DashBoard", response.Table, dataSet);
            return true;
        }

        /// <summary>Reads a room's active alarms into its cache and tells the client when they changed.</summary>
        private async Task CheckActiveAlarms(int houseNumber, int roomNumber)
        {
            var response = await _HalService.SendActiveAlarmsAsync(NewId(), houseNumber, roomNumber);
            var controller = _ControllerManager.GetController(houseNumber);
            if (controller == null || response?.Succeeded != true || response.Table == null)
                return;
            var alarms = response.Table.Rows.GroupBy(r => r.Id).Select(alarm => new AlarmData
            {
                m_strAlarmMsg = alarm.FirstOrDefault(r => r.Name == Constants.ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_CODE)?.Value,
                m_boolAlarmState = alarm.FirstOrDefault(r => r.Name == Constants.ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_STATE)?.Value != "0"
            }).ToList();
            var cache = CacheOf(controller, roomNumber);
            if (cache.ActiveAlarmsData != null && cache.ActiveAlarmsData.Select(a => a.m_strAlarmMsg + a.m_boolAlarmState).SequenceEqual(alarms.Select(a => a.m_strAlarmMsg + a.m_boolAlarmState)))
                return;
            cache.ActiveAlarmsData = alarms;
            RaiseOnAlarmChanged(houseNumber, roomNumber, Constants.ACTIVE_ALARMS_FOR_ALARM_RESET);
        }

        private void RaiseOnScanProgress(int houseNumber, int roomNumber, HouseScan houseScan) =>
            OnScanProgress?.Invoke(houseNumber, roomNumber, houseScan);

        private void RaiseOnSystemNotification(int houseNumber, int roomNumber, string tokenId, List<SystemNotification> notifications) =>
            OnSystemNotification?.Invoke(houseNumber, roomNumber, tokenId, notifications);

        private void RaiseOnSiteControllersReady(int houseNumber, int roomNumber) =>
            OnSiteControllersReady?.Invoke(_ControllerManager.Controllers.Where(c => c.Value.ControllerLayout != null).ToDictionary(c => c.Key, c => c.Value.ControllerLayout));

        private void RaiseOnAlarmChanged(int houseNumber, int roomNumber, string tableName) =>
            OnAlarmChanged?.Invoke(houseNumber, roomNumber,
                _ControllerManager.Controllers.TryGetValue(houseNumber, out var controller) ? CacheOf(controller, roomNumber).ActiveAlarmsData ?? new List<AlarmData>() : new List<AlarmData>());

        /// <summary>Tells the client that a table of a house changed, with the house's whole menu (its controller layout's), which the readers keep as the house's menu.</summary>
        private void RaiseOnMenuChange(int houseNumber, int roomNumber, string tableName, HalResponseTable halTable = null, DataSet dataSet = null, bool isPredefinedTable = false)
        {
            if (_ControllerManager.Controllers.TryGetValue(houseNumber, out var controller) && controller.ControllerLayout?.Menu != null)
                OnMenuChange?.Invoke(houseNumber, roomNumber, controller.ControllerLayout.Menu);
        }

        private void RaiseOnMenuChange(DataSetReadyEventArgs e) =>
            RaiseOnMenuChange(e.HouseNumber, e.RoomNumber, e.TableName, e.HalTable, e.DataSet, e.IsPredefinedTable);

        private void RaiseOnMenuChange(MenuChangeEventArgs e) =>
            RaiseOnMenuChange(e.HouseNumber, e.RoomNumber, e.CommandName);
    }
}
