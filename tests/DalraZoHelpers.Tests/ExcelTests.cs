using System.IO;
using ClosedXML.Excel;
using DalraZo.Helpers;
using Newtonsoft.Json;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class ExcelTests
    {
        [Fact]
        public void ExcelSheetsTurnToJsonFilesAndBack()
        {
            var folder = Path.Combine(Path.GetTempPath(), "excel_" + Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var source = Path.Combine(folder, "source.xlsx");
            using (var workBook = new XLWorkbook())
            {
                var sheet = workBook.Worksheets.Add("Ventilation");
                sheet.Cell(1, 1).Value = "Table";
                sheet.Cell(1, 2).Value = "Fans";
                sheet.Cell(2, 1).Value = "FanID";
                sheet.Cell(2, 2).Value = "Speed";
                sheet.Cell(3, 1).Value = "1";
                sheet.Cell(3, 2).Value = "40";
                sheet.Cell(5, 1).Value = "2";
                sheet.Cell(5, 2).Value = "75";
                workBook.SaveAs(source);
            }

            var converter = new clsHelperMngStat_Excel();
            converter.ConvertExcelFileToJsonFiles(source, folder);

            var dataFile = JsonConvert.DeserializeObject<clsDataFile>(File.ReadAllText(Path.Combine(folder, "Ventilation_Data.txt")));
            var fans = dataFile.dsData.Tables["Fans"];
            Assert.Equal(2, fans.Rows.Count);
            Assert.Equal("75", fans.Rows[1]["Speed"]);

            var jsonFolder = Path.Combine(folder, "json");
            Directory.CreateDirectory(jsonFolder);
            File.Move(Path.Combine(folder, "Ventilation_Data.txt"), Path.Combine(jsonFolder, "Ventilation_Data.txt"));
            var target = Path.Combine(folder, "target.xlsx");
            converter.ConvertJsonFilesToExcelFile(jsonFolder, target);

            using (var workBook = new XLWorkbook(target))
            {
                var sheet = workBook.Worksheet("Ventilation");
                Assert.Equal("Table", sheet.Cell(1, 1).GetString());
                Assert.Equal("Fans", sheet.Cell(1, 2).GetString());
                Assert.Equal("Speed", sheet.Cell(2, 2).GetString());
                Assert.Equal("40", sheet.Cell(3, 2).GetString());
                Assert.Equal("75", sheet.Cell(4, 2).GetString());
            }
        }

        [Fact]
        public void AnEmptyHeaderCellIsSkippedWithItsColumn()
        {
            var folder = Path.Combine(Path.GetTempPath(), "excel_" + Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var source = Path.Combine(folder, "source.xlsx");
            using (var workBook = new XLWorkbook())
            {
                var sheet = workBook.Worksheets.Add("Ventilation");
                sheet.Cell(1, 1).Value = "Table";
                sheet.Cell(1, 2).Value = "Fans";
                sheet.Cell(2, 1).Value = "FanID";
                sheet.Cell(2, 3).Value = "Speed";
                sheet.Cell(3, 1).Value = "1";
                sheet.Cell(3, 3).Value = "40";
                workBook.SaveAs(source);
            }

            new clsHelperMngStat_Excel().ConvertExcelFileToJsonFiles(source, folder);

            var fans = JsonConvert.DeserializeObject<clsDataFile>(File.ReadAllText(Path.Combine(folder, "Ventilation_Data.txt"))).dsData.Tables["Fans"];
            Assert.Equal("40", fans.Rows[0]["Speed"]);
        }
    }
}
