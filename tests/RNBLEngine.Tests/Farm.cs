using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using DalnoMex;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// A farm on the controller stand-in (stubs/ControllerSimulator, layout in its Farm.cs) on a socat
    /// pseudo-terminal pair, scanned once by the engine as its host starts it: RNBLEngine's clsRNBLEngine over
    /// the serial line, InitializeFarm with the farm's houses, then OnSiteControllersReady.
    /// A touch panel starts it on its one house instead: InitializeTouch, then OnTouchReady.
    /// House 1: a Platinum Pro (type 20) whose version names its sub type 4, virtual type 1104. House 2: an AC2000 broiler (type 2) with its temperature curve
    /// (command 10) and pressure (15). House 3: an AC2000 breeder (type 3). House 4: an AC2000 broiler whose software
    /// (7.1) the engine does not support. House 5 is not on the line. Houses 6, 7 and 8: an RSW2 (type 4),
    /// an Irrigation (type 91) and a Smart (type 61).
    /// </summary>
    public class Farm : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "rnbl_" + Guid.NewGuid().ToString("N"));
        public string FarmFolder => Path.Combine(Folder, "farm");
        public string HostPty => Path.Combine(Folder, "ttyHost");
        public static readonly List<int> Houses = new List<int> { 1, 2, 3, 4, 5, 6, 7, 8 };
        public readonly List<int> Searched;

        public readonly clsRNBLEngine Engine;
        public readonly List<clsHouseScan> Scan = new List<clsHouseScan>();
        public Dictionary<int, clsControllerLayout> SiteControllers;
        public ControllerInfo TouchController;
        public int KeepAlives;
        // The stand-in's line per request it answers: "unit U command C type T direction D address A block B".
        public readonly List<string> Requests = new List<string>();
        private readonly ManualResetEvent m_ready = new ManualResetEvent(false);
        private Process m_socat, m_simulator;
        private readonly eCommType m_commType;
        private GatewayCommService.GatewayStandIn m_gateway;

        // The temperature curve: ten days of a UInt16 day and three Singles (vent, heat, cool), big endian.
        public static byte[] Curve(params float[][] days)
        {
            var bytes = new List<byte>();
            for (int i = 0; i < 10; i++)
            {
                float[] d = i < days.Length ? days[i] : new float[4];
                bytes.AddRange(BigEndian(BitConverter.GetBytes((ushort)d[0])));
                for (int k = 1; k < 4; k++) bytes.AddRange(BigEndian(BitConverter.GetBytes(d[k])));
            }
            return bytes.ToArray();
        }

        // The Irrigation's water run times (23): sixty programs of a method, three volumes and three times (seconds); program 1 by
        // method 1, 12.5 water over an hour. Its sensors log: the header (196: two signatures, last record 3), the selected items
        // (36: a group and a flag for each of the 78 items; date, time, average humidity and humidity 1) and records 1 to 3 (94:
        // index, date, time, then the humidities in tenths).
        public static Dictionary<int, byte[]> IrrigationTables()
        {
            var programs = new List<byte>();
            for (int i = 0; i < 60; i++)
            {
                programs.Add((byte)(i == 0 ? 1 : 0));
                programs.AddRange(new float[] { i == 0 ? 12.5f : 0, 0, 0 }.SelectMany(BitConverter.GetBytes));
                programs.AddRange(new uint[] { i == 0 ? 3600u : 0, 0, 0 }.SelectMany(BitConverter.GetBytes));
            }
            var selected = new Dictionary<int, byte> { [0] = 10, [1] = 11, [11] = 12, [12] = 12 };
            return new Dictionary<int, byte[]>
            {
                [23] = programs.ToArray(),
                [196] = new[] { 0x5D8F5000, 0x5D8F5100, 3 }.SelectMany(BitConverter.GetBytes).ToArray(),
                [36] = Enumerable.Range(0, 78).SelectMany(i => selected.ContainsKey(i) ? new byte[] { selected[i], 1 } : new byte[2]).ToArray(),
                [94] = Enumerable.Range(1, 3).SelectMany(n => new[] { n, (26 << 9) + (3 << 5) + n, 3600 * n, 600 + 10 * n, 500 }).SelectMany(BitConverter.GetBytes).ToArray()
            };
        }

        // Made as the gateway (DalraZoCore's clsRNBLAPI_Gateway) makes it.
        public Farm() : this(eInterfaceConfiguration.Unique, Houses)
        {
        }

        protected Farm(eInterfaceConfiguration configuration, List<int> houses, eCommType commType = eCommType.SerialPort)
        {
            Searched = houses;
            m_commType = commType;
            // Each family as the controller stand-in lays it (its Farm.Families), with these tables of its own.
            Lay(1, "PlatinumPro", new Dictionary<int, byte[]>
            {
                // Passwords (command 18): owner 1111, user 1 1234, the others none.
                { 18, new byte[] { 0x57, 4, 0xD2, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0 } },
                // Timer settings (244): five Int16 pairs (off, on); the grid shows the last four.
                { 244, new byte[] { 0, 0, 0, 0, 30, 0, 10, 0, 40, 0, 20, 0, 0, 0, 0, 0, 0, 0, 0, 0 } }
            });
            Lay(2, "AC2000Broiler", new Dictionary<int, byte[]>
            {
                { 10, Curve(new float[] { 1, 30, 28, 32 }, new float[] { 7, 28, 26, 30 }) },
                // Pressure (15), big endian: open, close, delay, then the Int16 min 10, max 50, low alarm 20, high alarm 40 and hysteresis 5, then two Singles.
                { 15, new byte[] { 0, 0, 0, 0, 10, 0, 50, 0, 20, 0, 40, 0, 5, 0, 0, 0, 0, 0, 0, 0, 0 } }
            });
            Lay(3, "AC2000Breeder");
            Lay(4, "AC2000Broiler", new Dictionary<int, byte[]> { { 1, ControllerSimulator.Farm.Version(0, 0, 7, 1, 0, true) } });
            Lay(6, "RSW2");
            Lay(7, "Irrigation", IrrigationTables());
            Lay(8, "Smart");
            LayMore();
            try
            {
                if (commType == eCommType.CommunicatorService) StartGateway(); else StartControllerLine();
                Engine = new clsRNBLEngine(configuration, GUI(HostPty), houses);
                Engine.OnScanProgress += (s, h, r, scan) => { lock (Scan) Scan.Add(scan); };
                // A farm is ready with its site's controllers, a touch panel with its one controller.
                Engine.OnSiteControllersReady += (s, d) => { SiteControllers = d; m_ready.Set(); };
                Engine.OnTouchReady += (s, info) => { TouchController = info; m_ready.Set(); };
                Engine.OnKeepAlive += s => Interlocked.Increment(ref KeepAlives);
                if (configuration == eInterfaceConfiguration.TOUCH) Engine.InitializeTouch(); else Engine.InitializeFarm(houses);
                if (!m_ready.WaitOne(120000)) throw new TimeoutException("The engine did not get ready.");
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        public GUIConfig GUI(string port) => new GUIConfig
        {
            FarmName = "Farm", WorkingFolder = Path.Combine(Folder, "work"), GlobalFolderAvailbleForWritingFiles = Path.Combine(Folder, "files"), COM_PORT = port, Baudrate = 9600,
            MaxSiteControllers = Searched.Count, CommunicationType = m_commType, AppSettingsDictionary = new Dictionary<string, string>(),
            GatewayInboxFolder = Box("InBox"), GatewayOutboxFolder = Box("OutBox"), GatewayCompleteFolder = Box("Complete"), GatewayErrorFolder = Box("Dumped")
        };

        string Box(string name) => Path.Combine(Folder, "parser_" + name) + Path.DirectorySeparatorChar;

        // The gateway communication service's stand-in serves RNMultiCommPortAdapter's request folders from the same farm.
        void StartGateway()
        {
            File.WriteAllText(Path.Combine(Folder, GatewayCommService.GatewayStandIn.ConfigFileName), $"<gwcm_config><Directories><InboxDir>{Box("InBox")}</InboxDir></Directories></gwcm_config>");
            m_gateway = new GatewayCommService.GatewayStandIn(Folder, FarmFolder);
            m_gateway.Start();
        }

        public string[] RequestsFor(int unit, int command) { lock (Requests) return Requests.Where(r => r.StartsWith($"unit {unit} command {command} ")).ToArray(); }

        /// <summary>A house's table as the web site asks it (GetTable), once its callback has come.</summary>
        public DataSet GetTable(int house, int menu, out eRNBLResult result)
        {
            DataSet data = null;
            eRNBLResult got = eRNBLResult.API_NULL_RESULT;
            var done = new ManualResetEvent(false);
            Engine.GetTable(new GetTableCallArguments(Guid.NewGuid().ToString(), "test", house, 0, menu, 1,
                (res, h, r, m, id, ds) => { got = res; data = ds; done.Set(); }, true));
            Assert.True(done.WaitOne(60000), "no GetTable callback");
            result = got;
            return data;
        }

        /// <summary>A table that the engine read (API_SUCCESS).</summary>
        public DataSet Read(int house, int menu)
        {
            DataSet data = GetTable(house, menu, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            return data;
        }

        /// <summary>A house's menus (GetControllerLayout), once its callback has come.</summary>
        public clsMenuItem Layout(int house)
        {
            clsMenuItem menu = null;
            var done = new ManualResetEvent(false);
            Engine.GetControllerLayout(new GetControllerMenuLayoutCallArguments(Guid.NewGuid().ToString(), "test", house, 1, (res, h, r, m, id) => { menu = m; done.Set(); }));
            Assert.True(done.WaitOne(60000), "no GetControllerLayout callback");
            return menu;
        }

        public byte[] Table(int unit, int command) => File.ReadAllBytes(Path.Combine(FarmFolder, unit.ToString(), command + ".bin"));

        static byte[] BigEndian(byte[] b) { if (BitConverter.IsLittleEndian) Array.Reverse(b); return b; }

        protected void Lay(int unit, string family, Dictionary<int, byte[]> tables = null) => ControllerSimulator.Farm.Lay(FarmFolder, unit, family, tables);

        // A farm of a test's own lays more units or tables here, before the line starts.
        protected virtual void LayMore() { }

        void StartControllerLine()
        {
            string device = Path.Combine(Folder, "ttyController");
            m_socat = Process.Start(new ProcessStartInfo("socat", $"pty,raw,echo=0,link={HostPty} pty,raw,echo=0,link={device}") { UseShellExecute = false });
            for (int i = 0; i < 100 && !(File.Exists(HostPty) && File.Exists(device)); i++) Thread.Sleep(50);
            string simulator = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe");
            m_simulator = Process.Start(new ProcessStartInfo("mono", $"\"{simulator}\" \"{device}\" \"{FarmFolder}\"") { UseShellExecute = false, RedirectStandardOutput = true });
            // Its first line, "ready", says the stand-in has its end open; later lines are the requests.
            var ready = new ManualResetEvent(false);
            m_simulator.OutputDataReceived += (s, e) => { ready.Set(); if (e.Data != null) lock (Requests) Requests.Add(e.Data); };
            m_simulator.BeginOutputReadLine();
            ready.WaitOne(10000);
        }

        public void Dispose()
        {
            // Shut down and disposed as the gateway (DalraZoCore) does.
            try { Engine?.Shutdown(); Engine?.Dispose(); } catch { }
            m_gateway?.Dispose();
            foreach (var p in new[] { m_simulator, m_socat })
                if (p != null && !p.HasExited) { try { p.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } p.WaitForExit(); } // a kill that fails: it ended by itself meanwhile
            try { Directory.Delete(Folder, true); } catch { }
        }
    }

    /// <summary>The same farm reached through the gateway communication service's request folders, as the gateway does when that service runs.</summary>
    public class GatewayServiceFarm : Farm
    {
        public GatewayServiceFarm() : base(eInterfaceConfiguration.Unique, Houses, eCommType.CommunicatorService)
        {
        }

        // RNMultiCommPortAdapter reads every unit through the service little endian (VelvonoNetAPI.Ping), so house 2 is laid so: 7.5.0, its curve's
        // day 1 vent 30, heat 28, cool 32. Folder 0 holds the gateway's virtual table, no controller.
        protected override void LayMore()
        {
            Lay(2, "AC2000Broiler", new Dictionary<int, byte[]> { { 1, ControllerSimulator.Farm.Version(0, 0, 7, 5, 0, false) },
                { 10, BitConverter.GetBytes((ushort)1).Concat(new[] { 30f, 28f, 32f }.SelectMany(BitConverter.GetBytes)).Concat(new byte[126]).ToArray() } });
            File.WriteAllText(Path.Combine(FarmFolder, "2", "unit.txt"), "2 0 0 5");
            Directory.CreateDirectory(Path.Combine(FarmFolder, "0"));
        }
    }

    /// <summary>A touch panel on the farm's Irrigation (house 7).</summary>
    public class IrrigationTouchFarm : Farm
    {
        public IrrigationTouchFarm() : base(eInterfaceConfiguration.TOUCH, new List<int> { 7 })
        {
        }
    }

    /// <summary>A touch panel on house 2 of the same farm.</summary>
    public class TouchFarm : Farm
    {
        public TouchFarm() : base(eInterfaceConfiguration.TOUCH, new List<int> { 2 })
        {
        }
    }

    /// <summary>House 2 of the same farm alone, to which a rescan (the gateway's InitializeVelvonoNet) adds others.</summary>
    public class OneHouseFarm : Farm
    {
        public OneHouseFarm() : base(eInterfaceConfiguration.Unique, new List<int> { 2 })
        {
        }
    }
}
