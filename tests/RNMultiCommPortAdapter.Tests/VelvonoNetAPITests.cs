using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GatewayCommService;
using RN_MultiCommPortAdapter;
using Xunit;

namespace RNMultiCommPortAdapter.Tests
{
    /// <summary>
    /// A farm (unit 1: type 20, sub-type 3, command 5 of 64 bytes, command 8 of 32 zero bytes)
    /// served in the request folders by the gateway stand-in.
    /// </summary>
    public class GatewayFolders : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "multiport_" + Guid.NewGuid().ToString("N"));
        public readonly byte[] Command5 = Enumerable.Range(0, 64).Select(i => (byte)(i * 3 + 2)).ToArray();
        public string Farm => Path.Combine(Folder, "farm");
        private readonly GatewayStandIn m_gateway;

        public GatewayFolders()
        {
            Directory.CreateDirectory(Path.Combine(Farm, "1"));
            File.WriteAllText(Path.Combine(Farm, "1", "unit.txt"), "20 3 0 5");
            File.WriteAllBytes(Path.Combine(Farm, "1", "5.bin"), Command5);
            File.WriteAllBytes(Path.Combine(Farm, "1", "8.bin"), new byte[32]);
            File.WriteAllText(Path.Combine(Folder, GatewayStandIn.ConfigFileName), $"<gwcm_config><Directories><InboxDir>{Box("InBox")}</InboxDir></Directories></gwcm_config>");
            m_gateway = new GatewayStandIn(Folder, Farm);
            m_gateway.Start();
        }

        public string Box(string name) => Path.Combine(Folder, "parser_" + name) + Path.DirectorySeparatorChar;

        public VelvonoNetAPI NewAPI(bool xml) =>
            new VelvonoNetAPI(100, Box("InBox"), Box("OutBox"), Box("Complete"), Box("Dumped"), 9600, 5, Path.Combine(Folder, "logs") + Path.DirectorySeparatorChar, xml);

        public void Dispose()
        {
            m_gateway.Dispose();
            Directory.Delete(Folder, true);
        }
    }

    public class VelvonoNetAPITests : IClassFixture<GatewayFolders>
    {
        private readonly GatewayFolders m_folders;

        public VelvonoNetAPITests(GatewayFolders folders)
        {
            m_folders = folders;
        }

        [Fact]
        public void Ping_RealPingReadsTheUnitsMetadata()
        {
            int version = 0, type = 0;
            bool bigEndian = true;
            Assert.True(m_folders.NewAPI(false).Ping(1, ref version, ref type, ref bigEndian, true));
            Assert.Equal(20, type);
            Assert.False(bigEndian);
        }

        [Fact]
        public void ReadDBMessage_ReadsTheRecordAtTheIndex()
        {
            var record = new byte[8];
            var api = m_folders.NewAPI(false);
            Assert.True(api.ReadDBMessage(ref record, 1, 5, 8, 3, 1));
            Assert.Equal(m_folders.Command5.Skip(24).Take(8).ToArray(), record);
        }

        [Fact]
        public void XmlTable_IsWrittenAndReadBack()
        {
            var api = m_folders.NewAPI(true);
            var data = new XElement("Properties", new XElement("Property", new XAttribute("name", "Data"), new XAttribute("value", "0A0B0C")));
            Assert.True(api.TransmitMessage(data, 1, 0, 8, "Table8", 3, 4, 1));
            Assert.Equal(new byte[] { 0, 0, 0, 0, 10, 11, 12, 0 }, File.ReadAllBytes(Path.Combine(m_folders.Farm, "1", "8.bin")).Take(8).ToArray());

            var answer = new XElement("XMLRequest");
            Assert.True(api.ReadMessage(ref answer, 1, 0, 8, "Table8", 6, 2, 1));
            Assert.Equal("00000A0B0C00", answer.Descendants("Property").Single(p => (string)p.Attribute("name") == "Data").Attribute("value").Value);
        }

        [Fact]
        public void XmlTable_ControllerErrorFileIsNoAnswer()
        {
            var answer = new XElement("XMLRequest");
            Assert.False(m_folders.NewAPI(true).ReadMessage(ref answer, 1, 0, 77, "Table77", 6, 0, 1));
        }

        [Fact]
        public void ReadMessage_ControllerErrorFileEndsTheRequestWithItsCode()
        {
            var table = new byte[10];
            var api = m_folders.NewAPI(false);
            Assert.False(api.ReadMessage(ref table, 1, 77, 10, 0, 1));
            Assert.Equal(VelvonoCore.resultType.Error, api.result.result.eResultType);
            Assert.Equal("116", api.result.result.sErrDescription);
        }
    }
}
