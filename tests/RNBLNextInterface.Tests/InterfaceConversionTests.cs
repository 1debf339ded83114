using System.Collections.Generic;
using System.Data;
using Element.Common.Models;
using RNBLNext.Interface.Extensions;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLNext.Interface.Tests
{
    public class InterfaceConversionTests
    {
        [Fact]
        public void SavedDataSetCrossesToTheEngineAndBackUnchanged()
        {
            var table = new DataTable("Data");
            table.Columns.Add("TargetTemperature");
            table.Columns.Add("Humidity");
            table.Rows.Add("24", "60");
            table.Rows.Add("25", "61");
            var web = new DataSet("Setpoints");
            web.Tables.Add(table);

            var engine = web.ToRnbl();
            var back = engine.ToInterface();

            Assert.Equal("Setpoints", engine.Name);
            Assert.Equal(new[] { "TargetTemperature", "Humidity" }, engine[0].Columns);
            Assert.Equal("61", engine[0].Rows[1]["Humidity"]);
            Assert.Equal("Data", back.Tables[0].TableName);
            Assert.Equal("25", back.Tables["Data"].Rows[1]["TargetTemperature"]);
        }

        [Fact]
        public void RoomConnectionFollowsTheDeviceStatus()
        {
            RoomStatus Room(int number, DeviceStatus status) => new RoomStatus { RoomNumber = number, ConnectionStatus = status, SirenStatus = SirenStatus.SIREN_MUTED, Alerts = new List<Alarm>() };
            var house = new HouseStatus
            {
                HouseNumber = 4,
                ConnectionStatus = ConnectionStatus.Connected,
                Rooms = new List<RoomStatus> { Room(1, DeviceStatus.DS_CONNECTED), Room(2, DeviceStatus.DS_DISCONNECTED), Room(3, DeviceStatus.DS_SET_DISCONNECTED) }
            };

            var converted = house.ToInterface();

            Assert.Equal(eConnectionStatus.Connected, converted.ConnectionStatus);
            Assert.Equal(eConnectionStatus.Connected, converted.Rooms[0].ConnectionStatus);
            Assert.Equal(eConnectionStatus.Offline, converted.Rooms[1].ConnectionStatus);
            Assert.Equal(eConnectionStatus.Disconnected, converted.Rooms[2].ConnectionStatus);
            Assert.Equal(eSirenStatus.SIREN_MUTED, converted.Rooms[0].SirenStatus);
        }
    }
}
