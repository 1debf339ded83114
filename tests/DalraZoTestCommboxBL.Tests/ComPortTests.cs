using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.TestCommbox.BL.TestTypes;
using Xunit;

namespace DalraZo.TestCommbox.BL.Tests
{
    /// <summary>The serial port test (the engine opens the port at 9600) on one end of a socat pseudo-terminal pair.</summary>
    public class ComPortTests
    {
        [Fact]
        public void ThePortTestPassesOnASerialLineAndFailsOnAMissingPort()
        {
            string folder = Path.Combine(Path.GetTempPath(), "h043-com-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string host = Path.Combine(folder, "ttyHost"), device = Path.Combine(folder, "ttyController");
            clsMngStat_AppSettings.RNBLWorkingFolder = folder;
            clsRNBLAPI_Gateway.LogManagerObj = new clsMngIns_Log();
            Process socat = Process.Start(new ProcessStartInfo("socat", string.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", host, device)) { UseShellExecute = false });
            try
            {
                for (int i = 0; i < 100 && !(File.Exists(host) && File.Exists(device)); i++) Thread.Sleep(50);

                var line = new TestComConnection(1, "AP_CommboxTest_Comm_X_Connection||1", host, null);
                Assert.True(line.RunTest());

                var missing = new TestComConnection(2, "AP_CommboxTest_Comm_X_Connection||2", Path.Combine(folder, "ttyNone"), null);
                Assert.False(missing.RunTest());
                Assert.Equal("AP_TestCommbox_ComPortConnectionFaild", missing.lstValidations[0].MessageLanguageKey);
            }
            finally
            {
                try { socat.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } // it ended by itself meanwhile
            }
        }
    }
}
