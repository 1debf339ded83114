using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using CommunicatorIICommon;
using GatewayCommService;
using RNBLNext.Bootstrap;
using Xunit;

namespace Element.RNBLNext.Services.Tests
{
    /// <summary>
    /// A farm behind the gateway stand-in, the parser service serving the engine's parser folder (the ParserFolder setting) in its own
    /// process as the README starts it (in the test's process the engine's write of a request was refused now and then with a sharing
    /// violation), and the engine wired by its bootstrapper.
    /// </summary>
    public sealed class FarmFixture : IDisposable
    {
        public readonly string FarmFolder;
        private readonly GatewayStandIn _gateway;
        private readonly Process _parser;

        public FarmFixture()
        {
            var root = Path.GetDirectoryName(ConfigurationManager.AppSettings["ParserFolder"]);
            if (Directory.Exists(root)) Directory.Delete(root, true);
            var configFolder = Path.Combine(root, "config");
            var gwcmFolder = Path.Combine(root, "rcomm_gateway");
            var mdtFolder = Path.Combine(root, "parser_mdt_folder");
            FarmFolder = Path.Combine(root, "controllers");
            Directory.CreateDirectory(configFolder);
            Directory.CreateDirectory(gwcmFolder);
            Directory.CreateDirectory(mdtFolder);
            Directory.CreateDirectory("C:/Program Files/Velvono");
            var output = AppDomain.CurrentDomain.BaseDirectory;
            File.WriteAllText(Path.Combine(configFolder, ConfigContainer.FileName0),
                File.ReadAllText(Path.Combine(output, ConfigContainer.FileName0)).Replace("/tmp/velvono", root));
            foreach (var file in Directory.GetFiles(Path.Combine(output, "mdt")))
                File.Copy(file, Path.Combine(mdtFolder, Path.GetFileName(file)));
            File.WriteAllText(Path.Combine(gwcmFolder, GatewayStandIn.ConfigFileName),
                "<gwcm_config><Directories><GWCM_Directories>" + gwcmFolder + "</GWCM_Directories><InboxDir>" +
                Path.Combine(gwcmFolder, "parser_InBox") + "</InboxDir></Directories></gwcm_config>");

            _gateway = new GatewayStandIn(gwcmFolder, FarmFolder);
            _gateway.Start();
            _parser = Process.Start(new ProcessStartInfo("mono", $"\"{Path.Combine(output, "ParserService.exe")}\" \"{configFolder}\"") { UseShellExecute = false, RedirectStandardOutput = true });
            for (var line = ""; line != null && !line.StartsWith("Parser serving"); line = _parser.StandardOutput.ReadLine()) { }
            _parser.StandardOutput.ReadToEndAsync();
        }

        public Bootstrapper Engine => Bootstrapper.Instance;

        /// <summary>A controller unit on the farm: its folder, where the stand-in keeps each table's bytes.</summary>
        public string Unit(int address)
        {
            var folder = Path.Combine(FarmFolder, address.ToString());
            Directory.CreateDirectory(folder);
            return folder;
        }

        public void Dispose()
        {
            if (!_parser.HasExited) { _parser.Kill(); _parser.WaitForExit(); }
            _gateway.Dispose();
        }
    }

    [CollectionDefinition("Farm")]
    public class FarmCollection : ICollectionFixture<FarmFixture>
    {
    }
}
