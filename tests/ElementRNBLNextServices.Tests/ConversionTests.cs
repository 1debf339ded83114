using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Models;
using Xunit;

namespace Element.RNBLNext.Services.Tests
{
    [Collection("Farm")]
    public class ConversionTests
    {
        private const uint SetpointsFile = (3u << 24) + (1u << 16);
        private readonly FarmFixture _farm;

        public ConversionTests(FarmFixture farm)
        {
            _farm = farm;
        }

        private Controller ElementController(int address)
        {
            var controllers = _farm.Engine.ControllerManager.Controllers;
            if (!controllers.ContainsKey(address))
                controllers.Add(address, new Controller { DeviceAddress = address, DeviceModelType = (int)ControllerType.ELEMENT, ControllerMDTVersion = "_T47_V1" });
            return controllers[address];
        }

        [Fact]
        public async Task ReadTableBecomesAnEditGridWithItsMetadata()
        {
            ElementController(8);
            File.WriteAllBytes(Path.Combine(_farm.Unit(8), SetpointsFile + ".bin"), new byte[] { 23, 0, 61, 0 });
            var response = await _farm.Engine.HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), "Setpoints", 8, 0);

            var dataSet = await _farm.Engine.GetInstance<Element.Common.Interfaces.IDataConverterService>().ConvertHalToRnblDataSet(response.Table);

            Assert.Equal(new[] { "Data", "SecondaryMDT", "Attributes", "MDT" }, dataSet.Select(t => t.Name));
            var data = dataSet[0];
            Assert.Equal(new[] { "TargetTemperature", "Humidity" }, data.Columns);
            Assert.Equal("23", data.Rows.Single()["TargetTemperature"]);
            Assert.Equal("61", data.Rows.Single()["Humidity"]);
            var mdt = dataSet[3];
            Assert.Equal("Target temperature", mdt.Rows.First()["CaptionText"]);
            Assert.Equal("50", mdt.Rows.First()["MaxValue"]);
        }

        [Fact]
        public void TableOutsideTheControllersMetadataConvertsToNothing()
        {
            ElementController(9);
            var table = new HalResponseTable { Name = "Unknown", HouseNumber = 9 };

            var data = RnblData.Create(table).Result;

            Assert.Empty(data);
        }

        [Fact]
        public void SiteInfoListsEachControllerAsAConnectedHouse()
        {
            ElementController(8);
            ElementController(9);

            var info = _farm.Engine.ControllerManager.GetSiteControllerInfo();

            Assert.Equal(new[] { "Houses", "Global", "Alarms", "UnitTypes" }, info.DataSet.Select(t => t.Name));
            Assert.Single(info.DataSet[0].Rows, row => (int)row["House_Number"] == 8);
            Assert.Equal("C", info.DataSet[1].Rows[0]["IsTemperatureMetric"]);
            Assert.Equal(ConnectionStatus.Connected, info.HouseStatusDictionary[8].ConnectionStatus);
        }
    }
}
