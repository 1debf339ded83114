using System.Linq;
using System.Xml.Linq;
using Element.Common.Extensions;
using Element.Common.Models;
using Xunit;

namespace Element.Common.Tests
{
    public class RequestResponseTests
    {
        [Fact]
        public void GetRequestNamesTheControllerRoomAndTable()
        {
            var xml = new GetRequest { CommandName = "Setpoints", HouseNumber = 5, RoomNumber = 2 }.ToXml();

            var query = xml.Element("Queries").Element("Query");
            Assert.Equal("GET", query.Attribute("Type").Value);
            var controller = query.Element("Entities").Element("Entity");
            Assert.Equal("5.2", controller.Attribute("ID").Value);
            Assert.Equal("Setpoints", controller.Element("Entities").Element("Entity").Attribute("name").Value);
            Assert.Equal("COMMAND_ACTION", new GetRequest { CommandName = "VirtualTable" }.ToXml().Element("Queries").Element("Query").Attribute("Type").Value);
        }

        [Fact]
        public void SetRequestOfOneRowListsItsPropertiesUnderTheTable()
        {
            var table = new HalTable("Setpoints") { new HalDataItem(0, "TargetTemperature", "24", null, "UT_Temperature", null, 0), new HalDataItem(0, "Humidity", "60", null, null, 2, 1) };
            var xml = new SetRequest { CommandName = "Setpoints", HouseNumber = 5, Table = table }.ToXml();

            var entity = xml.Descendants("Entity").Single(e => e.Attribute("name").Value == "Setpoints");
            Assert.Equal("0", entity.Attribute("ID").Value);
            var properties = entity.Element("Properties").Elements("Property").ToList();
            Assert.Equal(new[] { "TargetTemperature", "Humidity" }, properties.Select(p => p.Attribute("name").Value));
            Assert.Equal("60", properties[1].Attribute("value").Value);
            Assert.Equal("2", properties[1].Attribute("Size").Value);
            Assert.Null(properties[0].Attribute("Size"));
        }

        [Fact]
        public void SetRequestOfSeveralRowsSendsOneEntityPerRow()
        {
            var table = new HalTable("Timers") { new HalDataItem(0, "Start", "1", null, null, null, 0), new HalDataItem(1, "Start", "2", null, null, null, 0) };
            var xml = new SetRequest { CommandName = "Timers", HouseNumber = 3, Table = table }.ToXml();

            var rows = xml.Element("Queries").Element("Query").Element("Entities").Element("Entity").Element("Entities").Elements("Entity").ToList();
            Assert.Equal(new[] { "0", "1" }, rows.Select(r => r.Attribute("ID").Value));
            Assert.All(rows, r => Assert.Equal("Timers", r.Attribute("name").Value));
            Assert.Equal("2", rows[1].Element("Properties").Element("Property").Attribute("value").Value);
        }

        private static XElement Answer(string type, string id, string table, params XElement[] rows) =>
            new XElement("XMLResponse", new XElement("Queries", new XElement("Query", new XAttribute("Type", type),
                new XElement("Entities", new XElement("Entity", new XAttribute("ID", id), new XAttribute("name", "Controller"),
                    new XElement("Entities", new XElement("Entity", new XAttribute("ID", 0), new XAttribute("name", table), new XElement("Entities", rows))))))));

        private static XElement Row(int id, string table, params (string name, string value, string unit)[] properties) =>
            new XElement("Entity", new XAttribute("ID", id), new XAttribute("name", table),
                new XElement("Properties", properties.Select(p => new XElement("Property", new XAttribute("name", p.name), new XAttribute("value", p.value), p.unit == null ? null : new XAttribute("UnitType", p.unit)))));

        [Fact]
        public void GetAnswerGivesTheHouseRoomAndRowsWithTheirIds()
        {
            var table = new HalResponseTable(Answer("GET", "7.1", "Setpoints",
                Row(0, "Setpoints", ("TargetTemperature", "21", null)), Row(1, "Setpoints", ("TargetTemperature", "22", null))));

            Assert.Equal(7, table.HouseNumber);
            Assert.Equal(1, table.RoomNumber);
            Assert.Equal("Setpoints", table.Name);
            Assert.Equal(new[] { 0, 1 }, table.Rows.Select(r => r.Id));
            Assert.Equal("22", table.Rows[1].Value);
        }

        [Fact]
        public void TimeAndDateValuesAreShownAsClockAndCalendar()
        {
            var table = new HalResponseTable(Answer("GET", "7", "Timers", Row(0, "Timers", ("On", "90", "UT_Time"))));

            Assert.Equal(0, table.RoomNumber);
            Assert.Equal("01:30", table.Rows[0].Value);
            Assert.Equal("90", table.Rows[0].RawValue);
            var dashboard = new HalResponseTable(Answer("GET", "7", "DashBoard", Row(0, "DashBoard", ("DashBoard_Time", ((16 << 11) | (30 << 5)).ToString(), "UT_Time"))));
            Assert.Equal("16:30", dashboard.Rows[0].Value);
        }

        [Fact]
        public void DumpedAnswerCarriesTheGatewayResult()
        {
            var xml = Answer("GET", "7.0", "Setpoints");
            xml.Add(new XAttribute("Result", "GwResult: GW_TIMEOUT"));

            Assert.Equal(GwResult.GW_TIMEOUT, new DumpedHalResponse(xml).GwResult);
            xml.SetAttributeValue("Result", "GwResult: GW_NOT_CONNECTED Unknown");
            Assert.Equal(GwResult.GW_NOT_CONNECTED, new DumpedHalResponse(xml).GwResult);
        }

        [Fact]
        public void PageElementsKeepColonsInValuesAndLoadRowsWithoutParameters()
        {
            var elements = new Element.Common.Std.Models.MenuPageElementDictionary(new[] { "header",
                "10\tTimers\tELEMENT\t\t\t\t\t\t\t\t\tEdit\tName:Start,Default:12:30\t", "20\tTabs\tELEMENT\t\t\t\t\t\t\t\t\tTab\t\t" });

            Assert.Equal("12:30", elements[10][0].Element.Param["Default"]);
            Assert.Empty(elements[20][0].Element.Param);
        }

        [Fact]
        public void MenuListKeepsTheSendToAllColumn()
        {
            var menus = new MenuListDictionary(new[] { "header",
                "10\t0\t1\tSet points\tELEMENT\t\t\t\t\t\t\t\t\t3\tSetpoints\t\t\t\ttrue\ttrue\t\t\tfalse\tfalse\ttrue\t\t\t" });

            Assert.True(menus[10].IsSendToAll);
        }

        [Fact]
        public void BitMaskAndDosDateConversions()
        {
            var date = new System.DateTime(2020, 5, 17);
            Assert.Equal(date, date.DateToDos2000().ToString().DosToDate());
            Assert.Equal(System.DateTime.MinValue, "0".DosToDate());
            Assert.Equal(0x34, "4660".Mask("0-7"));
            Assert.Equal(0x12, "4660".Mask("8-15"));
            Assert.Equal(-1, "4660".Mask("3-5"));
        }
    }
}
