using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.Admin.Farms;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Enums;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.WebAppBL;
using DalraZo.WebAppBL.GatewaysRequests;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hosting;
using Microsoft.AspNet.SignalR.Hubs;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    /// <summary>The central web site's gateways: registration, licences, the hub's routing and blocked farms, on the PostgreSQL stand-in.</summary>
    [Collection("PostgreSQL")]
    public class GatewaysTests
    {
        private readonly clsMngIns_WebDB_WebAppBL _webDB;
        private readonly clsMngIns_GatewaysRequests_Web_WebAppBL _web;

        public GatewaysTests(PostgreSqlFixture prmDb)
        {
            // As clsGlobals.InitWebMode of the web site sets them from its Web.config.
            clsMngStat_AppSettings.ConnectionString = prmDb.ConnectionString;
            clsMngStat_AppSettings.IsCentralWeb = true;
            clsMngStat_AppSettings.UpdateGatewayInfoToDBIntervalInSec = 60;
            clsMngStat_AppSettings.MaxWaitForGatewayReponseInSeconds = 2;
            clsMngStat_AppSettings.ThreadSleepMilliseconds = 10;
            clsMngStat_AppSettings.LogDetailsMode = "Full";
            clsMngStat_AppSettings.LogFileName = Path.Combine(Path.GetTempPath(), "DalraZoWebAppBL.Tests.log.txt");
            var languages = new clsHelperMngIng_MultiLanguage(SmtpListener.WriteLanguageFile(), "ENGLISH");
            var log = new clsMngIns_Log();
            log.Init();
            _webDB = new clsMngIns_WebDB_WebAppBL(log, languages);
            _web = new clsMngIns_GatewaysRequests_Web_WebAppBL();
            clsMngIns_GatewaysRequests_Web.Instace = _web;
            _web.Init(log, languages, new clsManager_ScheduledTasks(3600, log), _webDB);
        }

        private static string newCode()
        {
            return "GW" + Guid.NewGuid().ToString("N").Substring(0, 12);
        }

        /// <summary>The hub as SignalR calls it for a gateway of that code on that connection.</summary>
        internal static clsGatewaysRequestsHub hubOf(string prmGatewayCode, string prmConnectionId)
        {
            return new clsGatewaysRequestsHub
            {
                Context = new HubCallerContext(new GatewayRequest(prmGatewayCode), prmConnectionId),
            };
        }

        [Fact]
        public void AFactoryRegisteredGatewayIsActivatedIntoAnAccountAndItsUserReachesIt()
        {
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            var user = _webDB.CreateWebUser("Dana", email, "Secret-1").FarmUser;
            Assert.Empty(_webDB.CreateAccount(user.ID, "Dana's farms", "pw"));
            var accountID = _webDB.GetUserAccounts(user.ID, true).Single().AccountID;
            var code = newCode();

            Assert.True(_webDB.RegisterCombox(user, "factory", code, "5.1"));
            Assert.False(_webDB.RegisterCombox(user, "factory", code, "5.1"));
            hubOf(code, "c-" + code).OnConnected().Wait();
            var saved = _web.SaveGatewayInfo(new clsGatewayInfo { GatewayName = code, GatewayAliasName = "North " + code }, null, user.ID, new List<int> { accountID });
            Assert.True(saved.isValid);
            Assert.True(_webDB.RegisterGatewayToWeb(saved.objID, user.UserToken, new List<int> { accountID }).isValid);

            clsGatewayConnections gatewayObj;
            Assert.True(_webDB.TryGetGatewayConnectionObj(code, out gatewayObj));
            Assert.True(gatewayObj.IsConnected);
            var login = _web.Login(email, "Secret-1", "ENGLISH");
            Assert.Equal(eCheckLoginResultCode.Success, login.ResultCode);
            Assert.Equal(code, login.FarmConnectionInfo.GatewayName);
            Assert.Equal(DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Admin, _webDB.GetFarmAccessType(user.ID, code));
        }

        [Fact]
        public void ARegisteredGatewayGetsALicenceThatHoldsForItsMacAddressesOnly()
        {
            var code = newCode();
            var unregistered = new Dictionary<eLicenseParams, object> { { eLicenseParams.GatewayCode, newCode() }, { eLicenseParams.MacAddress, "AA" } };
            Assert.Null(_web.ActivateGatewayLicense(unregistered));
            _webDB.RegisterCombox(new clsFarmUser { ID = 1 }, "factory", code, "5.1");

            var licence = _web.ActivateGatewayLicense(new Dictionary<eLicenseParams, object> { { eLicenseParams.GatewayCode, code }, { eLicenseParams.MacAddress, "AA,BB" } });

            Assert.Equal(DateTime.Today.AddMonths(6), licence.ExpirationDT);
            var check = _web.CheckActiveGatewayLicense(new Dictionary<eLicenseParams, object> { { eLicenseParams.GatewayCode, code }, { eLicenseParams.MacAddress, "CC,BB" } });
            Assert.Equal(licence.LicenseKey, check.LicenseKey);
            Assert.Null(_web.CheckActiveGatewayLicense(new Dictionary<eLicenseParams, object> { { eLicenseParams.GatewayCode, code }, { eLicenseParams.MacAddress, "CC" } }));
            Assert.Equal(licence.LicenseKey, _web.ActivateGatewayLicense(new Dictionary<eLicenseParams, object> { { eLicenseParams.GatewayCode, code }, { eLicenseParams.MacAddress, "BB" } }).LicenseKey);
        }

        [Fact]
        public void TheHubRoutesARequestToTheGatewayAndItsResponseBack()
        {
            var code = newCode();
            hubOf(code, "c-" + code).OnConnected().Wait();
            clsGatewayConnections gatewayObj;
            Assert.True(_webDB.TryGetGatewayConnectionObj(code, out gatewayObj));

            var request = gatewayObj.CreateNewWebRequestObj("GetFarmInfo", code);
            dynamic gatewayClient = clsMngIns_GatewaysRequests_Web.Instace.GetConnectedGatewayClient(gatewayObj);
            gatewayClient.GetFarmInfo(request);
            Task.Run(() => hubOf(code, "c-" + code).SetGetFarmInfoReponse(new clsGatewayResponse<clsGatewayInfo>
            {
                GatewayRequestMetadata = request.GatewayRequestMetadata,
                ResultsObj = new clsGatewayInfo { GatewayName = code, GatewayAliasName = "South farm" },
            }));
            var response = _web.WaitForGatewayReponse<clsGatewayInfo>(gatewayObj, request.GatewayRequestMetadata.SpecificGatewayRequestID);

            Assert.Null(response.ErrorObj);
            Assert.Equal("South farm", response.ResultsObj.GatewayAliasName);
            Assert.Empty(gatewayObj.DicCurrGatewayRequests);

            var unanswered = gatewayObj.CreateNewWebRequestObj("GetFarmInfo", code);
            Assert.Equal(999, _web.WaitForGatewayReponse<clsGatewayInfo>(gatewayObj, unanswered.GatewayRequestMetadata.SpecificGatewayRequestID).ErrorObj.ErrorCode);
            Assert.Empty(gatewayObj.DicCurrGatewayRequests);
        }

        [Fact]
        public void AFarmThatTheAdminBlocksIsNotLetInUntilItIsUnblocked()
        {
            var code = newCode();
            _webDB.RegisterCombox(new clsFarmUser { ID = 1 }, "factory", code, "5.1");
            var changes = _webDB.GetBlockedFarms(code, "");
            changes.Columns.Add("ChangeType");
            changes.Rows.Add(null, code, "Blocked farm", "unpaid", DateTime.Now, "Add");

            _webDB.SaveBlockedFarms(changes);
            hubOf(code, "c1-" + code).OnConnected().Wait();

            clsGatewayConnections gatewayObj;
            Assert.False(_webDB.TryGetGatewayConnectionObj(code, out gatewayObj));
            var blocked = _webDB.GetBlockedFarms("", "Blocked farm");
            Assert.Contains(blocked.Rows.Cast<DataRow>(), row => row["GatewayCode"].ToString() == code);
            var adminFarms = _webDB.GetAdminFarms(new clsAdminFarms_Filter { Guid = code }, 1, 10, "GatewayCode", "ASC");
            Assert.Equal(1, adminFarms.TotalRows);
            Assert.Equal("5.1", adminFarms.lstFarms.Single().VersionNumber);

            var unblock = _webDB.GetBlockedFarms(code, "");
            unblock.Columns.Add("ChangeType");
            unblock.Rows[0]["ChangeType"] = "Delete";
            _webDB.SaveBlockedFarms(unblock);
            hubOf(code, "c2-" + code).OnConnected().Wait();
            Assert.True(_webDB.TryGetGatewayConnectionObj(code, out gatewayObj));
        }

        /// <summary>What SignalR hands the hub of a gateway's connection: its query string names the gateway.</summary>
        private class GatewayRequest : IRequest
        {
            private readonly NameValues _queryString;

            public GatewayRequest(string prmGatewayCode)
            {
                _queryString = new NameValues { { "GatewayName", prmGatewayCode }, { "GatewayAliasName", prmGatewayCode }, { "GatewayVersion", "5.1" }, { "GatewayType", "Family" } };
            }

            public Uri Url { get { return new Uri("http://127.0.0.1/signalr"); } }
            public string LocalPath { get { return "/signalr"; } }
            public INameValueCollection QueryString { get { return _queryString; } }
            public INameValueCollection Headers { get { return new NameValues(); } }
            public IDictionary<string, Cookie> Cookies { get { return new Dictionary<string, Cookie>(); } }
            public IPrincipal User { get { return null; } }
            public IDictionary<string, object> Environment { get { return new Dictionary<string, object>(); } }
            public Task<INameValueCollection> ReadForm() { return Task.FromResult<INameValueCollection>(new NameValues()); }
        }

        private class NameValues : Dictionary<string, string>, INameValueCollection
        {
            public new string this[string key] { get { string value; return TryGetValue(key, out value) ? value : null; } }
            public string Get(string key) { return this[key]; }
            public IEnumerable<string> GetValues(string key) { var value = this[key]; return value == null ? null : new[] { value }; }
        }
    }
}
