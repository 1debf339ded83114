using System;
using System.IO;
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
    }
}
