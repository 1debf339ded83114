using System;
using System.IO;
using System.Linq;
using CommunicatorIICommon;
using Xunit;

namespace CommunicatorIICommon.Tests
{
    public class DbConnectorTests
    {
        static DbConnectorTests()
        {
            AlarmsSqlCompactConnection.DataSource = Path.Combine(Path.GetTempPath(), "Alarms_" + Guid.NewGuid().ToString("N") + ".sdf");
        }

        [Fact]
        public void InsertedRowIsReadBack()
        {
            var events = new DbEvents();
            events.AddToTable("it's a test event");

            var fresh = new DbEvents();
            var row = fresh.Single(one => one.Text == "it's a test event");
            Assert.True(row.ID > 0);
            Assert.Equal((int)EventsTable.EventType.Normal, row.Type);
            Assert.True((DateTime.Now - row.Time).TotalMinutes < 1);
            Assert.Equal(1, fresh.GetDataTable().Rows.Count);
        }

        [Fact]
        public void InsertOrUpdateUpdatesTheSameHouseAndRemoveDeletesIt()
        {
            var houses = new DbHouses();
            houses.InsertOrUpdate(new HousesTable { ControllerID = 7, ParentID = 0, Name = "house 7", Status = 1, NumberOfRooms = 0, LastChangeTime = "t1" });
            houses.Refill();
            houses.InsertOrUpdate(new HousesTable { ControllerID = 7, ParentID = 0, Name = "house seven", Status = 1, NumberOfRooms = 0, LastChangeTime = "t2" });
            houses.Refill();

            var house = houses.Single(one => one.UniversalId() == "7");
            Assert.Equal("house seven", house.Name);
            Assert.True(house.IsActive() && house.IsRoom());

            houses.Remove(house);
            houses.Refill();
            Assert.Empty(houses.Where(one => one.UniversalId() == "7"));
        }

        [Fact]
        public void CleanTableRemovesEveryRow()
        {
            var history = new DbHistory();
            history.Insert(new HistoryTable(new ActiveAlarmsTable { HouseId = 1, TypeId = 2, Attribute = 3 }, HistoryTable.DisabledMode.DisabledByOperator));
            history.Refill();
            Assert.Equal(1, history.Single().DisabledByOperator);

            history.DeleteHistory();
            history.Refill();
            Assert.Empty(history);
        }
    }
}
