using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Models;
using Xunit;

namespace Element.RNBLNext.Services.Tests
{
    [Collection("Farm")]
    public class HalServiceTests
    {
        // The stand-in's file of table 3 (Setpoints), version 1.
        private const uint SetpointsFile = (3u << 24) + (1u << 16);
        private readonly FarmFixture _farm;

        public HalServiceTests(FarmFixture farm)
        {
            _farm = farm;
        }

        [Fact]
        public async Task GetCommandReadsTheTableThroughTheParserAndGateway()
        {
            File.WriteAllBytes(Path.Combine(_farm.Unit(5), SetpointsFile + ".bin"), new byte[] { 21, 0, 55, 0 });

            var response = await _farm.Engine.HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), "Setpoints", 5, 0);

            Assert.True(response.Succeeded);
            Assert.Equal(5, response.Table.HouseNumber);
            Assert.Equal("Setpoints", response.Table.Name);
            Assert.Equal("21", response.Table.Rows.Single(r => r.Name == "TargetTemperature").Value);
            Assert.Equal("55", response.Table.Rows.Single(r => r.Name == "Humidity").Value);
        }

        [Fact]
        public async Task SetCommandIsWrittenToTheControllerAndReadBack()
        {
            var unit = _farm.Unit(6);
            var table = new HalTable("Setpoints") { new HalDataItem(0, "TargetTemperature", "26", null, null, null, 0), new HalDataItem(0, "Humidity", "48", null, null, null, 1) };

            var set = await _farm.Engine.HalService.SendSetCommandAsync(Guid.NewGuid().ToString(), 6, 0, table);

            Assert.True(set.Succeeded, set.GwResult.ToString());
            Assert.Equal(new byte[] { 26, 0, 48, 0 }, File.ReadAllBytes(Path.Combine(unit, SetpointsFile + ".bin")));
            var get = await _farm.Engine.HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), "Setpoints", 6, 0);
            Assert.Equal("26", get.Table.Rows.Single(r => r.Name == "TargetTemperature").Value);
        }

        [Fact]
        public async Task RequestToAMissingControllerComesBackDumped()
        {
            var response = await _farm.Engine.HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), "Setpoints", 42, 0);

            Assert.NotNull(response);
            Assert.False(response.Succeeded);
            Assert.Null(response.Table);
        }
    }
}
