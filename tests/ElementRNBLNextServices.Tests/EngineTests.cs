using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Element.Common.Models;
using RNBLNext.Interface;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace Element.RNBLNext.Services.Tests
{
    /// <summary>RNBLNextInterface's engine over RnblService, as the gateway program drives it, against Element controllers behind the parser and gateway stand-in.</summary>
    [Collection("Farm")]
    public class EngineTests
    {
        private const uint VirtualTableFile = 2u << 24, NetVersionFile = 1u << 24, SetpointsFile = (3u << 24) + (1u << 16),
            DashboardFile = (4u << 24) + (1u << 16), ActiveAlarmsFile = (7u << 24) + (1u << 16),
            LoginPreferencesFile = (9u << 24) + (1u << 16);
        private const int SetpointsMenu = 10;
        private static readonly object Sync = new object();
        private static clsRNBLEngine _Engine;
        private readonly FarmFixture _farm;

        public EngineTests(FarmFixture farm)
        {
            _farm = farm;
        }

        private static void WaitFor(Func<bool> condition)
        {
            for (var i = 0; i < 300 && !condition(); i++) Thread.Sleep(100);
        }

        // A scan asked for while another is on is not started: a test's own scan waits for the end of the background rescan of the failed house 13.
        private void WaitForNoScan()
        {
            var isRescanOn = typeof(RnblService).GetField("_IsRescanOn", BindingFlags.NonPublic | BindingFlags.Instance);
            for (var i = 0; i < 900 && (bool)isRescanOn.GetValue(_farm.Engine.RnblService); i++) Thread.Sleep(100);
        }

        // Two Element controllers (type 47, communication version 1) at addresses 11 and 12, and one of version 0 at 13, scanned once.
        private clsRNBLEngine ScannedFarm()
        {
            lock (Sync)
            {
                if (_Engine != null) return _Engine;
                File.WriteAllBytes(Path.Combine(_farm.Unit(0), VirtualTableFile + ".bin"), new byte[] { 47, 11, 3, 0, 1, 0, 0, 0, 47, 12, 3, 0, 2, 0, 0, 0, 47, 13, 3, 0, 3, 0, 0, 0 });
                foreach (var address in new[] { 11, 12, 13 })
                {
                    File.WriteAllBytes(Path.Combine(_farm.Unit(address), NetVersionFile + ".bin"), new byte[] { (byte)(address == 13 ? 0 : 1), 0 });
                    File.WriteAllBytes(Path.Combine(_farm.Unit(address), SetpointsFile + ".bin"), new byte[] { 22, 0, 50, 0 });
                    File.WriteAllBytes(Path.Combine(_farm.Unit(address), DashboardFile + ".bin"), new byte[] { 0, 0, 21, 0 });
                    File.WriteAllBytes(Path.Combine(_farm.Unit(address), ActiveAlarmsFile + ".bin"), new byte[] { 0, 0, 0, 0 });
                }
                _Engine = new clsRNBLEngine(eInterfaceConfiguration.None, null);
                // the whole scan (RNBLNextInterface's InitializeFarm awaits it): a scan asked for while it is on would not start
                Assert.True(_farm.Engine.RnblService.InitializeFarm(3).Wait(TimeSpan.FromSeconds(60)));
                return _Engine;
            }
        }

        private static Task<(eRNBLResult result, System.Data.DataSet data)> GetTable(clsRNBLEngine engine, int house, int menu, bool ignoreCache = false)
        {
            var done = new TaskCompletionSource<(eRNBLResult, System.Data.DataSet)>();
            engine.GetTable(new GetTableCallArguments(Guid.NewGuid().ToString(), "", house, 0, menu, 0,
                (result, h, r, m, id, data) => done.TrySetResult((result, data?.Copy())), ignoreCache));
            return done.Task;
        }

        [Fact]
        public async Task InitializeFarmFindsTheElementControllersThroughVirtualTableAndNetVersion()
        {
            var engine = ScannedFarm();

            var controller = _farm.Engine.ControllerManager.GetController(11);
            Assert.Equal((int)ControllerType.ELEMENT, controller.DeviceModelType);
            Assert.Equal(DeviceStatus.Connected, controller.DeviceStatus);
            Assert.Equal(1, controller.ComVersion);
            Assert.Equal("_T47_V1", controller.ControllerMDTVersion);
            Assert.Equal(new[] { 11, 12, 13 }, (await engine.GetSiteMapping()).Keys.OrderBy(k => k));
        }

        [Fact]
        public void AControllerBelowTheLowestNetVersionIsLeftOutAndWatched()
        {
            ScannedFarm();

            Assert.False(_farm.Engine.ControllerManager.Controllers.ContainsKey(13));
            Assert.Equal("_T47_V0", _farm.Engine.ControllerManager.FailedControllers[13].ControllerMDTVersion);
        }

        [Fact]
        public async Task GetTableReadsTheMenusTable()
        {
            var engine = ScannedFarm();

            var (result, data) = await GetTable(engine, 11, SetpointsMenu);

            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal("22", data.Tables["Data"].Rows[0]["TargetTemperature"]);
            Assert.Equal("50", data.Tables["Data"].Rows[0]["Humidity"]);
        }

        [Fact]
        public async Task SaveWritesTheSetPointAndTheTableIsReadAnew()
        {
            var engine = ScannedFarm();
            var (_, data) = await GetTable(engine, 11, SetpointsMenu);
            data.Tables["Data"].Rows[0]["TargetTemperature"] = "27";

            var saved = new TaskCompletionSource<eRNBLResult>();
            engine.Save(new SaveCallArguments(Guid.NewGuid().ToString(), "", 11, 0, SetpointsMenu, data, 0, (result, h, r, m, id) => saved.TrySetResult(result)));

            Assert.Equal(eRNBLResult.API_SUCCESS, await saved.Task);
            Assert.Equal(new byte[] { 27, 0, 50, 0 }, File.ReadAllBytes(Path.Combine(_farm.Unit(11), SetpointsFile + ".bin")));
            var (_, reread) = await GetTable(engine, 11, SetpointsMenu);
            Assert.Equal("27", reread.Tables["Data"].Rows[0]["TargetTemperature"]);
        }

        [Fact]
        public void GetControllerLayoutReturnsTheMenusOfTheScannedController()
        {
            var engine = ScannedFarm();
            clsMenuItem layout = null;

            engine.GetControllerLayout(new GetControllerMenuLayoutCallArguments("1", "", 11, 0, (result, house, room, menu, id) => layout = menu));

            Assert.Equal(new[] { SetpointsMenu, 20, 30, 40 }, layout.SubMenus.Select(m => m.ID));
            var setpoints = layout.SubMenus[0];
            Assert.Equal("Set points", setpoints.MenuName);
            Assert.Equal("MainMenu", setpoints.MenuParentName);
        }

        [Fact]
        public void GetHouseInfoTellsTheControllersTypeAndRooms()
        {
            var engine = ScannedFarm();

            var info = engine.GetHouseInfo(11);

            Assert.Equal("ELEMENT", info["ControllerType"]);
            Assert.Equal("47", info["ControllerTypeId"]);
            Assert.Equal("0", info["NumberOfRooms"]);
        }

        [Fact]
        public void ReScanFarmFindsAControllerAddedAfterTheFirstScan()
        {
            var engine = ScannedFarm();
            var virtualTable = Path.Combine(_farm.Unit(0), VirtualTableFile + ".bin");
            var firstFarm = File.ReadAllBytes(virtualTable);
            File.WriteAllBytes(Path.Combine(_farm.Unit(14), NetVersionFile + ".bin"), new byte[] { 1, 0 });
            File.WriteAllBytes(virtualTable, firstFarm.Concat(new byte[] { 47, 14, 3, 0, 4, 0, 0, 0 }).ToArray());
            try
            {
                WaitForNoScan();
                engine.ReScanFarm(4);

                var controllers = _farm.Engine.ControllerManager.Controllers;
                WaitFor(() => controllers.ContainsKey(14) && controllers[14].ControllerLayout != null);
                Assert.Equal("_T47_V1", controllers[14].ControllerMDTVersion);
                Assert.Equal(SetpointsMenu, _farm.Engine.RnblService.GetControllerLayout(14).Menu.SubMenus[0].ID);
            }
            finally
            {
                File.WriteAllBytes(virtualTable, firstFarm);
            }
        }

        // The gateway's first scan and a rescan it asks for while that one runs (InitController: InitializeFarm, then ReScanFarm) meet: each house is scanned once.
        [Fact]
        public async Task ARescanAskedForWhileAScanIsOnScansNoHouseASecondTime()
        {
            ScannedFarm();
            WaitForNoScan();
            var houses = new List<int> { 11, 12 };
            var scanned = new List<int>();
            Element.Common.Delegates.OnScanProgressEventHandler handler = (house, room, scan) => { if (scan.ScanUpdateType == ScanUpdateType.House) lock (scanned) scanned.Add(house); };
            _farm.Engine.RnblService.OnScanProgress += handler;
            try
            {
                await Task.WhenAll(_farm.Engine.RnblService.InitializeFarm(houses), _farm.Engine.RnblService.ScanFarm(houses, true, false));

                Assert.Equal(houses, scanned.OrderBy(h => h));
            }
            finally
            {
                _farm.Engine.RnblService.OnScanProgress -= handler;
            }
        }

        // The gateway's net search answers, but the virtual table read next for the site map is dropped: that scan ends as failed, and the next one runs.
        [Fact]
        public async Task AScanWhoseSiteMapFailsToLoadEndsAndTheNextScanFindsTheHouse()
        {
            ScannedFarm();
            var firstFarm = File.ReadAllBytes(Path.Combine(_farm.Unit(0), VirtualTableFile + ".bin"));
            void Restore() => File.WriteAllBytes(Path.Combine(_farm.Unit(0), VirtualTableFile + ".bin"), firstFarm);
            var drop = true;
            var scanned = new List<int>();
            Element.Common.Delegates.OnScanProgressEventHandler handler = (house, room, scan) =>
            {
                if (drop && scan.ScanUpdateMessage == ScanUpdateMessage.Success && scan.strController == "25") { drop = false; Directory.Delete(_farm.Unit(0), true); }
                if (scan.ScanUpdateType == ScanUpdateType.House) scanned.Add(house);
            };
            WaitForNoScan();
            _farm.Engine.RnblService.OnScanProgress += handler;
            try
            {
                await _farm.Engine.RnblService.ScanFarm(new List<int> { 11 }, true, false);
                Restore();
                WaitForNoScan();
                await _farm.Engine.RnblService.ScanFarm(new List<int> { 11 }, true, false);

                Assert.Equal(new[] { 11 }, scanned);
            }
            finally
            {
                _farm.Engine.RnblService.OnScanProgress -= handler;
                Restore();
            }
        }

        // A network scan of house 15 alone, whose row follows the farm's first three in the virtual table.
        [Fact]
        public async Task ScanNetworkAddsARequestedHouseThatFollowsOtherHousesInTheVirtualTable()
        {
            ScannedFarm();
            var virtualTable = Path.Combine(_farm.Unit(0), VirtualTableFile + ".bin");
            var firstFarm = File.ReadAllBytes(virtualTable);
            File.WriteAllBytes(Path.Combine(_farm.Unit(15), NetVersionFile + ".bin"), new byte[] { 1, 0 });
            File.WriteAllBytes(virtualTable, firstFarm.Concat(new byte[] { 47, 15, 3, 0, 5, 0, 0, 0 }).ToArray());
            try
            {
                WaitForNoScan();
                Assert.True(await ((RnblService)_farm.Engine.RnblService).ScanNetworkAsync(new[] { 15 }, false));

                Assert.True(_farm.Engine.ControllerManager.Controllers.ContainsKey(15));
            }
            finally
            {
                _farm.Engine.ControllerManager.Controllers.Remove(15);
                File.WriteAllBytes(virtualTable, firstFarm);
            }
        }

        [Fact]
        public void ADashboardChangeRaisesTheMenuChange()
        {
            var engine = ScannedFarm();
            var changed = new TaskCompletionSource<clsMenuItem>();
            OnMenuChangeEventHandler handler = (sender, house, room, menu) => { if (house == 11 && _farm.Engine.ControllerManager.GetController(11).Cache[11][0].GetOriginalTable("DashBoard").Rows.Last().Value == "23") changed.TrySetResult(menu); };
            engine.OnMenuChange += handler;
            try
            {
                File.WriteAllBytes(Path.Combine(_farm.Unit(11), DashboardFile + ".bin"), new byte[] { 0, 0, 23, 0 });

                Assert.True(changed.Task.Wait(TimeSpan.FromSeconds(20)));
                Assert.Equal(new[] { SetpointsMenu, 20, 30, 40 }, changed.Task.Result.SubMenus.Select(m => m.ID));
            }
            finally
            {
                engine.OnMenuChange -= handler;
            }
        }

        [Fact]
        public void GetSiteControllersInfoAnswersAfterInitializeFarm()
        {
            var engine = ScannedFarm();
            Dictionary<int, clsHouseStatus> houses = null;

            var answered = Task.Run(() => engine.GetSiteControllersInfo(new GetSiteControllersInfoCallArguments("1", "", 0, (result, id, data, status) => houses = status)));

            Assert.True(answered.Wait(TimeSpan.FromSeconds(20)));
            Assert.Contains(11, houses.Keys);

            // a scan that finds no house tells no controllers ready: the info answers once it has ended, with the houses known
            var another = new clsRNBLEngine(eInterfaceConfiguration.None, null);
            WaitForNoScan();
            another.InitializeFarm(new List<int> { 99 });
            try
            {
                houses = null;
                Assert.True(Task.Run(() => another.GetSiteControllersInfo(new GetSiteControllersInfoCallArguments("2", "", 0, (result, id, data, status) => houses = status))).Wait(TimeSpan.FromSeconds(20)));
                Assert.Contains(11, houses.Keys);
            }
            finally
            {
                WaitForNoScan();
                _farm.Engine.RnblService.ScanFarm(new List<int> { 11 }, true, false).Wait(); // the farm's state is Ready again (no house found left it HouseNotFound)
            }
        }

        // ValidateCache, run by each room's dashboard timer, reads the hot tables (menu 20, ActiveAlarms) and tells the client.
        [Fact]
        public void ValidateCacheRaisesTheMenuChangeOfAHotTable()
        {
            var engine = ScannedFarm();
            var cache = _farm.Engine.ControllerManager.GetController(11).Cache[11][0];
            var changed = new TaskCompletionSource<bool>();
            OnMenuChangeEventHandler handler = (sender, house, room, menu) =>
            {
                if (house == 11 && cache.GetOriginalTable("ActiveAlarms")?.Rows[0].Value == "6" && cache.ActiveAlarmsData?.Single().m_strAlarmMsg == "6")
                    changed.TrySetResult(true);
            };
            engine.OnMenuChange += handler;
            try
            {
                File.WriteAllBytes(Path.Combine(_farm.Unit(11), ActiveAlarmsFile + ".bin"), new byte[] { 6, 0, 1, 0 });

                Assert.True(changed.Task.Wait(TimeSpan.FromSeconds(20)));
            }
            finally
            {
                engine.OnMenuChange -= handler;
            }
        }

        // The background menu task, started by the scan once a controller's 17 cache signatures are in, re-reads the menu the user has open and tells the client of its change,
        // with the house's whole menu, which the gateway keeps as the house's menu (RNBL_GetMenu).
        [Fact]
        public void TheBackgroundTaskRaisesTheMenuChangeOfTheOpenMenu()
        {
            var engine = ScannedFarm();
            var setpoints = Path.Combine(_farm.Unit(11), SetpointsFile + ".bin");
            var before = File.ReadAllBytes(setpoints);
            var changed = new TaskCompletionSource<clsMenuItem>();
            OnMenuChangeEventHandler handler = (sender, house, room, menu) =>
            {
                if (house == 11 && _farm.Engine.ControllerManager.GetController(11).Cache[11][0].GetOriginalTable("Setpoints").Rows[0].Value == "29")
                    changed.TrySetResult(menu);
            };
            Assert.True(GetTable(engine, 11, SetpointsMenu, true).Wait(TimeSpan.FromSeconds(20)));
            engine.OnMenuChange += handler;
            try
            {
                File.WriteAllBytes(setpoints, new byte[] { 29, 0, before[2], before[3] });

                Assert.True(changed.Task.Wait(TimeSpan.FromSeconds(40)));
                Assert.Equal(new[] { SetpointsMenu, 20, 30, 40 }, changed.Task.Result.SubMenus.Select(m => m.ID));
                Assert.Equal("Set points", changed.Task.Result.SubMenus[0].MenuName);
            }
            finally
            {
                engine.OnMenuChange -= handler;
                File.WriteAllBytes(setpoints, before);
            }
        }

        [Fact]
        public async Task SendDataSetWritesTheSetPointAndItIsReadBack()
        {
            var engine = ScannedFarm();
            Task<bool> SendDataSet(string temperature)
            {
                var table = new Base.DataStructures.DataTable("Setpoints");
                table.AddColumn("TargetTemperature");
                table.AddColumn("Humidity");
                var row = table.NewRow();
                row[0] = temperature;
                row[1] = "50";
                table.Add(row);
                return ((RnblService)_farm.Engine.RnblService).SendDataSet(Guid.NewGuid().ToString(), 11, 0, new Base.DataStructures.DataSet { table }, SetpointsMenu, "");
            }
            var before = File.ReadAllBytes(Path.Combine(_farm.Unit(11), SetpointsFile + ".bin"))[0].ToString();
            try
            {
                Assert.True(await SendDataSet("31"));

                Assert.Equal(new byte[] { 31, 0, 50, 0 }, File.ReadAllBytes(Path.Combine(_farm.Unit(11), SetpointsFile + ".bin")));
                var (_, reread) = await GetTable(engine, 11, SetpointsMenu);
                Assert.Equal("31", reread.Tables["Data"].Rows[0]["TargetTemperature"]);
            }
            finally
            {
                await SendDataSet(before);
            }
        }

        [Fact]
        public async Task ASetOfATableThatIsNoSetPointSucceeds()
        {
            ScannedFarm();
            var table = new Base.DataStructures.DataTable("Data");
            table.AddColumn("Language");
            var row = table.NewRow();
            row[0] = "1";
            table.Add(row);

            Assert.True(await _farm.Engine.RnblService.SendSetCommandAsync(Guid.NewGuid().ToString(), 11, 0, new Base.DataStructures.DataSet { table }, 40));

            Assert.Equal(new byte[] { 1, 0 }, File.ReadAllBytes(Path.Combine(_farm.Unit(11), LoginPreferencesFile + ".bin")));
        }

        [Fact]
        public void ANewActiveAlarmRaisesTheAlarmChange()
        {
            var engine = ScannedFarm();
            var changed = new TaskCompletionSource<List<Velvono.Interfaces.Models.AlarmData>>();
            OnAlarmChangedEventHandler handler = (sender, house, room, alarms) => { if (house == 11 && alarms.Any(a => a.m_strAlarmMsg == "5")) changed.TrySetResult(alarms); };
            engine.OnAlarmChanged += handler;
            try
            {
                File.WriteAllBytes(Path.Combine(_farm.Unit(11), ActiveAlarmsFile + ".bin"), new byte[] { 5, 0, 1, 0 });

                Assert.True(changed.Task.Wait(TimeSpan.FromSeconds(20)));
                var alarm = _farm.Engine.ControllerManager.GetController(11).Cache[11][0].ActiveAlarmsData.Single();
                Assert.Equal("5", alarm.m_strAlarmMsg);
                Assert.True(alarm.m_boolAlarmState);
            }
            finally
            {
                engine.OnAlarmChanged -= handler;
            }
        }

        [Fact]
        public async Task ADumpedRequestFailsTheReadAndMarksTheControllerDisconnected()
        {
            var engine = ScannedFarm();
            Directory.Delete(_farm.Unit(12), true);

            var (result, data) = await GetTable(engine, 12, SetpointsMenu, true);

            Assert.Equal(eRNBLResult.API_ERROR, result);
            Assert.Null(data);
            Assert.Equal(DeviceStatus.Offline, _farm.Engine.ControllerManager.GetController(12).DeviceStatus);
            Assert.True(_farm.Engine.ControllerManager.FailedControllers.ContainsKey(12));
        }
    }
}
