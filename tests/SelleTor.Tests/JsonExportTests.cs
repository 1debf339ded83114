using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using DalraZo.Contract;
using Newtonsoft.Json.Linq;
using SelleTor.Exporters;
using SelleTor.Model;
using SelleTor.Uploaders;
using Xunit;

namespace SelleTor.Tests
{
    public class JsonExportTests : IClassFixture<LocalFtpServer>
    {
        private readonly LocalFtpServer _ftp;

        public JsonExportTests(LocalFtpServer ftp)
        {
            _ftp = ftp;
            // The web site's MultiLanguage file: the keys the exporter names its elements by.
            string languageFile = Path.Combine(TestData.NewFolder(), "MultiLanguage.csv");
            File.WriteAllText(languageFile, "Tag\tENGLISH\nAverage_Temperature\tAverage Temperature\nInside_Humidity\tInside Humidity (%)\n");
            if (clsMngStat_AppSettings.MultiLanguagePath == null) clsMngStat_AppSettings.MultiLanguagePath = languageFile;
        }

        [Fact]
        public void CollectionIsExportedAsJsonAndUploaded()
        {
            string folder = TestData.NewFolder();
            ExportParams exportParams = TestData.Params(folder);
            exportParams.TablesToExport.Add(0, exportParams.TableToExport);
            foreach (var item in new Dictionary<string, string> { { "ControllerType", "Platinum" }, { "ControllerVersion", "6.1" }, { "ControllerTypeId", "12" }, { "ExportDataVersion", "2" }, { "DeviceId", "AABBCCH2R" } })
                exportParams.HouseInfo.Add(item.Key, item.Value);
            exportParams.SiloCapacity = new Dictionary<int, int> { { 1, 750 } };
            exportParams.DicMTecHousesDeviceIds = new Dictionary<int, string> { { 2, "MT-77" } };
            exportParams.OpticFlocValue = 0.5f;

            string file = new JSONExporter().Export(exportParams);

            Assert.EndsWith(".json", file);
            Assert.Empty(Directory.GetFiles(folder, "*.xml"));
            JObject export = (JObject)JObject.Parse(File.ReadAllText(file))["XMLExport"];
            Assert.Equal("GreenFarm_HOUSE_2", (string)export["Headers"]["Source"]);
            Assert.Equal("AABBCCH2R0", (string)export["Headers"]["DeviceId"]);
            Assert.Equal("MT-77", (string)export["Headers"]["SydaNixDeviceId"]);
            Assert.Equal("24.5", (string)export["General"]["AverageTemperature"]);
            Assert.Equal("61", (string)export["General"]["InsideHumidity"]);
            Assert.Equal(JTokenType.Null, export["General"]["OutsideHumidity"].Type);
            Assert.Equal("750", (string)export["FeedInv"]["Silo1"]);
            Assert.Equal("1", (string)export["DigitalOut"]["Light"]["Installed"]);
            Assert.Equal("25.5", (string)export["DailyHistory"]["row2"]["Temperature"]);
            Assert.Equal("13", (string)export["DailyHistory"]["row2"]["Day"]);
            Assert.Equal("0.5", (string)export["Health"]["Value"]);

            var settings = new CollectorSettings
            {
                FtpHostAddress = "127.0.0.1", FtpPortNumber = _ftp.Port, FtpTargetFolder = "upload",
                FtpUserName = LocalFtpServer.User, FtpPassword = LocalFtpServer.Password, LocalFolderForSavedFile = folder
            };
            string content = File.ReadAllText(file);
            Assert.True(new FtpUploader().UploadFile(settings, file, false).Success);
            Assert.Equal(content, File.ReadAllText(Path.Combine(_ftp.UploadFolder, Path.GetFileName(file))));
        }

        [Fact]
        public void XmlKeepsNamesHoldingNaAndGivesEachSiloItsCapacity()
        {
            ExportParams exportParams = TestData.Params(TestData.NewFolder());
            exportParams.TablesToExport.Add(0, exportParams.TableToExport);
            exportParams.HouseInfo["FarmName"] = "NATURE FARM";
            exportParams.TableToExport.Tables["FeedInv"].Rows.Add("Silo_2", "410");
            exportParams.SiloCapacity = new Dictionary<int, int> { { 2, 900 } };

            XElement export = XDocument.Load(new XMLExporter().Export(exportParams)).Root;

            Assert.Equal("NATURE FARM", export.Element("Headers").Element("FarmName").Value);
            Assert.Equal("830", export.Element("FeedInv").Element("Silo1").Value);
            Assert.Equal("900", export.Element("FeedInv").Element("Silo2").Value);
        }
    }
}
