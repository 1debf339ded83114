using System.Collections.Generic;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.WebAppBL.VelvonoUsers.ManageUsers;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    [Collection("PostgreSQL")]
    public class AlarmEmailTests
    {
        private readonly PostgreSqlFixture _db;

        public AlarmEmailTests(PostgreSqlFixture prmDb)
        {
            _db = prmDb;
        }

        private clsMngIns_Users createUsersManager(int prmSmtpPort)
        {
            return new clsMngIns_Users(new clsUserManagementSettings
            {
                ConnectionString = _db.ConnectionString,
                SmtpServerName = "127.0.0.1",
                SmtpPort = prmSmtpPort,
                SystemFromEmailAddress = "farm@127.0.0.1",
                AdminBCC = "admin@farm.test",
            }, null, new clsHelperMngIng_MultiLanguage(SmtpListener.WriteLanguageFile(), "ENGLISH"));
        }

        private static Dictionary<string, string> alarmParams()
        {
            // As the alarm relay (clsMngIns_WebDB_WebAppBL.SendAlarmsEmail) hands them on for each address.
            return new Dictionary<string, string>
            {
                { "[GatewayName]", "North farm" },
                { "[AlarmsList]", "House 3: temperature > 30" },
                { "LANGUAGE", "ENGLISH" },
            };
        }

        [Fact]
        public void TheGatewayAlarmsAreMailedWithTheLanguagesSubjectAndTheAdminInBcc()
        {
            int port;
            var received = SmtpListener.ReceiveOneMail(out port);

            var error = createUsersManager(port).SendEmail(eMailType.Notification_When_Gateway_Is_Alarming, alarmParams(), "owner@farm.test", false);

            Assert.Null(error);
            Assert.True(received.Wait(10000));
            Assert.Contains("RCPT TO:<owner@farm.test>", received.Result);
            Assert.Contains("RCPT TO:<admin@farm.test>", received.Result);
            Assert.Contains("Subject: Alarms of farm North farm", received.Result);
            Assert.Contains("House 3: temperature &gt; 30", received.Result);
        }

        [Fact]
        public void AnAlarmMailThatNoServerTakesComesBackAsAnError()
        {
            var error = createUsersManager(1).SendEmail(eMailType.Notification_When_Gateway_Is_Alarming, alarmParams(), "owner@farm.test", false);

            Assert.False(string.IsNullOrWhiteSpace(error));
        }
    }
}
