using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace DalraZoCore.Tests
{
    /// <summary>
    /// The controller stand-in on a socat pseudo-terminal pair, its farm a PlatinumPro controller (unit 1, type 20) and the
    /// units added; the test host opens HostPty (libptymodemlines.so is preloaded by the run settings).
    /// </summary>
    public sealed class ControllerLine : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "dalrazo_line_" + Guid.NewGuid().ToString("N"));
        public readonly string HostPty;
        private readonly Process _socat;
        private readonly Process _simulator;
        private readonly string _farm;

        public ControllerLine()
        {
            string farm = _farm = Path.Combine(Folder, "farm");
            Directory.CreateDirectory(Path.Combine(farm, "1"));
            File.WriteAllText(Path.Combine(farm, "1", "unit.txt"), "20 0 0 5");
            HostPty = Path.Combine(Folder, "ttyHost");
            string device = Path.Combine(Folder, "ttyController");
            _socat = Process.Start(new ProcessStartInfo("socat", string.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", HostPty, device)) { UseShellExecute = false });
            for (int i = 0; i < 100 && !(File.Exists(HostPty) && File.Exists(device)); i++) Thread.Sleep(50);
            string simulator = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe");
            _simulator = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" \"{1}\" \"{2}\"", simulator, device, farm)) { UseShellExecute = false, RedirectStandardOutput = true });
            // its first line, "ready", says the stand-in has its end open
            var ready = new ManualResetEvent(false);
            _simulator.OutputDataReceived += (sender, e) => ready.Set();
            _simulator.BeginOutputReadLine();
            ready.WaitOne(10000);
        }

        /// <summary>A unit of a family as the controller stand-in lays it (its Farm.Families).</summary>
        public void AddUnit(int address, string family)
        {
            ControllerSimulator.Farm.Lay(_farm, address, family);
        }

        public void Dispose()
        {
            foreach (Process started in new[] { _simulator, _socat })
            {
                if (!started.HasExited)
                {
                    try { started.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } // it ended by itself meanwhile
                    started.WaitForExit();
                }
            }
            Directory.Delete(Folder, true);
        }
    }
}
