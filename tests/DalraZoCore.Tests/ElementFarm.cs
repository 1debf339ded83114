using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Threading;
using CommunicatorIICommon;
using System.Collections.Generic;
using DalraZo.Contract;
using DalraZo.Core;
using GatewayCommService;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZoCore.Tests
{
    /// <summary>
    /// Element controllers (type 47) at addresses 11 and 12, behind the gateway communication service (its stand-in,
    /// run as the program the gateway looks for: clsMngStat_AppSettings.CommunicatorServiceExeName) and the parser
    /// serving RNBL Next's parser folder (the test's ParserFolder setting) in its own process, as the README starts it (in the test's
    /// process the engine's write of a request was refused now and then with a sharing violation); the gateway's InitController scans them once.
    /// </summary>
    public sealed class ElementFarm : IDisposable
    {
        public const int SetpointsMenu = 10;
        public const uint SetpointsFile = (3u << 24) + (1u << 16);
        public readonly string Root;
        public readonly string FarmFolder;
        private readonly Process _gateway;
        private readonly Process _parser;

        public ElementFarm()
        {
            Root = Path.GetDirectoryName(ConfigurationManager.AppSettings["ParserFolder"]);
            if (Directory.Exists(Root)) Directory.Delete(Root, true);
            var configFolder = Path.Combine(Root, "config");
            var gwcmFolder = Path.Combine(Root, "rcomm_gateway");
            var mdtFolder = Path.Combine(Root, "parser_mdt_folder");
            FarmFolder = Path.Combine(Root, "controllers");
            Directory.CreateDirectory(configFolder);
            Directory.CreateDirectory(mdtFolder);
            Directory.CreateDirectory("C:/Program Files/Velvono");
            var output = AppDomain.CurrentDomain.BaseDirectory;
            File.WriteAllText(Path.Combine(configFolder, ConfigContainer.FileName0),
                File.ReadAllText(Path.Combine(output, ConfigContainer.FileName0)).Replace("/tmp/velvono", Root));
            foreach (var file in Directory.GetFiles(Path.Combine(output, "mdt")))
                File.Copy(file, Path.Combine(mdtFolder, Path.GetFileName(file)));
            Directory.CreateDirectory(gwcmFolder);
            File.WriteAllText(Path.Combine(gwcmFolder, GatewayStandIn.ConfigFileName),
                "<gwcm_config><Directories><GWCM_Directories>" + gwcmFolder + "</GWCM_Directories><InboxDir>" +
                Path.Combine(gwcmFolder, "parser_InBox") + "</InboxDir></Directories></gwcm_config>");

            // The virtual table reports both as connecting (status 4): RNBL Next's scan by house list (the gateway's) passes over
            // controllers that the virtual table already reports connected (3).
            File.WriteAllBytes(Path.Combine(Unit(0), ((2u << 24) + ".bin")), new byte[] { 47, 11, 4, 0, 1, 0, 0, 0, 47, 12, 4, 0, 2, 0, 0, 0 });
            foreach (var address in new[] { 11, 12 })
            {
                File.WriteAllBytes(Path.Combine(Unit(address), (1u << 24) + ".bin"), new byte[] { 1, 0 });
                File.WriteAllBytes(Path.Combine(Unit(address), SetpointsFile + ".bin"), new byte[] { 22, 0, 50, 0 });
                File.WriteAllBytes(Path.Combine(Unit(address), ((4u << 24) + (1u << 16)) + ".bin"), new byte[] { 0, 0, 21, 0 });
                File.WriteAllBytes(Path.Combine(Unit(address), ((7u << 24) + (1u << 16)) + ".bin"), new byte[] { 0, 0, 0, 0 });
            }

            _gateway = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" \"{1}\" \"{2}\"", Path.Combine(output, "GatewayCommService.exe"), gwcmFolder, FarmFolder)) { UseShellExecute = false });
            _parser = Process.Start(new ProcessStartInfo("mono", $"\"{Path.Combine(output, "ParserService.exe")}\" \"{configFolder}\"") { UseShellExecute = false, RedirectStandardOutput = true });
            for (var line = ""; line != null && !line.StartsWith("Parser serving"); line = _parser.StandardOutput.ReadLine()) { }
            _parser.StandardOutput.ReadToEndAsync();
        }

        /// <summary>The gateway's controller communication, started as the gateway program starts it, once the houses are found.</summary>
        public void StartGateway()
        {
            lock (this)
            {
                if (clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(12))
                    return;
                // Under Mono the gateway communication service (here its stand-in) runs as the process mono-sgen.
                clsMngStat_AppSettings.CommunicatorServiceExeName = "/usr/bin/mono-sgen";
                clsMngStat_AppSettings.NumberOfTimesToCheckIfCommunicatorServiceIsRunning = 50;
                clsMngStat_AppSettings.CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds = 100;
                clsMngStat_AppSettings.LogDetailsMode = "Normal";
                clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds = 30;
                clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds = 30;
                clsMngStat_AppSettings.ThreadSleepMilliseconds = 50;
                clsMngStat_AppSettings.LogFileName = Path.Combine(Root, "gateway.txt");
                clsRNBLAPI_Gateway.LogManagerObj = new clsMngIns_Log();
                clsRNBLAPI_Gateway.LogManagerObj.Init();
                string folder = Path.Combine(Root, "rnbl");
                clsRNBLAPI_Gateway.InitController("Farm", "", folder, folder, folder, folder, folder, folder, folder, folder, folder, folder, 9600,
                    new Dictionary<int, string> { { 11, "" }, { 12, "" } }, eHouseType.Unknwon, false, new Dictionary<string, string>(), true);
                WaitFor(() => clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(11) && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(12));
            }
        }

        public string Unit(int address)
        {
            var folder = Path.Combine(FarmFolder, address.ToString());
            Directory.CreateDirectory(folder);
            return folder;
        }

        public static void WaitFor(Func<bool> condition)
        {
            for (var i = 0; i < 600 && !condition(); i++) Thread.Sleep(100);
        }

        public void Dispose()
        {
            if (!_parser.HasExited) { _parser.Kill(); _parser.WaitForExit(); }
            _gateway.Kill();
            _gateway.Dispose();
        }
    }

    [CollectionDefinition("ElementFarm")]
    public class ElementFarmCollection : ICollectionFixture<ElementFarm>
    {
    }
}
