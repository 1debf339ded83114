using DalraZo.Contract;
using DalraZo.Contract.Enums;
using Xunit;

namespace DalraZoContract.Tests
{
    [Collection("AppSettings")]
    public class AppSettingsTests
    {
        [Fact]
        public void SettingsAreReadFromTheConfigOrTakeTheirDefaults()
        {
            clsMngStat_AppSettings.ReadSettings();

            // keys the config holds
            Assert.Equal(1500, clsMngStat_AppSettings.DashboardRefreshIntervalInMs);
            Assert.Equal(eRuntimeModes.Web, clsMngStat_AppSettings.RuntimeMode);
            Assert.True(clsMngStat_AppSettings.IsHideLogosAndRegions);
            Assert.Equal("http://127.0.0.1:8085/register", clsMngStat_AppSettings.LittleBirdRegisterListenerUrl);
            // keys it lacks, or holds empty
            Assert.Equal(20000, clsMngStat_AppSettings.DashboardRefreshIntervalInMsInStandbyMode);
            Assert.Equal(@"[WebSiteRoot]GeneralResources\MultiLanguage.csv", clsMngStat_AppSettings.MultiLanguagePath);
            Assert.Equal(60, clsMngStat_AppSettings.UpdateGatewayInfoToDBIntervalInSec);
            Assert.Equal(0, clsMngStat_AppSettings.DelayStartSec);
        }

        [Fact]
        public void UrlsAreBuiltOnTheServerRootOrTheGivenBase()
        {
            clsMngStat_AppSettings.ReadSettings();
            Assert.Equal("http://127.0.0.1:8080/Latest/lorvinor/1.50.8_3",
                clsMngStat_AppSettings.GetLatestVersionWebServerUrl("http://127.0.0.1:8080/DalraZo/Services", "lorvinor/1.50.8_3"));
            Assert.Equal("http://127.0.0.1:8080/Latest/",
                clsMngStat_AppSettings.GetLatestVersionWebServerUrl("http://127.0.0.1:8080"));
            Assert.Equal("http://127.0.0.1:8081/Services/LorviNor_SetSystemTimeInfo",
                clsMngStat_AppSettings.ParseUrl("http://127.0.0.1:8081/Services", "LorviNor_SetSystemTimeInfo"));
        }
    }
}
