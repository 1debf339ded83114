using System.IO;
using System.Linq;
using System.Xml.Linq;
using CFControllerRequestBL.NornetraClass;
using ControllerRequestBL.RequestsSchema;
using Xunit;

namespace CFControllerRequestBL.Tests
{
    public class NornetraRequestTests : IClassFixture<ParserFixture>
    {
        private const uint SetpointsFile = (3u << 24) + (1u << 16);
        private readonly ParserFixture _fixture;

        public NornetraRequestTests(ParserFixture fixture)
        {
            _fixture = fixture;
        }

        // The request forms of ElementCommon's GetRequest and SetRequest.
        private static XDocument Request(string type, string controller, string table, params (string name, string value)[] properties)
        {
            var entity = new XElement("Entity", new XAttribute("ID", 0), new XAttribute("name", table));
            if (properties.Length > 0)
                entity.Add(new XElement("Properties", properties.Select(p => new XElement("Property", new XAttribute("name", p.name), new XAttribute("value", p.value)))));
            return new XDocument(new XElement("XMLRequest", new XAttribute("Status", 0),
                new XElement("Queries", new XElement("Query", new XAttribute("Type", type),
                    new XElement("Entities", new XElement("Entity", new XAttribute("ID", controller), new XAttribute("name", "Controller"), new XAttribute("allProperties", "False"),
                        new XElement("Entities", entity)))))));
        }

        private static string Value(XMLResponse response, string name)
        {
            var rows = response.Queries[0].Entities[0].Entities[0].Entities;
            return rows[0].Properties.Single(p => p.Name == name).Value;
        }

        [Fact]
        public void SetThenGetGoesThroughTheGatewayToTheController()
        {
            Directory.CreateDirectory(Path.Combine(_fixture.DataFolder, "5"));
            var parser = new NornetraRequest(_fixture.Logger);

            var set = parser.SendRequest(Request("SET", "5.0", "Setpoints", ("TargetTemperature", "24"), ("Humidity", "60")));
            Assert.Equal("Success", set.Result);
            Assert.Equal(new byte[] { 24, 0, 60, 0 }, File.ReadAllBytes(Path.Combine(_fixture.DataFolder, "5", SetpointsFile + ".bin")));

            var get = parser.SendRequest(Request("GET", "5.0", "Setpoints"));
            Assert.Equal("Success", get.Result);
            Assert.Equal("24", Value(get, "TargetTemperature"));
            Assert.Equal("60", Value(get, "Humidity"));
            Assert.Contains("<XMLResponse", get.SerializeToString());
        }

        [Fact]
        public void VirtualTableFindsDevicesAndTheirTypeChoosesTheVersionedMetadata()
        {
            // The gateway's own table (controller 0): device 7 of type 81 connected, then an empty row.
            Directory.CreateDirectory(Path.Combine(_fixture.DataFolder, "0"));
            File.WriteAllBytes(Path.Combine(_fixture.DataFolder, "0", (2u << 24) + ".bin"), new byte[] { 81, 7, 3, 1, 0x39, 0x30, 0, 0 });
            Directory.CreateDirectory(Path.Combine(_fixture.DataFolder, "7"));
            File.WriteAllBytes(Path.Combine(_fixture.DataFolder, "7", ((3u << 24) + (2u << 16)) + ".bin"), new byte[] { 21, 0, 55, 0 });
            var parser = new NornetraRequest(_fixture.Logger);

            var devices = parser.SendRequest(Request("COMMAND_ACTION", "0", "VirtualTable"));
            Assert.Equal("Success", devices.Result);
            var rows = devices.Queries[0].Entities[0].Entities[0].Entities;
            Assert.Single(rows);
            Assert.Equal("7", rows[0].Properties.Single(p => p.Name == "DeviceAddress").Value);
            Assert.Equal("12345", rows[0].Properties.Single(p => p.Name == "DeviceSerialNumber").Value);
            Assert.Equal("81", MetaData.GeteControllerTypebyID("7"));

            var get = parser.SendRequest(Request("GET", "7.0", "Setpoints"));
            Assert.Equal("Success", get.Result);
            Assert.Equal("21", Value(get, "TargetTemperature"));
            Assert.Equal("55", Value(get, "Humidity"));
        }

        [Fact]
        public void ByteOrderFollowsTheControllerType()
        {
            var data = new byte[] { 1, 2 };
            var property = new Property { Name = "ComVersion", Type = "unsigned short", Size = "1" };

            var index = 0;
            Assert.Equal("258", ConvertDataToString.GetString(data, property, ref index, "2"));
            Assert.Equal(2, index);
            index = 0;
            Assert.Equal("513", ConvertDataToString.GetString(data, property, ref index, "81"));
        }

        [Fact]
        public void UnsignedValuesAboveTheSignedRangeStayPositive()
        {
            var data = new byte[] { 0xFF, 0xFF, 0xFF, 0xFF };

            var index = 0;
            Assert.Equal("65535", ConvertDataToString.GetString(data, new Property { Name = "Count", Type = "unsigned short", Size = "1" }, ref index, "81"));
            index = 0;
            Assert.Equal("4294967295", ConvertDataToString.GetString(data, new Property { Name = "Total", Type = "unsigned long", Size = "1" }, ref index, "81"));
        }

        private static string WaitForFile(string path)
        {
            for (var i = 0; i < 100 && !File.Exists(path); i++) System.Threading.Thread.Sleep(100);
            System.Threading.Thread.Sleep(100);
            return File.ReadAllText(path);
        }

        [Fact]
        public void RunningParserAnswersRequestsFromItsInBox()
        {
            Directory.CreateDirectory(Path.Combine(_fixture.DataFolder, "6"));
            var inBox = _fixture.ParserFolder.InBox;

            File.WriteAllText(inBox.FullFileName("MATRIX_set"), Request("SET", "6.0", "Setpoints", ("TargetTemperature", "19"), ("Humidity", "70")).ToString());
            var set = XDocument.Parse(WaitForFile(_fixture.ParserFolder.Complete.FullFileName("MATRIX_set")));
            Assert.Equal("Success", set.Root.Attribute("Result").Value);

            File.WriteAllText(inBox.FullFileName("MATRIX_get"), Request("GET", "6.0", "Setpoints").ToString());
            var get = XDocument.Parse(WaitForFile(_fixture.ParserFolder.OutBox.FullFileName("MATRIX_get")));
            Assert.Equal(new[] { "19", "70" }, get.Descendants("Property").Select(p => p.Attribute("value").Value).ToArray());

            File.WriteAllText(inBox.FullFileName("MATRIX_bad"), Request("GET", "8.0", "Setpoints").ToString());
            var dumped = XDocument.Parse(WaitForFile(_fixture.ParserFolder.Dumped.FullFileName("MATRIX_bad")));
            Assert.Contains("GwResult: GW_NOT_CONNECTED", dumped.Root.Attribute("Result").Value);
        }

        [Fact]
        public void UnknownTableIsNotCompleted()
        {
            var response = new NornetraRequest(_fixture.Logger).SendRequest(Request("GET", "5.0", "NoSuchTable"));

            Assert.Contains("GwResult: GW_TimeOut", response.Result);
        }
    }
}
