using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Helpers.MultiLnaguages;
using Xunit;

namespace DalraZoContract.Tests
{
    [Collection("AppSettings")]
    public class LogActionsTests
    {
        [Fact]
        public void CatalogueListsEventTypesAndTheirEndActions()
        {
            clsMngStat_AppSettings.ReadSettings();
            var csv = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".csv");
            File.WriteAllText(csv, "MsgTag\tENGLISH\tHEBREW\r\nLogin\tSign in\t\u05db\u05e0\u05d9\u05e1\u05d4\r\n");
            clsMngStat_LogActions.Init(new clsHelperMngIng_MultiLanguage(csv, "ENGLISH"));

            var eventTypes = clsMngStat_LogActions.GetEventTypes("ENGLISH");
            Assert.Equal("Sign in", eventTypes.LstEventTypes.Single(e => e.ID == "1").Text);
            Assert.Equal("Logout", eventTypes.LstEventTypes.Single(e => e.ID == "2").Text);
            Assert.Contains(eventTypes.DicSubEventTypes["1"], a => a.ID == ((int)eLogActionType.Web_Login_CompleteProcess).ToString());
            Assert.DoesNotContain(eventTypes.DicSubEventTypes["1"], a => a.ID == ((int)eLogActionType.Web_Login_BeforeCallGatewayMethod).ToString());

            var xml = clsMngStat_LogActions.GetLogActionIDsDataTable(-1, 1);
            Assert.Contains("LowLevelEventTypeID=\"1101\"", xml);
            Assert.DoesNotContain("LowLevelEventTypeID=\"1100\"", xml);
        }
    }
}
