using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.GatewayBL;
using Xunit;

namespace DalraZoCore.Tests
{
    public class GatewayDataTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "gatewaydb_" + Guid.NewGuid().ToString("N"));

        public GatewayDataTests()
        {
            clsMngStat_AppSettings.GatewayDBFolder = folder;
            clsMngStat_AppSettings.MinimumPasswordLength = 4;
            clsMngStat_GatewayDB.LoadDB();
        }

        public void Dispose()
        {
            Directory.Delete(folder, true);
        }

        [Fact]
        public void UsersAndGatewaySettingsAreStoredEncryptedAndReadBack()
        {
            clsMngStat_GatewayDB.SaveComboxSerialNumber("CB-0042");
            Assert.Equal(eCheckLoginResultCode.Ok, clsMngStat_GatewayDB.AutoLogin().ResultCode);
            Assert.Empty(clsMngStat_GatewayDB.SaveLocalUsers(new List<clsFarmUser> { new clsFarmUser { UserName = "worker", Password = "pass1", IsActive = true } }));
            clsGatewayInfo info = clsMngStat_GatewayDB.GatewayData.GetGatewayInfo(true);
            info.GatewayAliasName = "North farm";
            clsMngStat_GatewayDB.SaveGateway(info);

            clsMngStat_GatewayDB.LoadDB();

            Assert.Equal("CB-0042", clsMngStat_GatewayDB.ComboxSerialNumber);
            Assert.Equal("North farm", clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayAliasName);
            Assert.Equal(new[] { "admin", "worker" }, clsMngStat_GatewayDB.GetFarmUsers().Select(user => user.UserName));
            clsCheckLoginResult login = clsMngStat_GatewayDB.CheckLogin("Worker", "pass1");
            Assert.Equal(eCheckLoginResultCode.Ok, login.ResultCode);
            Assert.Equal("CB-0042", login.FarmUser.GatewayName);
            Assert.Equal(eCheckLoginResultCode.UserAndPasswordNotFound, clsMngStat_GatewayDB.CheckLogin("worker", "wrong").ResultCode);
            Assert.DoesNotContain("worker", File.ReadAllText(Path.Combine(folder, "GatewayData_UserSettings.dat")));
        }

        [Fact]
        public void AnUnreadableDataFileIsReadFromItsBackup()
        {
            clsMngStat_GatewayDB.SaveFarmUser(new clsFarmUser { UserName = "worker", Password = "pass1", IsActive = true });
            File.WriteAllText(Path.Combine(folder, "GatewayData_UserSettings.dat"), "broken");

            clsMngStat_GatewayDB.LoadDB();

            Assert.Equal(eCheckLoginResultCode.Ok, clsMngStat_GatewayDB.CheckLogin("worker", "pass1").ResultCode);
        }

        [Fact]
        public void InvalidLocalUsersAreNotStored()
        {
            Assert.Empty(clsMngStat_GatewayDB.SaveLocalUsers(new List<clsFarmUser> { new clsFarmUser { UserName = "worker", Password = "pass1", IsActive = true } }));

            var messages = clsMngStat_GatewayDB.SaveLocalUsers(new List<clsFarmUser> { new clsFarmUser { UserName = "WORKER", Password = "pw", IsActive = true } });

            Assert.Equal(new[] { "UserName", "Password" }, messages.Select(message => message.FieldName));
            Assert.Single(clsMngStat_GatewayDB.GetLocalUsers());
        }
    }
}
