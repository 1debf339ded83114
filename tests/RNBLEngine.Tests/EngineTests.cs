using System;
using System.Data;
using System.Linq;
using System.Threading;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// The engine's jobs through RNBLEngine's IRNBLEngine, as the web site calls them, on the farm of Farm.cs.
    /// </summary>
    public class EngineTests : IClassFixture<Farm>
    {
        private readonly Farm m_farm;

        public EngineTests(Farm farm)
        {
            m_farm = farm;
        }

        private clsHouseScan[] Scanned(eScanUpdateType step, int house)
        {
            lock (m_farm.Scan) return m_farm.Scan.Where(s => s.intHouseNumber == house && s.eScanUpdateType == step).ToArray();
        }

        private clsHouseScan[] Analyzed(int house) => Scanned(eScanUpdateType.ANALYZE, house);

        private DataSet GetTable(int house, int menu, out eRNBLResult result) => m_farm.GetTable(house, menu, out result);

        [Fact]
        public void ScanFindsTheHousesOnTheLineAndLoadsEachFamilysControllerClass()
        {
            Assert.Equal(new[] { 1, 2, 3, 4, 6, 7, 8 }, Farm.Houses.Where(h => Scanned(eScanUpdateType.PING, h).Any(s => s.eScanUpdateResult == eScanUpdateResult.PASSED)));
            // The controller class is picked by the type byte the ping answers with.
            // A Platinum takes its virtual type from the sub type its version names (1100 + 4).
            Assert.Contains(Analyzed(1), s => s.eScanUpdateResult == eScanUpdateResult.PASSED && s.strControllerType == "PLATINUM_PLUS_PRO_BROILER_PRECISION" && s.strController == "8.1.0");
            Assert.Contains(Analyzed(2), s => s.eScanUpdateResult == eScanUpdateResult.PASSED && s.strControllerType == "AC2000_BROILER");
            Assert.Contains(Analyzed(3), s => s.eScanUpdateResult == eScanUpdateResult.PASSED && s.strController == "7.5.0");
            // The farm is made as the gateway makes it (Unique), and its controllers get ready: each family the engine tells apart.
            Assert.Equal(new[] { 1, 2, 3, 6, 7, 8 }, m_farm.SiteControllers.Keys.OrderBy(k => k));
            Assert.Equal(new[] { "cControl_PlatinumPro", "cControl_AC2000Broiler", "cControl_AC2000Breeder", "cControl_Rsw2", "cControl_Irrigation", "cControl_Smart" },
                m_farm.SiteControllers.OrderBy(c => c.Key).Select(c => c.Value.ControllerInfo.ClassName));
        }

        [Fact]
        public void ThePlatinumGivesItsMenusAndReadsATimerTable()
        {
            Assert.Contains(m_farm.Layout(1).SubMenus.SelectMany(m => m.SubMenus), m => m.ID == 244 && m.MenuName == "Timer Settings");

            DataSet data = GetTable(1, 244, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            DataTable timers = data.Tables["Data"];
            Assert.Equal(new[] { "Timer", "On", "Off" }, timers.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(new object[] { "2", "20", "40" }, timers.Rows[1].ItemArray.Select(v => v.ToString()));
        }

        [Fact]
        public void MainScreenRequestsAskedAtOnceAreEachAnswered()
        {
            // A page's main screen (0) and the dashboard's sync (2) of several houses, asked by the host's threads at once.
            var results = Enumerable.Range(0, 16).AsParallel().WithDegreeOfParallelism(16)
                .Select(i => { GetTable(new[] { 1, 2, 3, 6 }[i % 4], i % 3 == 0 ? 2 : 0, out eRNBLResult result); return result; }).ToArray();
            Assert.All(results, r => Assert.Equal(eRNBLResult.API_SUCCESS, r));
        }

        [Fact]
        public void GetHistoryTablesListsEachControllersHistoryMenus()
        {
            var history = m_farm.Engine.GetHistoryTables(new GetHistoryTablesCallArguments("test"));
            Assert.Equal("Humidity History", history[1][84]);
            Assert.Equal("Alarm History", history[2][87]);
        }

        [Fact]
        public void TheIrrigationListsAndReadsItsProgramTableAndItsSensorsLog()
        {
            // The RSW2 layout files hold the Irrigation's menus under its family; the RSW2 itself is not offered them.
            Assert.Contains(m_farm.Layout(7).SubMenus.SelectMany(m => m.SubMenus), m => m.ID == 23 && m.MenuName == "Water Run Time");
            Assert.DoesNotContain(m_farm.Layout(6).SubMenus.SelectMany(m => m.SubMenus), m => m.ID == 23);

            DataTable programs = GetTable(7, 23, out eRNBLResult result).Tables["Data"];
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal(new object[] { "1", "1", "12.5", "01:00:00" }, new[] { "Program", "Method", "Water", "Water_Time" }.Select(c => programs.Rows[0]["ProgWaterRunTime_" + c].ToString()));

            DataTable log = GetTable(7, 94, out result).Tables["Data"];
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal(new[] { "61.0", "62.0", "63.0" }, log.Rows.Cast<DataRow>().Select(r => r["HistorySensorsLog_HUMIDITY_AVG"].ToString()));
        }

        [Fact]
        public void LogInOnThePlatinumChecksItsPasswordTable()
        {
            bool? unlocked = null;
            var done = new AutoResetEvent(false);
            OnSystemUnLockedOKEventHandler handler = (s, h, r, ok) => { if (h == 1) { unlocked = ok; done.Set(); } };
            m_farm.Engine.OnSystemUnLockedOK += handler;
            try
            {
                m_farm.Engine.LogIn(1, "USER 1", "1111");
                Assert.True(done.WaitOne(20000), "no OnSystemUnLockedOK");
                Assert.False(unlocked);
                Assert.Equal(0, m_farm.Table(1, 266)[0]);

                // The controller is told who logged in (PasswordAuthentication.USER1).
                m_farm.Engine.LogIn(1, "USER 1", "1234");
                Assert.True(done.WaitOne(20000), "no OnSystemUnLockedOK");
                Assert.True(unlocked);
                Assert.Equal((byte)DalnoMex.PasswordAuthentication.USER1, m_farm.Table(1, 266)[0]);
            }
            finally
            {
                m_farm.Engine.OnSystemUnLockedOK -= handler;
            }
        }

        [Fact]
        public void ScanRefusesAnUnsupportedVersionAndSkipsAHouseThatDoesNotAnswer()
        {
            Assert.Contains(Analyzed(4), s => s.eScanUpdateResult == eScanUpdateResult.NOT_SUPPORTED && s.strController == "7.1.0");
            Assert.DoesNotContain(4, m_farm.SiteControllers.Keys);
            Assert.Contains(Scanned(eScanUpdateType.PING, 5), s => s.eScanUpdateResult == eScanUpdateResult.FAILED);
            Assert.DoesNotContain(Scanned(eScanUpdateType.PING, 5), s => s.eScanUpdateResult == eScanUpdateResult.PASSED);
        }

        [Fact]
        public void GetTableReadsTheTemperatureCurveFromTheController()
        {
            DataSet data = GetTable(2, 10, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            DataTable curve = data.Tables["Data"];
            Assert.Equal(new[] { "Day", "Vent", "Heat", "Cool" }, curve.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(new object[] { "7", "28", "26", "30" }, curve.Rows[1].ItemArray.Select(v => v.ToString()));
        }

        [Fact]
        public void ATableIsStillReadWhenTheHousesTaskTokenWasJustCancelled()
        {
            // A page's next request cancels the house's running task; a task made meanwhile takes the token just cancelled.
            const System.Reflection.BindingFlags inner = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
            object engine = m_farm.Engine.GetType().GetField("rnblObj", inner).GetValue(m_farm.Engine);
            object site = typeof(ValbeTix.clsRNBLEngine).GetProperty("m_objSite", inner).GetValue(engine);
            var managers = (ValbeTix.clsMngIns_ControllersManagerDictionary)site.GetType().GetField("dicControllerManagers", inner).GetValue(site);
            var cancelled = new CancellationTokenSource();
            cancelled.Cancel();
            typeof(ValbeTix.clsControllerManager).GetField("m_cancellationToken", inner).SetValue(managers[2], cancelled.Token);
            GetTable(2, 10, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
        }

        [Fact]
        public void SaveWritesAChangeToTheControllerAndItReadsBack()
        {
            DataSet data = GetTable(2, 10, out _);
            data.Tables["Data"].Rows[0]["Heat"] = 27.5;
            eRNBLResult saved = eRNBLResult.API_NULL_RESULT;
            var done = new ManualResetEvent(false);
            m_farm.Engine.Save(new SaveCallArguments(Guid.NewGuid().ToString(), "test", 2, 0, 10, data, 1, (res, h, r, m, id) => { saved = res; done.Set(); }));
            Assert.True(done.WaitOne(20000), "no Save callback");
            Assert.Equal(eRNBLResult.API_SUCCESS, saved);

            Assert.Equal(Farm.Curve(new float[] { 1, 30, 27.5f, 32 }, new float[] { 7, 28, 26, 30 }), m_farm.Table(2, 10));
            Assert.Equal("27.5", GetTable(2, 10, out _).Tables["Data"].Rows[0]["Heat"].ToString());
        }

        [Fact]
        public void GetSiteControllersInfoGivesEachHousesDashboardRow()
        {
            DataSet data = null;
            System.Collections.Generic.Dictionary<int, clsHouseStatus> statuses = null;
            eRNBLResult result = eRNBLResult.API_NULL_RESULT;
            var done = new ManualResetEvent(false);
            m_farm.Engine.GetSiteControllersInfo(new GetSiteControllersInfoCallArguments(Guid.NewGuid().ToString(), "test", 0,
                (res, id, ds, houses) => { result = res; data = ds; statuses = houses; done.Set(); }));
            Assert.True(done.WaitOne(30000), "no GetSiteControllersInfo callback");
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal(new[] { 1, 2, 3, 6, 7, 8 }, statuses.Keys.OrderBy(k => k));
            DataTable houses = data.Tables["Houses"];
            Assert.Equal(new[] { "1", "2", "3", "6", "7", "8" }, houses.Rows.Cast<DataRow>().Select(r => r["House_Number"].ToString()).OrderBy(h => h));
            // Each controller fills the dashboard fields of its own family.
            DataRow platinum = houses.Select("House_Number = '1'")[0], broiler = houses.Select("House_Number = '2'")[0];
            Assert.Equal("0", platinum["GrowthDay"].ToString());
            Assert.Equal(DBNull.Value, platinum["Heat_Status"]);
            Assert.Equal("LangKey_Off", broiler["Heat_Status"]);
            Assert.Equal(DBNull.Value, broiler["GrowthDay"]);
            Assert.Equal(new[] { "40", "20" }, new[] { "Room_Press_High_Alarm", "Room_Press_Low_Alarm" }.Select(c => broiler[c].ToString()));
            Assert.Contains(data.Tables["UnitTypes"].Rows.Cast<DataRow>(), r => r["TableName"].ToString() == "Houses");
            Assert.NotNull(data.Tables["Alarms"].Columns["Alarm_Message"]);
            // The site's row: the controllers of all houses, in the dashboard's fixed metric units.
            DataRow site = data.Tables["Global"].Rows.Cast<DataRow>().Single();
            Assert.Equal("LangKey_M3H", site["CAPACITY_UNIT"]);
            Assert.Equal("AP_VolumeFluidUnits_Litter_Sign", site["VOLUME_RESULT_UNIT"]);
            Assert.Equal("0", site["NUMBER_CONTROLLERS_IN_ALARM"].ToString());
        }

        [Fact]
        public void GetControllerStatusAnswersOnlyOffTheMainScreen()
        {
            eRNBLResult result = eRNBLResult.API_NULL_RESULT;
            clsControllerStatus status = null;
            var done = new AutoResetEvent(false);
            GetControllerStatusCallback callback = (res, h, r, id, s) => { result = res; status = s; done.Set(); };
            // On its main screen the breeder's status comes with the main screen, not as a reply.
            m_farm.Engine.GetControllerStatus(new GetControllerStatusCallArguments(Guid.NewGuid().ToString(), "test", 3, 0, callback));
            Assert.False(done.WaitOne(3000), "a status reply on the main screen");
            // A table read takes it off the main screen; the status is read from the controller.
            GetTable(3, 10, out _);
            m_farm.Engine.GetControllerStatus(new GetControllerStatusCallArguments(Guid.NewGuid().ToString(), "test", 3, 0, callback));
            Assert.True(done.WaitOne(20000), "no GetControllerStatus callback");
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Empty(status.Users);
            Assert.False(status.IsLocked);
        }

        [Fact]
        public void LogInOnAControllerWithoutOneIsRefused()
        {
            bool? unlocked = null;
            var done = new ManualResetEvent(false);
            OnSystemUnLockedOKEventHandler handler = (s, h, r, ok) => { if (h == 3) { unlocked = ok; done.Set(); } };
            m_farm.Engine.OnSystemUnLockedOK += handler;
            try
            {
                m_farm.Engine.LogIn(3, "Advanced", "1234");
                Assert.True(done.WaitOne(10000), "no OnSystemUnLockedOK");
                Assert.False(unlocked);
            }
            finally
            {
                m_farm.Engine.OnSystemUnLockedOK -= handler;
            }
        }
    }

    /// <summary>An RSW2 (house 6) that refuses its time table (43).</summary>
    public class Rsw2TimeRefusedFarm : Farm
    {
        public Rsw2TimeRefusedFarm() : base(eInterfaceConfiguration.Unique, new System.Collections.Generic.List<int> { 6 })
        {
        }

        protected override void LayMore() => Lay(6, "RSW2", new System.Collections.Generic.Dictionary<int, byte[]> { { 43, new byte[0] } });
    }

    /// <summary>The house's status (growth day and time) that a main-screen read raises, as the gateway hears it.</summary>
    public class Rsw2OverviewTests : IClassFixture<Rsw2TimeRefusedFarm>
    {
        private readonly Rsw2TimeRefusedFarm m_farm;

        public Rsw2OverviewTests(Rsw2TimeRefusedFarm farm)
        {
            m_farm = farm;
        }

        [Fact]
        public void AMainScreenReadWhoseTimeReadIsRefusedStillSendsTheHousesStatus()
        {
            var houses = new System.Collections.Concurrent.BlockingCollection<int>();
            OnControllerDTChangedEventHandler handler = (s, h, r, status) => houses.Add(h);
            m_farm.Engine.OnControllerDTChanged += handler;
            try
            {
                m_farm.GetTable(6, 0, out _);
                Assert.True(houses.TryTake(out int house, 30000), "no OnControllerDTChanged");
                Assert.Equal(6, house);
            }
            finally
            {
                m_farm.Engine.OnControllerDTChanged -= handler;
            }
        }
    }
}
