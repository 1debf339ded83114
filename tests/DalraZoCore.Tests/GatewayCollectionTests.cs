using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using DalraZo.Contract;
using DalraZo.Core;
using SelleTor;
using SelleTor.Model;
using SelleTor.Tests;
using Xunit;

namespace DalraZoCore.Tests
{
    /// <summary>The history collector (SelleTor) on the gateway's engines, as the gateway's collect service hands them over.</summary>
    [Collection("ElementFarm")]
    public class GatewayCollectionTests : IClassFixture<LocalFtpServer>
    {
        private readonly ElementFarm _farm;
        private readonly LocalFtpServer _ftp;

        public GatewayCollectionTests(ElementFarm farm, LocalFtpServer ftp)
        {
            _farm = farm;
            _ftp = ftp;
            _farm.StartGateway();
            // the web site's MultiLanguage file, whose keys the XML and JSON exporters name their elements by
            string languageFile = Path.Combine(_farm.Root, "MultiLanguage.csv");
            File.WriteAllText(languageFile, "Tag\tENGLISH\nAverage_Temperature\tAverage Temperature\n");
            if (clsMngStat_AppSettings.MultiLanguagePath == null) clsMngStat_AppSettings.MultiLanguagePath = languageFile;
        }

        [Fact]
        public void AHousesTableIsCollectedExportedAsJsonAndUploaded()
        {
            var events = new ConcurrentQueue<CollectorNotificationEventArgs>();
            EventHandler<CollectorNotificationEventArgs> handler = (sender, e) => events.Enqueue(e);
            CollectorEvents.CollectorNotification += handler;
            try
            {
                var collector = new HistoryCollectorAPI(Path.Combine(_farm.Root, "collector"), clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber);
                var settings = new CollectorSettings
                {
                    FarmName = "Farm", FtpHostAddress = "127.0.0.1", FtpPortNumber = _ftp.Port, FtpTargetFolder = "upload",
                    FtpUserName = LocalFtpServer.User, FtpPassword = LocalFtpServer.Password,
                    ExportTypes = new List<ExportTypeEnum> { ExportTypeEnum.json }, DeliveryTypes = new List<DeliveryTypeEnum> { DeliveryTypeEnum.Ftp },
                    SelectedHistoryTablesByHouses = new Dictionary<int, Dictionary<int, string>> { { 12, new Dictionary<int, string> { { ElementFarm.SetpointsMenu, "Setpoints" } } } }
                };

                Assert.True(collector.StartHistoryCollector(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber, settings));
                ElementFarm.WaitFor(() => events.Any(e => e.CollectState == CollectStateEnum.Completed || e.CollectState == CollectStateEnum.Failed));

                Assert.Contains(events, e => e.CollectState == CollectStateEnum.FileSent);
                Assert.Contains(events, e => e.CollectState == CollectStateEnum.Completed);
                string uploaded = Directory.GetFiles(_ftp.UploadFolder, "*.json").Single();
                JObject export = (JObject)JObject.Parse(File.ReadAllText(uploaded))["XMLExport"];
                Assert.Equal("Farm_HOUSE_12", (string)export["Headers"]["Source"]);
                Assert.Equal("22", (string)export["Setpoints"]["row1"]["TargetTemperature"]);
            }
            finally
            {
                CollectorEvents.CollectorNotification -= handler;
            }
        }
    }
}
