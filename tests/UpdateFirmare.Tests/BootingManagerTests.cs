using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Xml;
using Xunit;

namespace UpdateFirmare.Tests
{
    /// <summary>
    /// Runs UpdateFirmare.exe as its own process, with the shipped ConfigForTest.xml pointed at a
    /// folder of each test's own; the test plays the power-folder side of the handshake.
    /// </summary>
    public class BootingManagerTests : IDisposable
    {
        readonly string m_strRoot = Path.Combine(Path.GetTempPath(), "UpdateFirmareTests_" + Guid.NewGuid().ToString("N"));
        readonly string m_strFirmwareFolder;
        readonly string m_strPowerFolder;
        readonly string m_strFirmwareName;
        readonly string m_strRequestName;
        readonly string m_strExe;

        public BootingManagerTests()
        {
            string programFolder = AppDomain.CurrentDomain.BaseDirectory;
            string runFolder = Path.Combine(m_strRoot, "program");
            Directory.CreateDirectory(runFolder);
            // Under MONO_IOMAP the log "c:\temp\..." is opened as "c:/temp/..." below the working folder.
            Directory.CreateDirectory(Path.Combine(runFolder, "c:", "temp"));
            m_strFirmwareFolder = Path.Combine(m_strRoot, "Firmware");
            m_strPowerFolder = Path.Combine(m_strRoot, "power");
            foreach (string box in new[] { "InBox", "OutBox", "Complete", "Dumped" })
            {
                Directory.CreateDirectory(Path.Combine(m_strPowerFolder, "powerfolder_" + box));
            }

            var config = new XmlDocument();
            config.Load(Path.Combine(programFolder, "ConfigForTest.xml"));
            config.SelectSingleNode("/Params/Folders/FileLocationUpdateFirmware").InnerText = m_strFirmwareFolder;
            config.SelectSingleNode("/Params/Folders/powerfolder").InnerText = m_strPowerFolder;
            m_strFirmwareName = config.SelectSingleNode("/Params/Folders/FileFirmwareName").InnerText;
            m_strRequestName = config.SelectSingleNode("/Params/Phone/TextRequest").InnerText;
            config.Save(Path.Combine(runFolder, "ConfigForTest.xml"));
            File.Copy(Path.Combine(programFolder, m_strRequestName), Path.Combine(runFolder, m_strRequestName));
            m_strExe = Path.Combine(runFolder, "UpdateFirmare.exe");
            File.Copy(Path.Combine(programFolder, "UpdateFirmare.exe"), m_strExe);
            Directory.CreateDirectory(m_strFirmwareFolder);
        }

        public void Dispose()
        {
            // The program leaves a folder named "c:\temp", which Directory.Delete under MONO_IOMAP cannot remove.
            Process.Start("rm", "-rf \"" + m_strRoot + "\"").WaitForExit();
        }

        Process Start()
        {
            var info = new ProcessStartInfo("mono", "\"" + m_strExe + "\"")
            {
                UseShellExecute = false,
                WorkingDirectory = Path.GetDirectoryName(m_strExe),
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(info);
        }

        string Firmware(string extension)
        {
            return Path.Combine(m_strFirmwareFolder, Path.ChangeExtension(m_strFirmwareName, extension));
        }

        string Box(string box, string name)
        {
            return Path.Combine(m_strPowerFolder, "powerfolder_" + box, name);
        }

        string WaitForRequest()
        {
            string request = Box("InBox", m_strRequestName);
            for (int i = 0; i < 100 && !File.Exists(request); i++)
            {
                Thread.Sleep(100);
            }
            Assert.True(File.Exists(request));
            Thread.Sleep(300);
            return File.ReadAllText(request);
        }

        void Answer(string result)
        {
            File.WriteAllText(Box("OutBox", "PowerBoardFirmwareUpdate_resp.xml"), "<Response result=\"" + result + "\" />");
            File.WriteAllText(Box("Complete", "PowerBoardFirmwareUpdate_complete.xml"), "<Response />");
        }

        static TimeSpan WaitForExit(Process process)
        {
            var watch = Stopwatch.StartNew();
            Assert.True(process.WaitForExit(30000));
            Assert.Equal(0, process.ExitCode);
            return watch.Elapsed;
        }

        [Fact]
        public void SuccessAnswerInCompleteMakesFirmwareReady()
        {
            File.WriteAllText(Firmware("req"), "firmware");
            var process = Start();

            Assert.Contains("PowerBoardFirmwareUpdate", WaitForRequest());
            Answer("success");

            Assert.True(WaitForExit(process) < TimeSpan.FromSeconds(8));
            Assert.False(File.Exists(Firmware("req")));
            Assert.Equal("firmware", File.ReadAllText(Firmware("ready")));
        }

        [Fact]
        public void RequestInDumpedMarksFirmwareError()
        {
            File.WriteAllText(Firmware("req"), "firmware");
            var process = Start();

            File.WriteAllText(Box("Dumped", m_strRequestName), WaitForRequest());

            Assert.True(WaitForExit(process) < TimeSpan.FromSeconds(8));
            Assert.False(File.Exists(Firmware("req")));
            Assert.Equal("firmware", File.ReadAllText(Firmware("err")));
        }

        [Fact]
        public void AnswerWithoutSuccessTimesOutToError()
        {
            File.WriteAllText(Firmware("req"), "firmware");
            var process = Start();

            WaitForRequest();
            File.WriteAllText(Box("Complete", "Unrelated_complete.xml"), "<Response />");
            Answer("failed");

            Assert.True(WaitForExit(process) >= TimeSpan.FromSeconds(8));
            Assert.False(File.Exists(Firmware("ready")));
            Assert.Equal("firmware", File.ReadAllText(Firmware("err")));
        }

        [Fact]
        public void NoFirmwareFileSendsNoRequest()
        {
            var process = Start();
            WaitForExit(process);

            Assert.Empty(Directory.GetFiles(Path.Combine(m_strPowerFolder, "powerfolder_InBox")));
        }
    }
}
