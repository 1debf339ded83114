using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using LorviNor;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Helpers.MultiLnaguages;
using Newtonsoft.Json;
using Xunit;

namespace LorviNor.Tests
{
    // Runs the engine on folders made here, with the parameters joined as the updater site joins them.
    [Collection("LorviNor engine")]
    public class UpgradeTests : IDisposable
    {
        private readonly string _root;
        private readonly string _prod;
        private readonly string _upgrade;
        private readonly string _iisConfig;

        public UpgradeTests()
        {
            // Windows-style paths, as the site's settings give them (MONO_IOMAP=all maps them here).
            _root = Path.Combine(Path.GetTempPath(), "lorvinor_" + Guid.NewGuid().ToString("N")).Replace('/', '\\');
            _prod = _root + "\\prod\\";
            _upgrade = _root + "\\upgrade\\";
            write(_prod + "WebApps/DalraZo.WebSite/index.html", "old site");
            write(_prod + "WebApps/DalraZo.WebSite/Web.config", "<configuration>site settings</configuration>");
            write(_prod + "WebApps/VELVONO/ValbeTix/engine.txt", "old engine");
            write(_upgrade + "CurrentVersion/VersionInfo.json", versionInfo("1.50.5", 1));
            write(_root + "/MultiLanguage.csv", "MsgTag\tENGLISH\nAP_LorviNor_Stop_Web_Service\tStopping the web service\nAP_LorviNor_Upgrade_Success\tUpgrade succeeded\n");
            _iisConfig = _root + "/applicationHost.xml";
            write(_iisConfig, "<configuration><applicationPools><add name=\"DalraZo.website\" state=\"Started\"/></applicationPools></configuration>");
            Environment.SetEnvironmentVariable("IIS_APPLICATIONHOST_CONFIG", _iisConfig);
            clsMngIns_Log.LogFileName = _root + "/log.txt";
            clsLorviNorAPI.MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(_root + "/MultiLanguage.csv", "ENGLISH");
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
            return JsonConvert.SerializeObject(new clsCurrentSystemVersion { Version = prmVersion, BuildNumber = prmBuild, MinUpgradeVersion = "1.0.0", LorviNorWebAppVersion = "1.0.0", Title = "v" + prmVersion });
        }

        // An update package in the .upd form that clsMngStat_FileSystemHelpers reads.
        private string buildPackage(string prmVersion, int prmBuild, string prmSiteText)
        {
            string folder = "LorviNor_Version_" + prmVersion.Replace(".", "_") + "_" + prmBuild;
            string file = Path.Combine(_root, folder + ".upd");
            using (ZipArchive zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                Action<string, string> add = (name, text) =>
                {
                    using (StreamWriter w = new StreamWriter(zip.CreateEntry(folder + "/" + name).Open())) { w.Write(text); }
                };
                add("VersionInfo.json", versionInfo(prmVersion, prmBuild));
                add("Files/WebApps/DalraZo.WebSite/index.html", prmSiteText);
                add("Files/WebApps/VELVONO/ValbeTix/engine.txt", "new engine");
            }
            return file;
        }

        // As clsMngStat_LorviNorAPI.InitLorviNorAPIObject of the updater site builds it.
        private clsLorviNorAPI createApi()
        {
            var dic = new Dictionary<eSystemActionParameter, object>();
            dic.Add(eSystemActionParameter.ProdPath, _prod);
            dic.Add(eSystemActionParameter.UpgradePath, _upgrade);
            dic.Add(eSystemActionParameter.CurrentVersionPath, _upgrade + "CurrentVersion\\");
            dic.Add(eSystemActionParameter.UpgradeProgressPath, _upgrade + "UpgradeProgress\\");
            dic.Add(eSystemActionParameter.NewFolderPath, _upgrade + "UpgradeProgress\\NewVersionFiles\\");
            dic.Add(eSystemActionParameter.BackupFolderPath, _upgrade + "UpgradeProgress\\BackupOldVersionFiles\\");
            dic.Add(eSystemActionParameter.OldCurrentVersionPath, clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(_upgrade + "CurrentVersion\\", false, true));
            dic.Add(eSystemActionParameter.UpgradeLogFilenamePath, Path.Combine(_upgrade + "UpgradeProgress\\", "UpgradeLog.txt"));
            dic.Add(eSystemActionParameter.UpgradeProgressFilename, _upgrade + "UpgradeProgress\\UpgradeStatus.json");
            dic.Add(eSystemActionParameter.Touch_DalraZoFolder, _prod + "WebApps\\DalraZo.WebSite");
            dic.Add(eSystemActionParameter.Touch_WrapperAppFolder, _prod + "WrapperApp\\");
            dic.Add(eSystemActionParameter.ServiceActivatorAppFolder, _prod + "DalraZo.ServiceActivator");
            dic.Add(eSystemActionParameter.Touch_RNBLFolder, _prod + "WebApps\\VELVONO\\ValbeTix");
            clsGlobals.CurrentLorviNorObj = new clsLorviNorAPI(dic, eProductType.Combox);
            return clsGlobals.CurrentLorviNorObj;
        }

