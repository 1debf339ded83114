using System;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Security.Cryptography;
using System.Threading;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.WebSite;
using LorviNor.WebSite.BL;
using Newtonsoft.Json;
using Xunit;

namespace LorviNorWebSite.Tests
{
    // The updater site's business layer, as its services call it, on folders made here.
    public class UpdaterSiteTests : IDisposable
    {
        private readonly string _root;

        public UpdaterSiteTests()
        {
            _root = Path.Combine(Path.GetTempPath(), "lorvinorsite_" + Guid.NewGuid().ToString("N")).Replace('/', '\\');
            write(_root + "\\prod\\WebApps\\DalraZo.WebSite\\index.html", "old site");
            write(_root + "\\prod\\WebApps\\VELVONO\\ValbeTix\\engine.txt", "old engine");
            write(_root + "\\upgrade\\CurrentVersion\\VersionInfo.json", versionInfo("1.50.5", 1));
            write(_root + "\\MultiLanguage.csv", "MsgTag\tENGLISH\nAP_LorviNor_Upgrade_Success\tUpgrade succeeded\n");
            write(_root + "\\applicationHost.xml", "<configuration><applicationPools><add name=\"DalraZo.website\" state=\"Started\"/></applicationPools></configuration>");
            Environment.SetEnvironmentVariable("IIS_APPLICATIONHOST_CONFIG", _root + "\\applicationHost.xml");

            // what clsGlobals.Init reads from Web.config
            clsMngStat_AppSettings.LogFileName = _root + "\\log.txt";
            clsMngStat_AppSettings.LogDetailsMode = "Normal";
            clsMngStat_AppSettings.ProdPath = _root + "\\prod\\";
            clsMngStat_AppSettings.UpgradePath = _root + "\\upgrade\\";
            clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives = true;
            clsMngStat_AppSettings.ProductType = LorviNor.Contract.Enums.eProductType.Combox;
            clsMngStat_AppSettings.LatestWebServerURLSuffix = "Latest";
            LorviNor.clsMngIns_Log.LogFileName = clsMngStat_AppSettings.LogFileName;
            clsGlobals.LogManagerObj = new LorviNor.clsMngIns_Log();
            clsGlobals.LogManagerObj.Init();
            clsGlobals.MultiLanguageManagerObj = new LorviNor.Helpers.MultiLnaguages.clsHelperMngIng_MultiLanguage(_root + "\\MultiLanguage.csv", "ENGLISH");
            LorviNor.clsLorviNorAPI.MultiLanguageManagerObj = clsGlobals.MultiLanguageManagerObj;
            clsMngStat_LorviNorAPI.CurrentLorviNorProgressObj = null;
            clsMngStat_LorviNorAPI.InitLorviNorAPIObject();
        }

        public void Dispose()
        {
            try { Directory.Delete(_root, true); } catch (IOException) { }
        }

