using System.IO;
using System.Linq;
using System.Xml.Linq;
using ClosedXML.Excel;
using SelleTor.Exporters;
using SelleTor.Model;
using Xunit;

namespace SelleTor.Tests
{
    public class ExporterTests
    {
        [Fact]
        public void DatalogTextHoldsTheMainScreenValuesByExportTag()
        {
            string folder = TestData.NewFolder();
            var exporter = new MainScreenTextExporter();

            string file = exporter.Export(TestData.Params(folder));

            Assert.StartsWith(folder, file);
            Assert.EndsWith("_FARM_GreenFarm_HOUSE_2_RoomNumber_0.txt", file);
            string[] lines = File.ReadAllLines(file);
            Assert.Contains("SOURCE=Farm_GreenFarm_House_2", lines);
            string[] values = lines.SkipWhile(l => l != "[DATA_VALUE]").Skip(1).Select(l => l.Substring(l.IndexOf(',') + 2)).ToArray();
            Assert.Equal(new[] { "1, 24.5", "2, NA", "3, NA", "4, 1200", "5, NA", "6, NA", "7, 61", "8, -1", "9, -1", "10, -1", "11, NA", "12, NA", "13, 830", "14, -1" }, values);
        }

        [Fact]
        public void SydaNixXmlReadsSensorsAndTurnsOffIntoMinusOne()
        {
            string folder = TestData.NewFolder();

            string file = new XMLExporterSydaNix().Export(TestData.Params(folder));

            Assert.EndsWith(".xml", file);
            var values = XDocument.Load(file).Root.Element("Values");
            Assert.Equal("GreenFarm_HOUSE_2", XDocument.Load(file).Root.Element("Header").Element("Source").Value);
            Assert.Equal("22.1", values.Element("Temperature1").Value);
            Assert.Equal("-1", values.Element("Temperature2").Value);
            Assert.Equal("61", values.Element("Humidity").Value);
            Assert.Equal("830", values.Element("FeedBin1").Value);
            Assert.Equal("-1", values.Element("Light1").Value);
        }

        [Fact]
        public void SydaNixXmlKeepsOffInTheFarmName()
        {
            ExportParams exportParams = TestData.Params(TestData.NewFolder());
            exportParams.HouseInfoDT.Rows[0]["FarmName"] = "Offenbach";

            string file = new XMLExporterSydaNix().Export(exportParams);

            Assert.Equal("Offenbach_HOUSE_2", XDocument.Load(file).Root.Element("Header").Element("Source").Value);
        }

        [Fact]
        public void ExcelWorkbookHoldsOneSheetPerHistoryTable()
        {
            string folder = TestData.NewFolder() + Path.DirectorySeparatorChar;

            new ExcelExporter().Export(TestData.Params(folder));

            string file = Directory.GetFiles(folder, "H2_*.xlsx").Single();
            using (var workbook = new XLWorkbook(file))
            {
                var sheet = workbook.Worksheets.Single();
                Assert.Equal("DailyHistory", sheet.Name);
                Assert.Equal("Day", sheet.Cell(1, 1).GetString());
                Assert.Equal("Temperature", sheet.Cell(1, 2).GetString());
                Assert.Equal("13", sheet.Cell(3, 1).GetString());
                Assert.Equal("25.5", sheet.Cell(3, 2).GetString());
            }
        }
    }
}
