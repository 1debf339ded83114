using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using LorviNor.Contract;
using Xunit;

namespace DalraZoCore.Tests
{
    public class LorviNorTests
    {
        public LorviNorTests()
        {
            clsMngStat_AppSettings.LorviNorPath = Path.GetTempPath();
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives = true;
        }

        private static clsAvailableOnlineLorviNor Online(string version, int build)
        {
            return new clsAvailableOnlineLorviNor { CurrentSystemVersion = new clsCurrentSystemVersion { Version = version, BuildNumber = build } };
        }

        [Fact]
        public void TheLatestOnlineGatewayVersionIsChosenForTheUpgrade()
        {
            var latest = Online("2.50.3", 2);
            var available = new clsAvailableLorviNors();
            available.LstAvailableUpgrates.AddRange(new[] { Online("2.50.1", 7), latest, Online("2.51.9", 9) });

            clsLorviNorFileInfo upgrade = clsMngStat_LorviNor.FindLatestVersionUpdFile(available);

            Assert.Equal(new Version(2, 50, 3, 2), upgrade.Version);
            Assert.Same(latest, upgrade.OnlineUpgradeInfo);
        }

        [Fact]
        public void AUserWhoIsNotTheFarmsAdminMayNotUpgrade()
        {
            clsResponseCommandData result = clsMngIns_CommandHelpers.ExecuteLorviNor(new clsFarmUser { IsFarmAdmin = false }, new clsAvailableLorviNors(), "CB-0042");

            Assert.Equal(clsRNBLAPI.C_LorviNorMenuID, result.MenuID);
            Assert.Equal("AP_General_Not_Authorized", result.dsData.Tables["Data"].Rows[0]["MessageKey"]);
        }

        [Fact]
        public void AnAdminsUpgradeFromTheUsbDriveInstallsTheUpdatersNewerSite()
        {
            string folder = Path.Combine(Path.GetTempPath(), "lorvinor_usb_" + Guid.NewGuid().ToString("N"));
            // the drive's upgrade folder (its root on a real USB drive) and the updater site's folder, on this machine
            clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives = false;
            clsMngStat_LorviNor.C_UpgradeFolderOnRemovableDrive = Path.Combine(folder, "usb").TrimStart('/');
            clsMngStat_LorviNor.C_LorviNorSiteInstallPath = Path.Combine(folder, "LorviNor.WebSite");
            clsMngStat_AppSettings.LorviNorServiceURL = "http://127.0.0.1:9/LorviNor/Services/AllServices.svc";
            clsMngStat_AppSettings.MaxWaitForLorviNorWebAppToRespondInSeconds = 0;
            clsMngStat_AppSettings.LogFileName = Path.Combine(folder, "gateway.txt");
            clsMngStat_LorviNor.LogManagerObj = new clsMngIns_Log();
            clsMngStat_LorviNor.LogManagerObj.Init();
            Directory.CreateDirectory(Path.Combine(folder, "usb"));
            Directory.CreateDirectory(clsMngStat_LorviNor.C_CurrentVersionPath);
            string versionInfo = Path.Combine(clsMngStat_LorviNor.C_CurrentVersionPath, clsMngStat_LorviNor.C_VersionInfoFilename);
            string lorviNorVersion = Path.Combine(clsMngStat_LorviNor.C_CurrentVersionPath, clsMngStat_LorviNor.C_LorviNorFilename);
            File.WriteAllText(versionInfo, "{\"Version\":\"2.50.1\",\"BuildNumber\":1}");
            File.WriteAllText(lorviNorVersion, "{\"Version\":\"1.0.0\"}");
            // a package as the build makes it (tests/LorviNorContract.Tests): its version, and the updater site under Upgrade/
            using (var archive = ZipFile.Open(Path.Combine(folder, "usb", "LorviNor_Version_2.50.9_4.upd"), ZipArchiveMode.Create))
            {
                foreach (var entry in new Dictionary<string, string> {
                    { "Upgrade/VersionInfo.json", "{\"Version\":\"2.50.9\",\"BuildNumber\":4,\"LorviNorWebAppVersion\":\"1.2.0\",\"MinUpgradeVersion\":\"2.40.0\"}" },
                    { "Upgrade/LorviNor.WebSite/Default.aspx", "new site" } })
                    using (var writer = new StreamWriter(archive.CreateEntry(entry.Key).Open()))
                        writer.Write(entry.Value);
            }
            try
            {
                clsResponseCommandData result = clsMngIns_CommandHelpers.ExecuteLorviNor(new clsFarmUser { IsFarmAdmin = true }, null, "CB-0042");
                for (int i = 0; i < 100 && clsMngStat_LorviNor.DicLorviNorRequests.Count > 0; i++) System.Threading.Thread.Sleep(100);

                Assert.Equal(true, result.dsData.Tables["Data"].Rows[0]["IsLorviNor"]);
                Assert.Equal("new site", File.ReadAllText(Path.Combine(folder, "LorviNor.WebSite", "Default.aspx")));
                Assert.Contains("\"Version\":\"1.2.0\"", File.ReadAllText(lorviNorVersion));
            }
            finally
            {
                File.Delete(versionInfo);
                File.Delete(lorviNorVersion);
                Directory.Delete(folder, true);
            }
        }
    }
}
