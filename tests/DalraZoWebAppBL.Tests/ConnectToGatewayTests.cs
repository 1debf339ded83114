using System;
using System.Collections.Generic;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.WebAppBL;
using DalraZo.WebAppBL.GatewaysRequests;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    /// <summary>The web site's AllServices.ConnectToGateway in web mode: its user reaches a registered, connected gateway.</summary>
    [Collection("PostgreSQL")]
    public class ConnectToGatewayTests
    {
        private readonly PostgreSqlFixture _db;

        public ConnectToGatewayTests(PostgreSqlFixture prmDb)
        {
            _db = prmDb;
        }

        [Fact]
        public void TheLoggedInUserConnectsToItsRegisteredConnectedGateway()
        {
            new GatewaysTests(_db); // sets the central site up as clsGlobals.InitWebMode does
            var web = (clsMngIns_GatewaysRequests_Web_WebAppBL)clsMngIns_GatewaysRequests_Web.Instace;
            var webDB = (clsMngIns_WebDB_WebAppBL)web.WebDBObj;
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            var user = webDB.CreateWebUser("Dana", email, "Secret-1").FarmUser;
            webDB.CreateAccount(user.ID, "Dana's farms", "pw");
            var accountID = webDB.GetUserAccounts(user.ID, true).Single().AccountID;
            var code = "GW" + Guid.NewGuid().ToString("N").Substring(0, 12);
            webDB.RegisterCombox(user, "factory", code, "5.1");
            GatewaysTests.hubOf(code, "c-" + code).OnConnected().Wait();
            var saved = web.SaveGatewayInfo(new clsGatewayInfo { GatewayName = code, GatewayAliasName = "North " + code }, null, user.ID, new List<int> { accountID });
            webDB.RegisterGatewayToWeb(saved.objID, user.UserToken, new List<int> { accountID });
            var currUser = web.Login(email, "Secret-1", "ENGLISH").FarmUser;

            var result = web.ConnectToGateway(currUser, code, "North " + code, "ENGLISH");

            Assert.Equal(eCheckLoginResultCode.Success, result.ResultCode);
            Assert.Equal(code, result.FarmConnectionInfo.GatewayName);
        }
    }
}
