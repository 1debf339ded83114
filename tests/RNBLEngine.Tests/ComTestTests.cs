using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// The communication test as the gateway runs it (DalraZoCore's RunComTest): one engine of its own, kept for
    /// every test, on the port to check, whose callback tells whether the port opens.
    /// </summary>
    public class ComTestTests : IDisposable
    {
        private readonly string m_folder = Path.Combine(Path.GetTempPath(), "comtest_" + Guid.NewGuid().ToString("N"));
        private readonly Process m_socat;

        public ComTestTests()
        {
            Directory.CreateDirectory(m_folder);
            m_socat = Process.Start(new ProcessStartInfo("socat", $"pty,raw,echo=0,link={Port} pty,raw,echo=0,link={Path.Combine(m_folder, "ttyOther")}") { UseShellExecute = false });
            for (int i = 0; i < 100 && !File.Exists(Port); i++) Thread.Sleep(50);
        }

        private string Port => Path.Combine(m_folder, "ttyHost");

        private (eRNBLResult, clsComTestResult) RunComTest(clsRNBLEngine engine, string port)
        {
            eRNBLResult result = eRNBLResult.API_NULL_RESULT;
            clsComTestResult comTest = null;
            var done = new ManualResetEvent(false);
            Assert.True(engine.RunComTest(new ComTestCallArguments(port, 9600, 1, (res, h, r) => { result = res; comTest = r; done.Set(); })));
            Assert.True(done.WaitOne(20000), "no ComTest callback");
            return (result, comTest);
        }

        [Fact]
        public void ComTestOpensTheGivenPortAndReportsAMissingOne()
        {
            var engine = new clsRNBLEngine(eInterfaceConfiguration.Gateway, new GUIConfig
            {
                COM_PORT = Port, Baudrate = 9600, CommunicationType = eCommType.SerialPort, WorkingFolder = Path.Combine(m_folder, "work")
            });
            var (result, comTest) = RunComTest(engine, Port);
            Assert.Equal(eRNBLResult.API_SUCCESS, result);
            Assert.Equal(eComTestResult.OK, comTest.ComTestResult);

            // The same engine runs a second test once the first has answered.
            (result, comTest) = RunComTest(engine, Path.Combine(m_folder, "ttyMissing"));
            Assert.Equal(eRNBLResult.API_ERROR, result);
            Assert.Equal(eComTestResult.COM_ERROR, comTest.ComTestResult);
        }

        public void Dispose()
        {
            if (!m_socat.HasExited) { try { m_socat.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } m_socat.WaitForExit(); } // a kill that fails: it ended by itself meanwhile
            try { Directory.Delete(m_folder, true); } catch { }
        }
    }
}