        private static void write(string prmPath, string prmText)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(prmPath));
            File.WriteAllText(prmPath, prmText);
        }

        private static string versionInfo(string prmVersion, int prmBuild)
        {
            return JsonConvert.SerializeObject(new clsCurrentSystemVersion { Version = prmVersion, BuildNumber = prmBuild, MinUpgradeVersion = "1.0.0", LorviNorWebAppVersion = "1.0.0" });
        }

        private string buildPackage()
        {
            string file = _root + "\\LorviNor_Version_1_50_8_2.upd";
            using (ZipArchive zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                foreach (var entry in new[] { new[] { "VersionInfo.json", versionInfo("1.50.8", 2) }, new[] { "Files/WebApps/DalraZo.WebSite/index.html", "new site" } })
                {
                    using (StreamWriter w = new StreamWriter(zip.CreateEntry("LorviNor_Version_1_50_8_2/" + entry[0]).Open())) { w.Write(entry[1]); }
                }
            }
            return file;
        }

        private static clsAvailableUpdate availableUpdate(string prmPackage)
        {
            var online = new clsAvailableOnlineLorviNor { CurrentSystemVersion = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(prmPackage), DownloadFileName = prmPackage };
            return LorviNor.clsGlobals.CurrentLorviNorObj.LoadAvailableOnlineUpdates(new System.Collections.Generic.List<clsAvailableOnlineLorviNor> { online })[0];
        }

        private static clsMngIns_LorviNorProgress waitForEnd(clsMngIns_LorviNorProgress prmProgress)
        {
            for (int i = 0; i < 300 && !prmProgress.IsUpgradeCompleted; i++) Thread.Sleep(100);
            return clsMngStat_LorviNorAPI.GetCurrentLorviNorProgress();
        }

        [Fact]
        public void StatusThenUpgradeThenRollbackThenUpgradeAgain_RunThroughTheSiteLayer()
        {
            clsMngIns_LorviNorInfo info = clsMngStat_LorviNorAPI.GetLorviNorInfo();
            Assert.Equal("1.50.5", info.CurrentVersion);
            Assert.False(info.IsLastLorviNorCrashed);

            string package = buildPackage();
            clsMngIns_LorviNorProgress progress = waitForEnd(clsMngStat_LorviNorAPI.StartLorviNor(availableUpdate(package), false));

            Assert.False(progress.IsCriticalError);
            Assert.Contains(progress.LstUserLogLines, l => l.Message == "Upgrade succeeded");
            Assert.Equal("new site", File.ReadAllText(_root + "\\prod\\WebApps\\DalraZo.WebSite\\index.html"));
            Assert.Equal("1.50.8", clsMngStat_LorviNorAPI.GetLorviNorInfo().CurrentVersion);

            // a rollback with no upgrade left in progress puts back the version kept aside
            progress = waitForEnd(clsMngStat_LorviNorAPI.StartLorviNor(new clsAvailableUpdate(), true));
            Assert.True(progress.IsRollback);
            Assert.False(progress.IsCriticalError);
            Assert.Equal("old site", File.ReadAllText(_root + "\\prod\\WebApps\\DalraZo.WebSite\\index.html"));
            Assert.Equal("1.50.5", clsMngStat_LorviNorAPI.GetLorviNorInfo().CurrentVersion);

            // after the rollback the same package installs again, and a second rollback puts the kept version back again
            Assert.False(waitForEnd(clsMngStat_LorviNorAPI.StartLorviNor(availableUpdate(package), false)).IsCriticalError);
            Assert.Equal("new site", File.ReadAllText(_root + "\\prod\\WebApps\\DalraZo.WebSite\\index.html"));
            Assert.Equal("1.50.8", clsMngStat_LorviNorAPI.GetLorviNorInfo().CurrentVersion);

            waitForEnd(clsMngStat_LorviNorAPI.StartLorviNor(new clsAvailableUpdate(), true));
            Assert.Equal("old site", File.ReadAllText(_root + "\\prod\\WebApps\\DalraZo.WebSite\\index.html"));
            Assert.Equal("1.50.5", clsMngStat_LorviNorAPI.GetLorviNorInfo().CurrentVersion);
        }

        [Fact]
        public void FirmwareUpdate_ExtractsFilesHeldInSubfolders()
        {
            string package = _root + "\\LorviNor_Version_1_50_8_2.upd";
            using (ZipArchive zip = ZipFile.Open(package, ZipArchiveMode.Create))
            using (StreamWriter w = new StreamWriter(zip.CreateEntry("LorviNor_Version_1_50_8_2/Files/SystemServices/Firmware/Board/images/main.bin").Open()))
            {
                w.Write("firmware");
            }

            waitForEnd(clsMngStat_LorviNorAPI.StartFirmwareUpdate(new clsAvailableUpdate { FullFilePath = package }, "Board"));

            Assert.Equal("firmware", File.ReadAllText(_root + "\\prod\\SystemServices\\Firmware\\Board\\images\\main.bin"));
        }

        [Fact]
        public void Download_ChecksTheHashOfWhatTheMainSiteServes()
        {
            string package = buildPackage();
            byte[] content = File.ReadAllBytes(package);
            string goodHash;
            using (var md5 = MD5.Create()) goodHash = BitConverter.ToString(md5.ComputeHash(content));

            var listener = new HttpListener();
            int port = 18000 + new Random().Next(2000);
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            string requested = null;
            var server = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        var ctx = listener.GetContext();
                        requested = ctx.Request.Url.AbsolutePath;
                        ctx.Response.OutputStream.Write(content, 0, content.Length);
                        ctx.Response.Close();
                    }
                }
                catch (Exception) { }
            });
            server.Start();
            try
            {
                clsMngStat_AppSettings.WebServerURL = $"http://127.0.0.1:{port}/";
                foreach (var hash in new[] { goodHash, "00-BAD" })
                {
                    var update = new clsAvailableUpdate { FullVersionNumber = "1.50.8.2", FileHash = hash };
                    clsMngIns_LorviNorDownload download = clsMngStat_LorviNorAPI.StartLorviNorDownload(update);
                    for (int i = 0; i < 300 && download.IsDownloadActive; i++) Thread.Sleep(100);

                    Assert.Equal("/Latest/lorvinor/1.50.8.2_1", requested);
                    Assert.Equal(hash == goodHash, download.IsDownloadCompletedSuccessfully);
                    Assert.Equal(hash == goodHash ? "AP_LorviNor_Download_Completed_Successfully" : "AP_LorviNor_Downloaded_File_Is_Invalid", download.ResultMessageLangKey);
                }
            }
            finally
            {
                listener.Stop();
            }
        }
    }
}
