using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.Core.Admin.Farms;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.WebAppBL;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    /// <summary>The farms that users reach through their accounts and sub-accounts (clsMngIns_WebDB_WebAppBL), on the PostgreSQL stand-in.</summary>
    [Collection("PostgreSQL")]
    public class AccountsTests
    {
        private readonly clsMngIns_WebDB_WebAppBL _webDB;

        public AccountsTests(PostgreSqlFixture prmDb)
        {
            // As clsGlobals.InitWebMode of the web site sets them from its Web.config.
            clsMngStat_AppSettings.ConnectionString = prmDb.ConnectionString;
            clsMngStat_AppSettings.UpdateGatewayInfoToDBIntervalInSec = 60;
            clsMngStat_AppSettings.LogDetailsMode = "Full";
            clsMngStat_AppSettings.LogFileName = Path.Combine(Path.GetTempPath(), "DalraZoWebAppBL.Tests.log.txt");
            var log = new clsMngIns_Log();
            log.Init();
            _webDB = new clsMngIns_WebDB_WebAppBL(log, new clsHelperMngIng_MultiLanguage(SmtpListener.WriteLanguageFile(), "ENGLISH"));
        }

        [Fact]
        public void AFarmOfASubAccountIsReachedWithTheWeakerAccessTypeUntilTheSubAccountIsDetached()
        {
            var owner = _webDB.CreateWebUser("Owner", Guid.NewGuid().ToString("N") + "@farm.test", "Secret-1").FarmUser;
            var dealer = _webDB.CreateWebUser("Dealer", Guid.NewGuid().ToString("N") + "@farm.test", "Secret-2").FarmUser;
            _webDB.CreateAccount(owner.ID, "Farms", "pw");
            _webDB.CreateAccount(dealer.ID, "Customers", "pw");
            var farmsID = _webDB.GetUserAccounts(owner.ID, true).Single().AccountID;
            var customersID = _webDB.GetUserAccounts(dealer.ID, true).Single().AccountID;
            var code = "GW" + Guid.NewGuid().ToString("N").Substring(0, 12);
            _webDB.RegisterCombox(owner, "factory", code, "5.1");
            var farm = _webDB.GetAdminFarms(new clsAdminFarms_Filter { Guid = code }, 1, 10, "GatewayCode", "ASC");
            Assert.Equal(1, farm.TotalRows);
            Assert.True(_webDB.RegisterGatewayToWeb(farm.lstFarms.Single().ID, owner.UserToken, new List<int> { farmsID }).isValid);

            Assert.Empty(_webDB.AttachAccountToSubAccount(customersID, farmsID, (int)eAccessType.ReadOnly));
            Assert.NotEmpty(_webDB.AttachAccountToSubAccount(farmsID, customersID, (int)eAccessType.Admin));

            Assert.Equal(eAccessType.ReadOnly, _webDB.GetFarmAccessType(dealer.ID, code));
            Assert.Equal(eAccessType.Admin, _webDB.GetFarmAccessType(owner.ID, code));
            Assert.Equal(farmsID, _webDB.GetUserAccountsHierarchy(dealer.ID, true).Single().LstSubAccounts.Single().AccountID);
            _webDB.DeAttachAccountFromSubAccount(customersID, farmsID);
            Assert.Equal(eAccessType.NotAuthorized, _webDB.GetFarmAccessType(dealer.ID, code));
        }

        [Fact]
        public void AnAccountNeedsANameAndAPassword()
        {
            var owner = _webDB.CreateWebUser("Owner", Guid.NewGuid().ToString("N") + "@farm.test", "Secret-1").FarmUser;

            Assert.Equal(new[] { "AccountName" }, _webDB.CreateAccount(owner.ID, "", "pw").Keys);
            Assert.Equal(new[] { "Password" }, _webDB.CreateAccount(owner.ID, "Farms", "").Keys);
            Assert.Empty(_webDB.GetUserAccounts(owner.ID, true));
        }
    }
}
