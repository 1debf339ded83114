using System;
using System.IO;
using CommunicatorIICommon;
using GatewayCommService;
using ParserService;

namespace CFControllerRequestBL.Tests
{
    /// <summary>
    /// The parser service started on the shipped configuration and metadata, moved into a new temporary folder, with a gateway stand-in.
    /// </summary>
    public sealed class ParserFixture : IDisposable
    {
        public readonly string DataFolder;
        public readonly FolderGroup ParserFolder;
        public readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(ParserFixture));
        private readonly GatewayStandIn _gateway;
        private readonly ParserHost _parser;

        public ParserFixture()
        {
            var root = Path.Combine(Path.GetTempPath(), "parsertest_" + Guid.NewGuid().ToString("N"));
            var configFolder = Path.Combine(root, "config");
            var gwcmFolder = Path.Combine(root, "rcomm_gateway");
            var mdtFolder = Path.Combine(root, "parser_mdt_folder");
            DataFolder = Path.Combine(root, "controllers");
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

            _gateway = new GatewayStandIn(gwcmFolder, DataFolder);
            _gateway.Start();
            var container = new ConfigContainer(configFolder);
            ParserFolder = container.ParserFolder;
            _parser = new ParserHost(container);
            _parser.Start();
        }

        public void Dispose()
        {
            _parser.Dispose();
            _gateway.Dispose();
        }
    }
}
