using System;
using System.IO;
using System.Linq;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.GatewayBL;
using DalraZo.TestCommbox.BL.TestTypes;
using Newtonsoft.Json;
using Xunit;

namespace DalraZo.TestCommbox.BL.Tests
{
    /// <summary>The commissioning wizard against a central site on 127.0.0.1 (its AllServices.svc answers as the test says).</summary>
    public class TestsRunnerTests : IDisposable
    {
        private readonly LocalHttpServer webSite;
        private bool isSerialFree = true;

        public TestsRunnerTests()
        {
            webSite = new LocalHttpServer((path, body) =>
            {
                if (path.EndsWith("/TestRunner_IsRegisterComboxValid") || path.EndsWith("/TestRunner_RegisterCombox"))
                    return "{\"reponseObj\":{\"objID\":1,\"lstValidationNotifications\":" + (isSerialFree ? "[]" : "[{\"MessageLanguageKey\":\"taken\"}]") + "}}";
                if (path.EndsWith("/TestRunner_Login"))
                    return body.Contains("\"secret\"") ? "{\"reponseObj\":{\"ResultCode\":0,\"FarmUser\":{\"ID\":7,\"UserName\":\"tech\",\"UserToken\":\"t-1\"}}}" : "{\"reponseObj\":{\"ResultCode\":1}}";
                if (path.EndsWith("/TestRunner_GetLatestProductVersion"))
                    return "{\"reponseObj\":\"2.1.0.0\"}";
                return "";
            });
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.WebServerURL = webSite.BaseUrl;
            clsMngStat_AppSettings.LatestWebServerURLSuffix = "Latest";
            clsMngStat_AppSettings.GatewayDBFolder = Path.Combine(Path.GetTempPath(), "h043-" + Guid.NewGuid().ToString("N"));
        }

        public void Dispose()
        {
            webSite.Dispose();
        }

        [Fact]
        public void TheListHoldsThePortTestsOnlyWithoutTheAlarmSystemAndTheSerialTestOnlyBeforeRegistration()
        {
            var runner = new clsMngIns_TestsRunner();
            runner.CreateTestsRunnerManagerWithAllTests(webSite.BaseUrl, webSite.BaseUrl, "2.1.0.0", false, false);
            Assert.Equal(new[] { "TestComConnection", "TestComConnection", "TestInternetConnection", "TestInternetConnection", "TestVelvonoWebConnection", "TestIsLastVersion", "TestSerialNumberVerification" },
                runner.DicTests.Values.OrderBy(e => e.TestID).Select(e => e.GetType().Name).ToArray());

            runner = new clsMngIns_TestsRunner();
            runner.CreateTestsRunnerManagerWithAllTests(webSite.BaseUrl, webSite.BaseUrl, "2.1.0.0", true, true);
            Assert.Equal(new[] { "TestInternetConnection", "TestVelvonoWebConnection", "TestIsLastVersion" },
                runner.DicTests.Values.OrderBy(e => e.TestID).Select(e => e.GetType().Name).ToArray());
        }

        [Fact]
        public void TheSerialTestRefusesABadNumberAndOneThatTheWebSiteHolds()
        {
            var runner = new clsMngIns_TestsRunner();
            runner.CreateTestsRunnerManagerWithAllTests(webSite.BaseUrl, webSite.BaseUrl, "2.1.0.0", false, true);
            int serialTestID = runner.DicTests.Values.Single(e => e is TestSerialNumberVerification).TestID;

            runner.RunTest(serialTestID, "ABC-123", "ABC-123", false);
            ITestable test = runner.DicTests[serialTestID];
            Assert.False(test.OutIsPass);
            Assert.Equal("AP_TestCommbox_InvalidSerialNumber", test.lstValidations.Single().MessageLanguageKey);

            runner.RunTest(serialTestID, "ABCDEF123456", "ABCDEF123456", false);
            Assert.True(test.OutIsPass);

            isSerialFree = false;
            runner.RunTest(serialTestID, "ABCDEF123456", "ABCDEF123456", false);
            Assert.False(test.OutIsPass);
            Assert.Equal("AP_TestCommbox_Combox_Already_Registered", test.lstValidations.Single().MessageLanguageKey);
        }

        [Fact]
        public void AllTestsRunInTheBackgroundAndTheProgressTellsWhenTheyAreDone()
        {
            var runner = new clsMngIns_TestsRunner();
            runner.CreateTestsRunnerManagerWithAllTests(webSite.BaseUrl, webSite.BaseUrl, "2.1.0.0", true, true);
            runner.RunAllTests();
            clsRunTestsResults progress = null;
            for (int i = 0; i < 100 && (progress == null || !progress.IsAllTestsCompleted); i++)
            {
                Thread.Sleep(100);
                progress = runner.GetCurrentTestsProgress(false, false);
            }
            Assert.True(progress.IsAllTestsCompleted);
            Assert.Equal(3, progress.LstTestsResults.Count);
            Assert.True(progress.LstTestsResults.All(e => e.OutIsPass != null));
            Assert.True(progress.LstTestsResults.Single(e => e is TestInternetConnection).OutIsPass);
        }

        [Fact]
        public void RegisteringTheCommboxKeepsItsSerialNumber()
        {
            var user = new clsFarmUser() { ID = 7, UserToken = "t-1" };
            var result = clsMngStat_TestsRunner.RegisterCombox(user, null, "ABCDEF123456", "2.1.0.0");
            Assert.True(result.isValid);
            Assert.Equal("ABCDEF123456", clsMngStat_GatewayDB.GetComboxSerialNumber());
            var request = webSite.Requests.Last(e => e.Key.EndsWith("/TestRunner_RegisterCombox"));
            Assert.Equal("ABCDEF123456", (string)JsonConvert.DeserializeObject<dynamic>(request.Value).prmSerialNumber);

            isSerialFree = false;
            Assert.Throws<Exception>(() => clsMngStat_TestsRunner.RegisterCombox(user, null, "ZZZZZZ999999", "2.1.0.0"));
            Assert.Equal("ABCDEF123456", clsMngStat_GatewayDB.GetComboxSerialNumber());
        }

        [Fact]
        public void TheTechnicianLogsInThroughTheWebSite()
        {
            clsCheckLoginResult refused = clsMngStat_TestsRunner.Login("tech", "wrong");
            Assert.Null(refused.FarmUser);

            clsCheckLoginResult result = clsMngStat_TestsRunner.Login("tech", "secret");
            Assert.Equal(eCheckLoginResultCode.Ok, result.ResultCode);
            Assert.Equal("tech", result.FarmUser.UserName);
        }
    }
}
