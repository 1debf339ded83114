using System;
using System.IO;
using CommunicatorIICommon;
using GatewayCommService;
using NET_Wrapper.Embedded;

namespace NETWrapper.Tests
{
    /// <summary>
    /// A parser configuration pointing at a gateway stand-in in a new temporary folder, and WrapperClass set up from it.
    /// </summary>
    public sealed class GatewayFixture : IDisposable
    {
        public readonly string DataFolder;
        private readonly GatewayStandIn _gateway;

        public GatewayFixture()
        {
            var root = Path.Combine(Path.GetTempPath(), "gwtest_" + Guid.NewGuid().ToString("N"));
            var configFolder = Path.Combine(root, "config");
            var gwcmFolder = Path.Combine(root, "rcomm_gateway");
            DataFolder = Path.Combine(root, "controllers");
            Directory.CreateDirectory(configFolder);
            Directory.CreateDirectory(gwcmFolder);
            Directory.CreateDirectory("C:/Program Files/Velvono");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigContainer.FileName0), Path.Combine(configFolder, ConfigContainer.FileName0));
            File.WriteAllText(Path.Combine(gwcmFolder, GatewayStandIn.ConfigFileName),
                "<gwcm_config><Directories><GWCM_Directories>" + gwcmFolder + "</GWCM_Directories><InboxDir>" +
                Path.Combine(gwcmFolder, "parser_InBox") + "</InboxDir></Directories></gwcm_config>");

            var container = new ConfigContainer(configFolder);
            container.Parser_GwcmFolder = gwcmFolder;
            container.Save();

            _gateway = new GatewayStandIn(gwcmFolder, DataFolder);
            _gateway.Start();
            WrapperClass.Init(log4net.LogManager.GetLogger(typeof(GatewayFixture)), new ConfigContainer(configFolder), "Parser");
        }

        public void Dispose()
        {
            _gateway.Dispose();
        }
    }
}
