using System;
using System.Collections.Generic;
using System.Data;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Core;
using DalraZo.WebAppBL;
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
        public void TheGatewayAlarmsAreRelayedByMailWithTheLanguagesSubjectAndTheAdminInBccAndKeptInTheHistory()
        {
            int port;
            var received = SmtpListener.ReceiveOneMail(out port);
            // As clsGlobals.InitWebMode of the web site sets them from its Web.config.
            clsMngStat_AppSettings.ConnectionString = _db.ConnectionString;
            clsMngStat_AppSettings.UpdateGatewayInfoToDBIntervalInSec = 60;
            clsMngStat_AppSettings.SmtpServerName = "127.0.0.1";
            clsMngStat_AppSettings.SmtpPort = port;
            clsMngStat_AppSettings.SystemFromEmailAddress = "farm@127.0.0.1";
            clsMngStat_AppSettings.AdminBCC = "admin@farm.test";
            var webDB = new clsMngIns_WebDB_WebAppBL(null, new clsHelperMngIng_MultiLanguage(SmtpListener.WriteLanguageFile(), "ENGLISH"));
            var code = "GW" + Guid.NewGuid().ToString("N").Substring(0, 12);
            webDB.RegisterCombox(new clsFarmUser { ID = 1 }, "factory", code, "5.1");
            Microsoft.Win32.Registry.SetValue(clsCryptoHelper.KeyPath, clsCryptoHelper.KeyName, "farm-test-key");
            var dsMails = new DataSet();
            dsMails.Tables.Add("Mails");
            dsMails.Tables[0].Columns.Add("Address");
            dsMails.Tables[0].Columns.Add("Content");
            dsMails.Tables[0].Rows.Add("owner@farm.test", "House 3: temperature > 30");

            var response = webDB.SendAlarmsEmail(new clsAlarmSystemWebRequest
            {
                GatewayName = code,
                GatewayAliasName = "North farm",
                UserLanguage = "ENGLISH",
                DataStr = clsCryptoHelper.EncryptFromDataSet(dsMails),
            });

            Assert.Empty(response.LstErrors);
            Assert.True(received.Wait(10000));
            Assert.Contains("RCPT TO:<owner@farm.test>", received.Result);
            Assert.Contains("RCPT TO:<admin@farm.test>", received.Result);
            Assert.Contains("Subject: Alarms of farm North farm", received.Result);
            Assert.Contains("House 3: temperature &gt; 30", received.Result);
            var history = webDB.GetGatewaysEmailAlarmsHistory(code);
            for (int i = 0; i < 100 && history.Rows.Count == 0; i++)
            {
                Thread.Sleep(100);
                history = webDB.GetGatewaysEmailAlarmsHistory(code);
            }
            Assert.Equal("owner@farm.test", history.Rows[0]["EmailAddress"]);
            Assert.Equal(true, history.Rows[0]["IsEmailSentSuccess"]);
            Assert.Equal(eAlarmSystemErrorTypes.Server_Gateway_Not_Registered,
                Assert.Single(webDB.SendAlarmsEmail(new clsAlarmSystemWebRequest { GatewayName = "GW-unknown", DataStr = "x" }).LstErrors));
        }

        [Fact]
        public void AnAlarmMailThatNoServerTakesComesBackAsAnError()
        {
            var error = createUsersManager(1).SendEmail(eMailType.Notification_When_Gateway_Is_Alarming, alarmParams(), "owner@farm.test", false);

            Assert.False(string.IsNullOrWhiteSpace(error));
        }
    }
}