        private clsAvailableUpdate findUpdate(clsLorviNorAPI prmApi, string prmPackage)
        {
            var online = new clsAvailableOnlineLorviNor { CurrentSystemVersion = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(prmPackage), DownloadFileName = prmPackage };
            return prmApi.LoadAvailableOnlineUpdates(new List<clsAvailableOnlineLorviNor> { online }).Single();
        }

        private clsSystemActionResult upgrade(clsLorviNorAPI prmApi, clsAvailableUpdate prmUpdate)
        {
            prmApi.DicExternalParameters[eSystemActionParameter.SourcePath] = prmUpdate.FullFilePath;
            prmApi.SetNewVersion(prmUpdate);
            return prmApi.UpgradeVersion();
        }

        [Fact]
        public void UpgradeFromPackage_InstallsNewFilesKeepsSettingsAndReportsProgress()
        {
            clsLorviNorAPI api = createApi();
            Assert.Equal("1.50.5", api.CurrenctVersionInfo.Version);
            clsAvailableUpdate update = findUpdate(api, buildPackage("1.50.8", 2, "new site"));
            Assert.Equal("AP_LorviNor_Upgrade", update.UpgradeTypeStr);

            clsSystemActionResult result = upgrade(api, update);

            Assert.True(result.IsSucceed);
            Assert.False(api.IsCriticalError);
            Assert.Equal("new site", File.ReadAllText(_prod + "WebApps/DalraZo.WebSite/index.html"));
            Assert.Equal("<configuration>site settings</configuration>", File.ReadAllText(_prod + "WebApps/DalraZo.WebSite/Web.config"));
            Assert.Equal("new engine", File.ReadAllText(_prod + "WebApps/VELVONO/ValbeTix/engine.txt"));
            Assert.Equal("1.50.8", JsonConvert.DeserializeObject<clsCurrentSystemVersion>(File.ReadAllText(_upgrade + "CurrentVersion/VersionInfo.json")).Version);
            // progress: the status walked to its end, the user saw the steps, the progress folder is gone
            Assert.Equal(eUpgradeStatus.UpgradeSucceed, api.GetLatestStatus());
            Assert.Contains(api.LstUserLogLines, l => l.Message == "Upgrade succeeded" && l.Status == eLogStatus.Pass);
            Assert.False(api.IsLastLorviNorCrashed);
            // the web service stop was reached and kept by the IIS stand-in, not obeyed on this machine
            Assert.Contains(api.LstUserLogLines, l => l.Message == "Stopping the web service");
            Assert.Contains("state=\"Stopped\"", File.ReadAllText(_iisConfig));
        }

        [Fact]
        public void UpgradeBelowMinimumVersion_IsRefused()
        {
            write(_upgrade + "CurrentVersion/VersionInfo.json", JsonConvert.SerializeObject(new clsCurrentSystemVersion { Version = "1.50.5", BuildNumber = 1, MinUpgradeVersion = "1.60.0" }));
            clsLorviNorAPI api = createApi();
            string package = buildPackage("1.50.8", 2, "new site");

            Assert.Empty(api.LoadAvailableOnlineUpdates(new List<clsAvailableOnlineLorviNor> { new clsAvailableOnlineLorviNor { CurrentSystemVersion = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(package), DownloadFileName = package } }));
        }

        [Fact]
        public void RollBack_AfterUpgradeCrashedMidSwitch_RestoresCurrentVersion()
        {
            // The upgrade crashed after renaming CurrentVersion away and before putting the new one in its place.
            string current = _upgrade + "CurrentVersion";
            string renamed = current + "_Old_2026_Jan_01_00_00_00_0000";
            Directory.Move(current, renamed);
            write(current + "_Old_2026_Jan_01_00_00_00_0001_Temp/VersionInfo.json", versionInfo("1.50.8", 2));
            var status = new clsUpgradeStatus { FromVersion = "1.50.5.1", ToVersion = "1.50.8.2", CurrentStatus = eUpgradeStatus.StartUpgrade };
            status.DicRenamedFolders.Add(eSystemActionParameter.CurrentVersionPath.ToString(), new Dictionary<string, string> { { current.ToLower(), renamed.ToLower() } });
            write(_upgrade + "UpgradeProgress/UpgradeStatus.json", JsonConvert.SerializeObject(status));

            clsLorviNorAPI api = createApi();
            Assert.True(api.IsLastLorviNorCrashed);
            clsSystemActionResult result = api.RollBack();

            Assert.True(result.IsSucceed);
            Assert.Equal("1.50.5", JsonConvert.DeserializeObject<clsCurrentSystemVersion>(File.ReadAllText(current + "/VersionInfo.json")).Version);
            Assert.True(Directory.Exists(current + "_Old_2026_Jan_01_00_00_00_0001"));
            Assert.False(api.IsLastLorviNorCrashed);
        }

        [Fact]
        public void RollBack_WithNoVersionKeptAside_ReportsFailure()
        {
            clsLorviNorAPI api = createApi();

            Assert.False(api.RollBack().IsSucceed);
            Assert.Equal("1.50.5", JsonConvert.DeserializeObject<clsCurrentSystemVersion>(File.ReadAllText(_upgrade + "CurrentVersion/VersionInfo.json")).Version);
        }
    }
}
