/*
 * Implements the web database layer over SQL stored procedures for users and accounts, gateway
 * registration and status, event logs, blocked lists, alarm emails, licenses and LorviNor upgrade
 * files. Most user and account members forward to an internal clsMngIns_Users instance that the
 * constructor builds from application settings. Many other members open a short-lived ADO helper
 * against the configured connection string and map the tables it returns. Gateway status reaches
 * the database by two paths: a gateway not yet in dicExistingGateways is written at once, and
 * later reports for it are merged by name into dicGatewayInfoUpdates, which a repeating timer
 * flushes under a shared lock. InitAvailableLorviNors rebuilds the upgrade set and swaps it into
 * the static DicAvailableLorviNors, which the two LorviNor lookup methods then read.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Timers;
using System.Xml.Linq;
using DalraZo.Components.UIComponents.Masters.BaseClasses;
using DalraZo.Components.UIComponents.Masters.BaseClasses.Factories;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Contract.Enums;
using DalraZo.Contract.ProjContract.Farm;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.Core.Admin.Farms;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Core.Services;
using DalraZo.Helpers;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.Reflactions;
using DalraZo.Helpers.Security;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using DalraZo.WebAppBL.VelvonoUsers.ManageUsers;
using UnitConverter.Contract;
using clsHelper_Reflection = DalraZo.WebAppBL.VelvonoUsers.ManageUsers.clsHelper_Reflection;

namespace DalraZo.WebAppBL
{
    /// <summary>
    /// Overrides on the clsMngIns_WebDB base either forward to usersManagerObj or call stored
    /// procedures directly. Instance state lives as long as the instance: the two gateway
    /// dictionaries, the timer and the in-process flag. Callers read and write that state, and so
    /// does the timer's thread-pool thread.
    /// </summary>
    public class clsMngIns_WebDB_WebAppBL : clsMngIns_WebDB
    {
        /// <summary>
        /// Repeating timer that drives TimerUpdateGatewayInfo_Elapsed. The constructor creates and
        /// starts it, so flushing begins as soon as the instance exists and runs on thread-pool
        /// threads.
        /// </summary>
        private Timer timerUpdateGatewayInfo { get; set; }

        /// <summary>
        /// Comes from the constructor's optional argument, so it is null when none is passed. The
        /// timer flush writes a count line to it, and SaveGatewaysAlarmsEmailSendResult logs
        /// failures to it.
        /// </summary>
        private clsMngIns_Log logManagerObj;

        /// <summary>
        /// Users manager that most account, user and gateway-connection members forward to. It is
        /// built once in the constructor from the mail and connection settings.
        /// </summary>
        private clsMngIns_Users usersManagerObj;

        /// <summary>
        /// Set while a flush runs, so a tick that fires before the previous one returns exits at
        /// once instead of waiting on the lock. A finally block resets it, so a failed flush does
        /// not stop later ticks.
        /// </summary>
        private bool isUpdateGatewayInfoInProcess = false;

        /// <summary>
        /// Snapshot of one gateway's latest reported state, waiting for the timer to write it. It
        /// holds the gateway info object plus the counts UpdateGatewayInfo computed when it queued
        /// the entry.
        /// </summary>
        public class clsGatewayInfoForUpdate
        {
            public clsGatewayInfo GatewayInfo { get; set; }
            public int HousesCount { get; set; }
            public bool IsConnected { get; set; }
            public int ConnectedUsersCount { get; set; }
            public bool HasTouch { get; set; }
        }

        /// <summary>
        /// Pending status writes keyed by gateway name. UpdateGatewayInfo overwrites the entry for
        /// a name rather than adding another, so when several reports arrive between ticks only the
        /// last is written. The timer empties the dictionary after a complete pass.
        /// </summary>
        public ConcurrentDictionary<string, clsGatewayInfoForUpdate> dicGatewayInfoUpdates { get; set; }

        /// <summary>
        /// Gateway codes already known to exist in the database, used as a set in which each value
        /// equals its key. The constructor seeds it from tb_RegisteredGateways, and
        /// UpdateGatewayInfo adds a name the first time it writes that gateway directly.
        /// </summary>
        public ConcurrentDictionary<string, string> dicExistingGateways { get; set; }

        /// <summary>
        /// Forwards to the users manager, which tracks whether its bulk account load has finished.
        /// </summary>
        public override bool IsLoadAllUserAccountsComplete
        {
            get
            {
                return usersManagerObj.IsLoadAllUserAccountsComplete;
            }
        }

        /// <summary>
        /// The timer flush and the queueing branch of UpdateGatewayInfo share this lock. Without
        /// it, an update could land between the write loop and the Clear call and then be dropped
        /// without ever being written.
        /// </summary>
        object locker_UpdateGateways = new object();

        /// <summary>
        /// Builds the instance in a fixed order: the gateway dictionaries, the read that seeds
        /// existing gateways, the users manager, and the timer last. A tick can therefore only run
        /// once every field it uses is set. If the seed read fails, the exception leaves the
        /// constructor before any timer exists. Both arguments are optional and go to the users
        /// manager as given, nulls included.
        /// </summary>
        public clsMngIns_WebDB_WebAppBL(clsMngIns_Log prmLogManagerObj = null, clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj = null)
        {
            dicGatewayInfoUpdates = new ConcurrentDictionary<string, clsGatewayInfoForUpdate>();
            dicExistingGateways = new ConcurrentDictionary<string, string>();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var dtExistingGateways = adoContext.FillDataTable("select GatewayCode from [VelvonoWeb].[tb_RegisteredGateways]");

                foreach (DataRow row in dtExistingGateways.Rows)
                {
                    // Each value passes through ChkNullStr before it becomes a key. TryAdd ignores
                    // a code that is already present, so repeated rows do not throw.
                    dicExistingGateways.TryAdd(clsHelperMngStat_Convert.ChkNullStr(row["GatewayCode"]), clsHelperMngStat_Convert.ChkNullStr(row["GatewayCode"]));
                }
            }



            // The connection string, mail server settings and credentials are copied from the
            // static application settings into the object the users manager is built from.
            var objUserManagementSettings = new clsUserManagementSettings
            {
                ConnectionString = clsMngStat_AppSettings.ConnectionString,
                SystemFromEmailAddress = clsMngStat_AppSettings.SystemFromEmailAddress,
                SmtpServerName = clsMngStat_AppSettings.SmtpServerName,
                SmtpPort = clsMngStat_AppSettings.SmtpPort,
                EnableSSL = clsMngStat_AppSettings.EnableSSL,
                CredentialUserName = clsMngStat_AppSettings.CredentialUserName,
                CredentialPassword = clsMngStat_AppSettings.CredentialPassword,
                AdminBCC = clsMngStat_AppSettings.AdminBCC
            };

            logManagerObj = prmLogManagerObj;

            usersManagerObj = new clsMngIns_Users(objUserManagementSettings, prmLogManagerObj, prmMultiLanguageManagerObj);

            timerUpdateGatewayInfo = new Timer();
            timerUpdateGatewayInfo.Elapsed += TimerUpdateGatewayInfo_Elapsed;
            // Interval is in milliseconds, so the seconds setting is multiplied by 1000: a setting
            // of 30 gives 30000 ms. The timer rejects a non-positive interval, so a setting of
            // zero or less makes this assignment throw.
            timerUpdateGatewayInfo.Interval = (clsMngStat_AppSettings.UpdateGatewayInfoToDBIntervalInSec * 1000);

            // Started with the default AutoReset, so the handler fires at the set interval again
            // and again for the life of the instance.
            timerUpdateGatewayInfo.Start();

        }

        /// <summary>
        /// Writes every queued gateway snapshot through the UpdateGatewayInfo procedure, one call
        /// per gateway over a single connection, and then empties the queue. If a procedure call
        /// throws, Clear is skipped and all entries stay queued, including those already written.
        /// The next tick writes them again with whatever newer data has been merged in since.
        /// </summary>
        void TimerUpdateGatewayInfo_Elapsed(object sender, ElapsedEventArgs e)
        {
            // An idle tick with nothing queued returns before opening a connection, and so does a
            // tick that finds a flush still running.
            if (isUpdateGatewayInfoInProcess || dicGatewayInfoUpdates.Count == 0)
                return;

            isUpdateGatewayInfoInProcess = true;

            try
            {
            // Holding the lock for the whole pass keeps the queueing branch of UpdateGatewayInfo
            // waiting until Clear has run. A report that arrives mid-flush is therefore added
            // after the clear and is not wiped by it.
            lock (locker_UpdateGateways)
            {
                logManagerObj.AddInfoMessageToLog(string.Format("Write Gateway Updates - Updated Gateways: {0}", dicGatewayInfoUpdates.Count));

                // A single parameter dictionary is reused. It is cleared at the top of each
                // iteration so that Add does not throw on keys left from the previous gateway.
                var lst = new Dictionary<string, object>();
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    foreach (var currInfo in dicGatewayInfoUpdates.Values)
                    {
                        lst.Clear();

                        // The gateway name is sent as the gateway code, the same as in the direct
                        // write in UpdateGatewayInfo. Enum values are sent as their integers.
                        lst.Add("@GatewayCode", currInfo.GatewayInfo.GatewayName);
                        lst.Add("@GatewayAliasName", currInfo.GatewayInfo.GatewayAliasName);
                        // Here a null or whitespace region code is sent as an empty string. The
                        // first-sighting write in UpdateGatewayInfo passes the region code as it
                        // is.
                        lst.Add("@RegionCode", !string.IsNullOrWhiteSpace(currInfo.GatewayInfo.RegionCode) ? currInfo.GatewayInfo.RegionCode : "");
                        lst.Add("@RegionUrl", currInfo.GatewayInfo.RegionUrl);
                        lst.Add("@GatewayType", (int)currInfo.GatewayInfo.GatewayType);
                        lst.Add("@IsConnectedToWeb", currInfo.IsConnected);
                        lst.Add("@IsScanningFarmHouses", currInfo.GatewayInfo.IsScanning);
                        lst.Add("@VersionNumber", currInfo.GatewayInfo.UPDVersion);
                        lst.Add("@RnblVersion", currInfo.GatewayInfo.RNBLVersion);
                        lst.Add("@HousesCount", currInfo.HousesCount);
                        lst.Add("@ConnectedUsersCount", currInfo.ConnectedUsersCount);
                        lst.Add("@ConnectedFromCountry", currInfo.GatewayInfo.ConnectedFromCountry);
                        lst.Add("@TeamViewerID", currInfo.GatewayInfo.TeamViewerID);
                        lst.Add("@IsHasTouch", currInfo.HasTouch);
                        lst.Add("@DealerID", (int)currInfo.GatewayInfo.Dealer);
                        lst.Add("@ContactPhoneNumber", currInfo.GatewayInfo.ContactPhoneNumber);
                        lst.Add("@ContactEmailAddress", currInfo.GatewayInfo.ContactEmailAddress);
                        lst.Add("@ContactAddress", currInfo.GatewayInfo.ContactAddress);

                        // Each gateway gets its own procedure call on the same connection, and no
                        // transaction is opened here. Gateways written before a failing call
                        // therefore stay written.
                        adoContext.ExecuteSp("VelvonoWeb.UpdateGatewayInfo", lst);
                    }
                }

                // Runs only after every write has succeeded; an exception skips this line and
                // keeps the whole queue.
                dicGatewayInfoUpdates.Clear();
            }
            }
            finally
            {
            // Runs in finally, so an exception during the flush cannot leave every later tick
            // skipped.
            isUpdateGatewayInfoInProcess = false;
            }
        }


        #region Users & Admin Implmentation

        public override tb_Accounts GetAccountDetails(int prmUserID, int prmAccountID)
        {
            return usersManagerObj.GetAccountDetails(prmUserID, prmAccountID);
        }

        public override List<clsValidationNotification> SaveAccountDetails(int prmUserID, tb_Accounts prmAccountObj)
        {
            return usersManagerObj.SaveAccountDetails(prmUserID, prmAccountObj);
        }


        public override void SavePendingInvitations(List<tb_PendingInvitations> prmLstPendingInvitations, int prmSessionUserID)
        {
            usersManagerObj.SavePendingInvitations(prmLstPendingInvitations, prmSessionUserID);
        }

        public override List<tb_PendingInvitations> GetUserPendingInvitations(string prmUserEmail)
        {
            return usersManagerObj.GetUserPendingInvitations(prmUserEmail);
        }
        public override Users GetUserByEmail(string prmUserEmail)
        {
            return usersManagerObj.GetUserByEmail(prmUserEmail);
        }

        /// <summary>
        /// Returns true only when a user with this email exists and has a native app last-login
        /// time recorded. An unknown email gives false rather than an exception. CheckLogin passes
        /// its native-app flag to the last-login procedure.
        /// </summary>
        public override bool IsNativeAppUser(string prmUserEmail)
        {
            bool isNativeAppUser = false;

            var userObj = usersManagerObj.GetUserByEmail(prmUserEmail);

            if (userObj != null)
            {
                if (userObj.NativeAppLastLoginDT.HasValue)
                {
                    isNativeAppUser = true;
                }
            }

            return isNativeAppUser;
        }
        public override List<tbPrm_AccessTypes> GetAccessTypes()
        {
            return usersManagerObj.GetAccessTypes();
        }

        /// <summary>
        /// GetAccountDetails acts as a gate: when it returns null for this user and account, the
        /// method returns an empty list and never queries the active users.
        /// </summary>
        public override List<clsAccountActiveUser> GetAccountActiveUsers(int prmUserID, int prmAccountID)
        {
            List<clsAccountActiveUser> lstAccountActiveUsers = new List<clsAccountActiveUser>();

            if (usersManagerObj.GetAccountDetails(prmUserID, prmAccountID) != null)
            {

                lstAccountActiveUsers = usersManagerObj.GetAccountActiveUsers(prmAccountID);
            }

            return lstAccountActiveUsers;
        }


        public override List<clsValidationNotification> SaveAccountActiveUsers(List<clsAccountActiveUser> prmLstAccountUsers, int prmAccountID, int prmSessionUserID)
        {
            return usersManagerObj.SaveAccountActiveUsers(prmLstAccountUsers, prmAccountID, prmSessionUserID);
        }

        public override List<clsValidationNotification> UpdateSubAccountsAccessType(int prmAccountID, List<tb_Accounts> prmLstSubAccounts)
        {
            return usersManagerObj.UpdateSubAccountsAccessType(prmAccountID, prmLstSubAccounts);
        }

        public override List<clsAccountActiveUser> GetAccountRemovedUsers(int prmAccountID)
        {
            return usersManagerObj.GetAccountRemovedUsers(prmAccountID);
        }

        public override List<clsAccountInvitedUser> GetAccountInvitedUsers(int prmAccountID)
        {
            return usersManagerObj.GetAccountInvitedUsers(prmAccountID);
        }

        public override List<clsValidationNotification> SaveAccountInvitedUsers(List<clsAccountInvitedUser> prmLstAccountUsers, int prmAccountID, int prmInviterUserID)
        {
            return usersManagerObj.SaveAccountInvitedUsers(prmLstAccountUsers, prmAccountID, prmInviterUserID);
        }
        public override List<tb_Accounts> GetAccountAdminSubAccounts(int prmUserID, int prmAccountID)
        {
            return usersManagerObj.GetAccountAdminSubAccounts(prmUserID, prmAccountID);
        }

        public override List<tb_Accounts> GetAccountSubAccounts(int prmUserID, int prmAccountID)
        {
            return usersManagerObj.GetAccountSubAccounts(prmUserID, prmAccountID);
        }
        public override List<clsValidationNotification> DeAttachAccountFromSubAccount(int prmAccountID, int prmSubAccountID)
        {
            return usersManagerObj.DeAttachAccountFromSubAccount(prmAccountID, prmSubAccountID);
        }

        public override List<clsValidationNotification> DeAttachUserFromAccount(int prmUserID, int prmAccountID, int prmSessionUserID)
        {
            return usersManagerObj.DeAttachUserFromAccount(prmUserID, prmAccountID, prmSessionUserID);
        }

        public override List<clsValidationNotification> AttachUserToAccount(int prmUserID, int prmAccountID, int prmAccessTypeID, int prmSessionUserID)
        {
            return usersManagerObj.AttachUserToAccount(prmUserID, prmAccountID, prmAccessTypeID, prmSessionUserID);
        }

        public override List<clsValidationNotification> AttachAccountToSubAccount(int prmAccountID, int prmSubAccountID, int prmAccessTypeID)
        {
            return usersManagerObj.AttachAccountToSubAccount(prmAccountID, prmSubAccountID, prmAccessTypeID);

        }



        /// <summary>
        /// Builds an admin view of one live gateway from its in-memory connection object. It takes
        /// the farm houses from the unified dashboard conversion, all accounts linked to the
        /// gateway, and the distinct farm users of its online connections. If the gateway has no
        /// connection object, or parts of that object are null, the matching fields keep the values
        /// the new response object starts with.
        /// </summary>
        public override clsResponseAdminFarmDetails GetAdminFarmDetails(string prmGatewayName)
        {
            var retObj = new clsResponseAdminFarmDetails();

            clsGatewayConnections gwyObj;

            // The lookup goes through the request singleton's WebDBObj. The null check also covers
            // a lookup that succeeds but returns a null entry.
            if ((clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(prmGatewayName, out gwyObj) && gwyObj != null))
            {
                if (gwyObj.CommandHelpers != null)
                {
                    if (gwyObj.SiteControllersInfo != null)
                    {
                        // ConvertUnifiedDashboard takes the site controllers info and the
                        // singleton's current user; only the FarmHouses of its result are kept.
                        var unifiedData =
                            gwyObj.CommandHelpers.ConvertUnifiedDashboard(
                                gwyObj.SiteControllersInfo, clsMngIns_GatewaysRequests_Web.Instace.CurrUser);

                        retObj.FarmHouses = unifiedData.FarmHouses;
                    }

                    retObj.LstAccounts = usersManagerObj.GetAllGatewayAccounts(prmGatewayName);
                }

                if (gwyObj.CommandHelpers != null && gwyObj.CommandHelpers.DicOnlineUserConnections_Gateway != null)
                {
                    // Each online connection carries a FarmUser. Distinct removes repeats under
                    // clsFarmUser's equality, so a user with several connections can appear once.
                    retObj.ConnectedUsers =
                        gwyObj.CommandHelpers.DicOnlineUserConnections_Gateway.Values.Select(e => e.FarmUser).Distinct().ToList();
                }

            }

            return retObj;
        }

        /// <summary>
        /// Runs the paged GetAdminFarms procedure, passing paging, sorting and every filter field
        /// as given. The total row count is read from the first cell of the first table. The page
        /// rows come from the second table, and each row is copied by property name into a
        /// clsAdminFarmExtend.
        /// </summary>
        public override clsResponseAdminFarm GetAdminFarms(clsAdminFarms_Filter prmFilter,
            int prmPageNumber, int prmPageSize, string prmSortColumn, string prmSortDirection)
        {
            var retObj = new clsResponseAdminFarm();

            var lstParams = new Dictionary<string, object>();

            lstParams.Add("prmPageNumber", prmPageNumber);
            lstParams.Add("prmPageSize", prmPageSize);
            lstParams.Add("prmSortDirection", prmSortDirection);
            lstParams.Add("prmSortColumn", prmSortColumn);
            lstParams.Add("prmAccountName", prmFilter.AccountName);
            lstParams.Add("prmAliasName", prmFilter.AliasName);
            lstParams.Add("prmGuid", prmFilter.Guid);
            lstParams.Add("prmLastConnection_From", prmFilter.LastConnection_From);
            lstParams.Add("prmLastConnection_To", prmFilter.LastConnection_To);
            lstParams.Add("prmLastDisconnect_From", prmFilter.LastDisconnect_From);
            lstParams.Add("prmLastDisconnect_To", prmFilter.LastDisconnect_To);
            lstParams.Add("prmLastRegistration_From", prmFilter.LastRegistration_From);
            lstParams.Add("prmLastRegistration_To", prmFilter.LastRegistration_To);
            lstParams.Add("prmUsername", prmFilter.Username);
            lstParams.Add("prmVersionNumber", prmFilter.VersionNumber);
            lstParams.Add("prmIsConnectedToWeb", prmFilter.IsConnected);

            // A user ID of zero or less is sent as null rather than as its value.
            if (prmFilter.UserID > 0)
            {
                lstParams.Add("prmUserID", prmFilter.UserID);
            }
            else
            {
                lstParams.Add("prmUserID", null);
            }


            DataSet dsResult;

            using (var adoContext = clsGlobals.CreateADOContext())
            {
                dsResult = adoContext.ExecuteSpDataSet("VelvonoWeb.GetAdminFarms", lstParams);
            }

            // Results are read only when the DataSet has at least one table. The total is parsed
            // from the cell's text with Convert.ToInt32, so a non-numeric value throws.
            if (dsResult != null && dsResult.Tables.Count > 0)
            {
                retObj.TotalRows = Convert.ToInt32(dsResult.Tables[0].Rows[0][0].ToString());

                foreach (DataRow dr in dsResult.Tables[1].Rows)
                {
                    var currFarm = clsHelper_Reflection.CopyPropertiesFromDataRow<clsAdminFarmExtend>(dr);
                    retObj.lstFarms.Add(currFarm);
                }
            }

            return retObj;
        }

        /// <summary>
        /// Authenticates through the users manager. On success it records the login, optionally
        /// logs the analytics ID, and builds the session clsFarmUser from the user record and the
        /// first row of the user settings procedure. ResultCode starts as CheckFailed and becomes
        /// Success only at the very end, so bad credentials return a result with no FarmUser. Each
        /// successful call creates a fresh UserToken GUID and sets LastLoginDT to the current local
        /// time.
        /// </summary>
        public override clsCheckLoginResult CheckLogin(string prmUserName, string prmPassword, string prmAnalyticsID = null, bool prmIsNativeAppLogin = false)
        {
            clsCheckLoginResult result = new clsCheckLoginResult();

            result.ResultCode = eCheckLoginResultCode.CheckFailed;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lst = new Dictionary<string, object>()
                {
                    {"@Username",prmUserName},
                    {"@Password",prmPassword}
                };

                // Login decides the outcome: a null UserObj means the credentials did not match,
                // and everything below is skipped.
                var loginObj = usersManagerObj.Login(prmUserName, prmPassword);

                if (loginObj.UserObj != null)
                {

                    lst = new Dictionary<string, object>()
                    {
                        {"@prmUserID",loginObj.UserObj.ID},
                        {"@IsNativeAppLogin",prmIsNativeAppLogin}
                    };

                    // The native-app flag goes to the last-login procedure together with the user
                    // ID. IsNativeAppUser later reads NativeAppLastLoginDT from the user record.
                    adoContext.ExecuteSp("[WebSecurity].[UpdateUserLastLogin]", lst);

                    #region Analytics
                    if (!string.IsNullOrWhiteSpace(prmAnalyticsID))
                    {
                        // Drops everything up to and including the first dot, twice: "a.b.c.d"
                        // becomes "b.c.d" and then "c.d". With no dot, IndexOf returns -1, so
                        // Substring(0) leaves the string unchanged. An ID with one dot keeps only
                        // the text after that dot.
                        for (int i = 0; i < 2; i++)
                        {
                            prmAnalyticsID = prmAnalyticsID.Substring(prmAnalyticsID.IndexOf('.') + 1);
                        }

                        lst = new Dictionary<string, object>()
                    {
                        {"@UserID",loginObj.UserObj.ID},
                        {"@AnalyticsID",prmAnalyticsID},
                        {"@UserName",loginObj.UserObj.Email},
                        {"@DisplayName",loginObj.UserObj.FirstName + " " + loginObj.UserObj.LastName},
                    };

                        // Logs the trimmed analytics ID with the user's email and first-plus-last
                        // name; the returned table is not read.
                        adoContext.ExecuteSpDataTable("[VelvonoWeb].[AddAnalyticsUserLog]", lst);
                    }
                    #endregion

                    result.FarmUser = new clsFarmUser();
                    result.FarmUser.ID = loginObj.UserObj.ID;
                    result.FarmUser.UserName = loginObj.UserObj.Username;
                    result.FarmUser.DisplayName = loginObj.UserObj.DisplayName;
                    result.FarmUser.LstPendingInvitations = loginObj.LstPendingInvitations;

                    // A blank display name falls back to the username.
                    if (string.IsNullOrWhiteSpace(result.FarmUser.DisplayName))
                    {
                        result.FarmUser.DisplayName = loginObj.UserObj.Username;
                    }

                    // IsActive on the user record is a string. Only the exact value "1" sets the
                    // flag; any other value leaves it at its default.
                    if (loginObj.UserObj.IsActive == "1")
                    {
                        result.FarmUser.IsActive = true;
                    }
                    result.FarmUser.PhoneNumber = loginObj.UserObj.PhoneNumber;
                    result.FarmUser.EmailAddress = loginObj.UserObj.Email;
                    // Every user who logs in through this method is flagged as farm admin,
                    // whatever their account roles.
                    result.FarmUser.IsFarmAdmin = true;
                    result.FarmUser.LastLoginDT = DateTime.Now;
                    result.FarmUser.UserToken = Guid.NewGuid().ToString();

                    lst = new Dictionary<string, object>()
                {
                    {"@UserID",loginObj.UserObj.ID}
                };

                    // Only the first row of the first table is used, and each setting is read only
                    // when its column exists. A procedure that returns fewer columns leaves those
                    // settings at their defaults.
                    var dsUserSettings = adoContext.ExecuteSpDataSet("[AP_GetUserSettings]", lst);

                    if (dsUserSettings != null && dsUserSettings.Tables.Count > 0)
                    {
                        DataTable dt = dsUserSettings.Tables[0];
                        if (dt != null && dt.Rows.Count > 0)
                        {
                            DataRow row = dt.Rows[0];
                            if (dt.Columns.Contains("Language"))
                            {
                                result.FarmUser.Language = clsHelperMngStat_Convert.ChkNullStr(row["Language"]);
                            }
                            if (dt.Columns.Contains("IsFeedStandByActive"))
                            {
                                // An empty IsFeedStandByActive cell is read as true, and a
                                // non-empty one goes through ChkNullBool. The default block below
                                // turns the flag off in either case.
                                if (string.IsNullOrWhiteSpace(row["IsFeedStandByActive"].ToString()))
                                    result.FarmUser.IsFeedStandByActive = true;
                                else
                                    result.FarmUser.IsFeedStandByActive = clsHelperMngStat_Convert.ChkNullBool(row["IsFeedStandByActive"]);
                            }
                            if (dt.Columns.Contains("FeedStandByIntervalInMinutes"))
                            {
                                result.FarmUser.FeedStandByIntervalInMinutes = clsHelperMngStat_Convert.ChkNullInt(row["FeedStandByIntervalInMinutes"]);
                            }



                            // Unit preferences come from the same settings row. UpdateUintsSigns
                            // is called later, once the defaults below have been applied.
                            result.FarmUser.UnitConverterSettings.SetUnits(row);

                        }
                    }

                    //Update user default values
                    if (result.FarmUser.FeedStandByIntervalInMinutes == 0)
                    {
                        // A stored interval of 0, or no settings row at all, becomes 5 minutes.
                        result.FarmUser.FeedStandByIntervalInMinutes = 5;
                    }
                    if (result.FarmUser.IsFeedStandByActive)
                    {
                        // Any true value is reset here, so every successful login ends with
                        // IsFeedStandByActive false, whatever the stored setting.
                        result.FarmUser.IsFeedStandByActive = false;
                    }

                    result.FarmUser.UpdateUintsSigns();
                    result.ResultCode = eCheckLoginResultCode.Success;
                }
            }

            return result;
        }

        public override eAccessType GetFarmAccessType(int prmUserID, string prmGatewayCode)
        {
            return usersManagerObj.GetFarmAccessType(prmUserID, prmGatewayCode);
        }

        public override List<tb_Accounts> GetUserAccountsHierarchy(int prmUserID, bool prmIsActive)
        {
            return usersManagerObj.GetUserAccountsHierarchy(prmUserID, prmIsActive);
        }

        /// <summary>
        /// Fetches all of the user's accounts and, when asked, keeps only those flagged IsAdmin.
        /// The filter runs in memory after the full fetch.
        /// </summary>
        public override List<tb_Accounts> GetUserAccounts(int prmUserID, bool prmIsOnlyAdminAccounts)
        {
            var userAccounts = usersManagerObj.GetUserAccounts(prmUserID);

            if (prmIsOnlyAdminAccounts)
            {
                userAccounts = userAccounts.Where(account => account.IsAdmin).ToList();
            }

            return userAccounts;
        }

        /// <summary>
        /// Filters the user's accounts in memory to those whose gateway list contains the given
        /// gateway ID. Accounts with a null gateway list are skipped rather than throwing.
        /// </summary>
        public override List<tb_Accounts> GetGatewayAccounts(int prmUserID, int prmGatewayID)
        {
            return usersManagerObj.GetUserAccounts(prmUserID).Where(account => account.LstGateways != null && account.LstGateways.Any(gateway => gateway.ID == prmGatewayID)).ToList();
        }

        /// <summary>
        /// Returns a map from field to message key. An empty map means the users manager ran and
        /// reported something other than AccountExists. Both fields are checked before any call, so
        /// a blank name and a blank password produce two entries and no database work.
        /// </summary>
        public override Dictionary<string, string> CreateAccount(int prmOwnerUserID, string prmAccountName, string prmAccountPassword)
        {
            var retObj = new Dictionary<string, string>();

            if (string.IsNullOrWhiteSpace(prmAccountName))
            {
                retObj.Add("AccountName", "AP_User_Accounts_Account_Name_Mandatory");
            }
            if (string.IsNullOrWhiteSpace(prmAccountPassword))
            {
                retObj.Add("Password", "AP_Login_Screen_Password_Mandatory");
            }


            if (retObj.Count == 0)
            {
                var response = usersManagerObj.CreateAccount(prmOwnerUserID, prmAccountName, prmAccountPassword);

                if (response.CreateAccountResponseType == eCreateAccountResponseType.AccountExists)
                {
                    retObj.Add("serverValidateError", "AP_User_Accounts_Account_Already_Exist_For_User");
                }
            }

            return retObj;
        }


        /// <summary>
        /// Removes the link between one gateway and one account. This is allowed only when the
        /// caller owns the account or the account's access type is OwnerAccount; otherwise a
        /// notification comes back and nothing changes. After the relation row is deleted, the
        /// gateway is also removed from the loaded account object returned as dataObj, so the
        /// caller gets the updated account without reloading it.
        /// </summary>
        public override clsHelper_ServiceSaveReponse DeAttachFarmFromAccount(int prmUserID, int prmGatewayID, int prmAccountID)
        {
            var retObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());

            var accountObj = usersManagerObj.GetAccountDetails(prmUserID, prmAccountID);

            if (accountObj != null && (accountObj.OwnerUserID == prmUserID || accountObj.AccessType == eAccessType.OwnerAccount))
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    DataTable dtRelations = null;

                    var tableName = "WebSecurity.tbRel_GatewaysAccounts";

                    dtRelations = adoContext.GetSelectCommand(string.Format(@"SELECT * FROM {0} WHERE GatewayID = {1} AND AccountID = {2}", tableName, prmGatewayID, prmAccountID));
                    dtRelations.TableName = tableName;

                    // Only the first matching row is deleted; if the same link is stored more than
                    // once, the other rows remain.
                    if (dtRelations != null && dtRelations.Rows.Count > 0)
                    {
                        dtRelations.Rows[0].Delete();
                        adoContext.UpdateDataTable(dtRelations);
                    }
                }

                // A gateway that is not in the account's list leaves the list unchanged.
                var currGatewayToRemove = accountObj.LstGateways.Where(gate => gate.ID == prmGatewayID).FirstOrDefault();

                if (currGatewayToRemove != null)
                {
                    accountObj.LstGateways.Remove(currGatewayToRemove);
                }

                retObj.dataObj = accountObj;
            }
            else
            {
                retObj.lstValidationNotifications.Add(new clsValidationNotification()
                {
                    FieldName = "AP_Web_Account_Not_Authorized_To_Remove_Farms"
                });
            }

            return retObj;
        }

        /// <summary>
        /// Replaces the set of accounts linked to a gateway. The activating user is read from the
        /// web cache by token, and in one UpdateDataTable call rows are added for newly listed
        /// accounts and deleted for accounts no longer listed. An unknown token or an empty account
        /// list returns a notification and changes nothing in the database. On success, objID holds
        /// the gateway ID and the shared user accounts cache is refreshed.
        /// </summary>
        public override clsHelper_ServiceSaveReponse RegisterGatewayToWeb(int prmGatewayID, string prmActivationUserToken, List<int> prmLstAccountIDs)
        {
            var retObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());

            //Get user
            var userObj = System.Web.HttpRuntime.Cache[prmActivationUserToken] as clsFarmUser;

            // A missing cache entry, or one that is not a clsFarmUser, becomes null through the as
            // cast and fails the activation.
            if (userObj == null)
            {
                retObj.lstValidationNotifications.Add(new clsValidationNotification()
                {
                    FieldName = "AP_Activation_Invalid_Activation_User_Token",
                });
            }
            else if (prmLstAccountIDs == null || prmLstAccountIDs.Count == 0)
            {
                retObj.lstValidationNotifications.Add(new clsValidationNotification()
                {
                    FieldName = "AP_Activation_No_Account_Assigned_To_Farm",
                });
            }
            else
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    DataTable dtRelations = null;

                    var tableName = "WebSecurity.tbRel_GatewaysAccounts";

                    dtRelations = adoContext.GetSelectCommand(string.Format(@"SELECT * FROM {0} WHERE GatewayID = {1}", tableName, prmGatewayID));
                    dtRelations.TableName = tableName;

                    // Indexes existing relation rows by account ID. When two rows exist for one
                    // account, only the first is tracked, and the other is neither kept nor
                    // deleted below.
                    Dictionary<int, DataRow> dicRelationRows = new Dictionary<int, DataRow>();

                    foreach (DataRow row in dtRelations.Rows)
                    {
                        int accountID = clsHelperMngStat_Convert.ChkNullInt(row["AccountID"]);
                        if (!dicRelationRows.ContainsKey(accountID))
                        {
                            dicRelationRows.Add(accountID, row);
                        }
                    }

                    bool pendingChanges = false;

                    // Example: with existing links to accounts 1 and 2 and a request for 2 and 3,
                    // a row is added for 3, account 2 is kept by dropping it from the dictionary,
                    // and account 1 stays there to be deleted. An ID listed twice with no existing
                    // row gets a new row each time, because added rows are not recorded in the
                    // dictionary.
                    foreach (int currAccountIDInRelationObj in prmLstAccountIDs)
                    {
                        if (!dicRelationRows.ContainsKey(currAccountIDInRelationObj))
                        {
                            DataRow newRow = dtRelations.NewRow();
                            newRow["AccountID"] = currAccountIDInRelationObj;
                            newRow["GatewayID"] = prmGatewayID;
                            newRow["CreatedUserID"] = userObj.ID;
                            newRow["CreatedDT"] = DateTime.Now;
                            dtRelations.Rows.Add(newRow);

                            pendingChanges = true;
                        }
                        else
                        {
                            dicRelationRows.Remove(currAccountIDInRelationObj);
                            // A kept account also counts as a change, so any non-empty request
                            // reaches UpdateDataTable.
                            pendingChanges = true;
                        }
                    }

                    // The entries still in the dictionary belong to accounts missing from the
                    // request. Delete marks their rows for removal in the same update.
                    foreach (DataRow rowToDelete in dicRelationRows.Values)
                    {
                        rowToDelete.Delete();
                    }

                    if (pendingChanges)
                    {
                        adoContext.UpdateDataTable(dtRelations);
                    }

                    retObj.objID = prmGatewayID;
                }

                // Called after the connection is disposed, so later account lookups through the
                // users manager see the new gateway links.
                RefreshAllUserAccountsCache();
            }
            return retObj;
        }


        /// <summary>
        /// Validates name, email and password into a map from field to message key, then creates
        /// the user through the users manager. It then logs the new user in with CheckLogin, using
        /// the email as the login name, and stores the resulting user in the session. On that path
        /// the returned object is the one from CheckLogin, so DicValidations is whatever that
        /// result carries, not this method's map.
        /// </summary>
        public override clsCheckLoginResult CreateWebUser(string prmUserName, string prmUserEmail, string prmPassword)
        {
            clsCheckLoginResult result = new clsCheckLoginResult();

            result.ResultCode = eCheckLoginResultCode.CheckFailed;
            result.DicValidations = new Dictionary<string, string>();

            if (string.IsNullOrWhiteSpace(prmUserName))
            {
                result.DicValidations.Add("UserName", "AP_Sign_Up_User_Name_Mandatory");
            }

            if (string.IsNullOrWhiteSpace(prmUserEmail))
            {
                result.DicValidations.Add("EmailAddress", "AP_Sign_Up_Email_Address_Mandatory");
            }
            else if (!Regex.IsMatch(prmUserEmail, @"\A(?:[a-z0-9!#$%&'*+/=?^_`{|}~-]+(?:\.[a-z0-9!#$%&'*+/=?^_`{|}~-]+)*@(?:[a-z0-9](?:[a-z0-9-]*[a-z0-9])?\.)+[a-z0-9](?:[a-z0-9-]*[a-z0-9])?)\Z", RegexOptions.IgnoreCase))
            {
                result.DicValidations.Add("EmailAddress", "AP_Sign_Up_Invalid_Email_Address");
            }


            if (string.IsNullOrWhiteSpace(prmPassword))
            {
                result.DicValidations.Add("Password", "AP_Login_Screen_Password_Mandatory");
            }



            // The users manager is called only when every field passed. A UserExists response
            // becomes a general serverValidateError entry rather than a field entry.
            if (result.DicValidations.Count == 0)
            {
                var response = usersManagerObj.CreateWebUser(prmUserName, prmUserEmail, prmPassword);

                if (response.CreateUserResponseType == eCreateUserResponseType.UserExists)
                {
                    result.DicValidations.Add("serverValidateError", "AP_Sign_Up_Email_Address_Already_Exists");
                }
                else
                {
                    //Like this user already logged in the website so we want that he'll stay logged in and have access to his account
                    result = CheckLogin(prmUserEmail, prmPassword);

                    clsFarmUser.SetUserSession(result.FarmUser);
                }
            }

            return result;
        }

        public override List<clsValidationNotification> ForgotPassword(string prmEmail, string prmResetPasswordURL)
        {
            return usersManagerObj.ForgotPassword(prmEmail, prmResetPasswordURL);
        }

        public override List<clsValidationNotification> ResetPassword(string prmNewPassword, string prmNewPasswordConfirm, string prmToken)
        {
            return usersManagerObj.ResetPassword(prmNewPassword, prmNewPasswordConfirm, prmToken);
        }

        /// <summary>
        /// Runs the paged GetLogEvents procedure. It starts from defaults of page 1, 50 rows,
        /// sorted by TimeStamp descending, with empty strings for every unset filter; an argument
        /// replaces its default only when it is positive or non-blank. Each returned row is
        /// enriched from the log action metadata for the requested language. The total comes from
        /// the first table and is parsed with TryParse, so a bad value leaves TotalRows unset.
        /// </summary>
        public override clsResponsePageData GetLogEvents(int prmPageNumber, int prmPageSize, string prmSortDirection,
                   string prmSortColumn,
            string prmGatewayName,
            DateTime? prmTimeStampFrom,
            DateTime? prmTimeStampTo,
            int prmEventID,
            int prmSubEventID,
            string prmUserName, string prmCommandID, string prmLanguageName)
        {
            var retObj = new clsResponsePageData()
            {
                PageDataTable = new DataTable()
            };

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var dicParams = new Dictionary<string, object>
            {
                {"@PageSize",50},
                {"@PageNumber",1},
                {"@SortDirection","DESC"},
                {"@SortColumn","TimeStamp"},
                {"@GatewayName",String.Empty},
                {"@TimeStampFrom",String.Empty},
                {"@TimeStampTo",String.Empty},
                {"@UserName",String.Empty},
                {"@CommandID",String.Empty},
                {"@LowLevelEventTypeIDs",String.Empty},
            };
                if (prmPageSize > 0)
                {
                    dicParams["@PageSize"] = prmPageSize;
                }
                if (prmPageNumber > 0)
                {
                    dicParams["@PageNumber"] = prmPageNumber;
                }
                if (!string.IsNullOrWhiteSpace(prmSortDirection))
                {
                    // The sort direction is upper-cased, so "asc" is sent as "ASC".
                    dicParams["@SortDirection"] = prmSortDirection.ToUpper();
                }
                if (!string.IsNullOrWhiteSpace(prmSortColumn))
                {
                    dicParams["@SortColumn"] = prmSortColumn;
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayName))
                {
                    dicParams["@GatewayName"] = prmGatewayName;
                }

                // Dates go out as DateTime values. When a date is absent, its parameter stays an
                // empty string rather than null.
                if (prmTimeStampFrom != null)
                {
                    dicParams["@TimeStampFrom"] = prmTimeStampFrom.Value;
                }

                if (prmTimeStampTo != null)
                {
                    dicParams["@TimeStampTo"] = prmTimeStampTo.Value;
                }

                if (!string.IsNullOrWhiteSpace(prmUserName))
                {
                    dicParams["@UserName"] = prmUserName;
                }
                if (!string.IsNullOrWhiteSpace(prmCommandID))
                {
                    dicParams["@CommandID"] = prmCommandID;
                }

                // Set on every call. The value is the DataTable the helper builds from the
                // sub-event and event IDs, passed in that order.
                dicParams["@LowLevelEventTypeIDs"] = clsMngStat_LogActions.GetLogActionIDsDataTable(prmSubEventID, prmEventID);

                var dsUserInfo = adoContext.ExecuteSpDataSet("[VelvonoWeb].[GetLogEvents]", dicParams);

                if (dsUserInfo != null)
                {
                    if (dsUserInfo.Tables.Count > 0 && dsUserInfo.Tables[0].Rows.Count > 0)
                    {
                        int intOut;

                        if (Int32.TryParse(dsUserInfo.Tables[0].Rows[0][0].ToString(), out intOut))
                        {
                            retObj.TotalRows = intOut;
                        }

                    }

                    if (dsUserInfo.Tables.Count > 1)
                    {
                        // The second table becomes the page itself rather than a copy of it.
                        retObj.PageDataTable = dsUserInfo.Tables[1];

                        // Clearing ReadOnly on every column lets the loop below write EventName
                        // even if the load marked the column read-only.
                        foreach (DataColumn col in retObj.PageDataTable.Columns)
                        {
                            col.ReadOnly = false;
                        }

                        retObj.PageDataTable.Columns.Add("EventType", typeof(string));
                        retObj.PageDataTable.Columns.Add("IsAdvanced", typeof(bool));


                        foreach (DataRow currDr in retObj.PageDataTable.Rows)
                        {
                            var actionObj = clsMngStat_LogActions.GetLogActionMetadata(prmLanguageName, currDr["LogActionTypeID"].ToString());

                            if (actionObj != null)
                            {
                                // The stored event name takes priority; the metadata's friendly
                                // name is used only when it is blank. Rows whose action type has
                                // no metadata keep blank EventType and IsAdvanced cells.
                                if (string.IsNullOrWhiteSpace(currDr["EventName"].ToString()))
                                {
                                    currDr["EventName"] = actionObj.FriendlyName;
                                }

                                if (actionObj.LogEventTypeMetadata != null)
                                {
                                    currDr["EventType"] = actionObj.LogEventTypeMetadata.EventTypeName;
                                }

                                currDr["IsAdvanced"] = actionObj.IsAdvanced;
                            }
                        }
                    }
                }
            }

            return retObj;
        }

        /// <summary>
        /// Builds a step-by-step trace of one request. The server's own log rows for the request ID
        /// are merged with the rows that the current user's connected gateway returns for the same
        /// ID, then sorted by StepNumber. Each row gets the milliseconds since the previous row and
        /// a friendly name. When the server has no rows, the gateway is never asked. When the user
        /// or gateway is not connected, only the server rows come back, together with a Message.
        /// </summary>
        public override clsResponseDataTable GetSpecificRequestEventLogs(string prmSpecificRequestID, string prmLanguageName)
        {
            var retObj = new clsResponseDataTable()
            {
                Data = new DataTable()
            };

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var dicParams = new Dictionary<string, object>
                {
                    {"@SignalR_Request_RequestID",prmSpecificRequestID},
                };

                retObj.Data = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetSpecificRequestEventLogs]", dicParams);
                // Everything below, including the gateway call, runs only when the server has at
                // least one log row for the request.
                if (retObj.Data != null && retObj.Data.Rows.Count > 0)
                {
                    DateTime currDateTimeParsed;

                    //Get Logs From Gateway
                    var gatewayConnectionObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;

                    // The connection object supplies the gateway name and creates the request; the
                    // dynamic client is what the request is sent on. Both belong to the current
                    // user's connected gateway.
                    if (gatewayConnectionObj != null)
                    {
                        dynamic currGatewayConnection = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient;
                        if (currGatewayConnection != null)
                        {
                            var reqParams = new clsGetSpecificRequestEventLogsParams()
                            {
                                SpecificRequestID = prmSpecificRequestID,
                                LanguageName = prmLanguageName,
                            };
                            var gatewayReq = gatewayConnectionObj.CreateNewWebRequestObj<clsGetSpecificRequestEventLogsParams>
                                ("GetSpecificRequestEventLogs", reqParams);

                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetSpecificRequestEventLogs -> Before call gateway method", eLogActionType.GetSpecificRequestEventLogs__BeforeCallGateway, gatewayReq);

                            currDateTimeParsed = DateTime.Now;

                            // The call goes through dynamic, so the method is bound at run time on
                            // the client object. The reply is then waited for separately, matched
                            // by request ID.
                            currGatewayConnection.GetSpecificRequestEventLogs(gatewayReq);

                            // The wait is matched on this specific request ID. A reply with null
                            // data or no rows counts as having no gateway logs.
                            var gatewayReponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsResponseDataTable>(gatewayConnectionObj, gatewayReq.GatewayRequestMetadata.SpecificGatewayRequestID);

                            if (gatewayReponse.ResultsObj != null && gatewayReponse.ResultsObj.Data != null && gatewayReponse.ResultsObj.Data.Rows.Count > 0)
                            {
                                // Despite its name, this list holds the columns present in both
                                // tables. Only those columns are copied into the merged rows, so
                                // columns that exist only on the gateway side are dropped.
                                var ignoreColunms = new List<string>();
                                foreach (DataColumn col in gatewayReponse.ResultsObj.Data.Columns)
                                {
                                    if (retObj.Data.Columns.Contains(col.ColumnName))
                                    {
                                        ignoreColunms.Add(col.ColumnName);
                                    }
                                }

                                // The column is added after the shared columns are chosen, so
                                // MachineDate is never copied from the gateway, and server rows
                                // keep it null.
                                retObj.Data.Columns.Add("MachineDate", typeof(DateTime));

                                foreach (DataRow currDr in gatewayReponse.ResultsObj.Data.Rows)
                                {
                                    var newDr = retObj.Data.NewRow();
                                    foreach (var s in ignoreColunms)
                                    {
                                        // A gateway null bound for a column that rejects nulls
                                        // becomes 0, so Rows.Add does not refuse the row.
                                        if (!retObj.Data.Columns[s].AllowDBNull && currDr[s] == DBNull.Value)
                                        {
                                            newDr[s] = 0;
                                        }
                                        else
                                        {
                                            newDr[s] = currDr[s];
                                        }
                                    }

                                    //Show Error Logs In Correct Timezone
                                    if (gatewayReponse.ResultsObj.Data.Columns.Contains("TimeStamp_OADate"))
                                    {
                                        // When the gateway sends the OLE Automation date column,
                                        // its double value is converted with FromOADate, and its
                                        // fractional part is the time of day, so a value ending in
                                        // .5 is noon. Otherwise TimeStamp is parsed.
                                        currDateTimeParsed = DateTime.FromOADate(Convert.ToDouble(currDr["TimeStamp_OADate"]));
                                    }
                                    else
                                    {
                                        currDateTimeParsed = Convert.ToDateTime(currDr["TimeStamp"]);
                                    }

                                    newDr["MachineDate"] = currDateTimeParsed;

                                    //Fix Farm Time
                                    if (retObj.Data.Columns.Contains("ServerGatewayTimeGapInMs") &&
                                        retObj.Data.Columns.Contains("ServerGatewayNetworkLatencyInMs"))
                                    {
                                        // The gap and latency are read from the new row, so they
                                        // are non-zero only when the gateway row supplied those
                                        // shared columns. A value that does not parse counts as 0.
                                        double timeGap;
                                        if (!double.TryParse(newDr["ServerGatewayTimeGapInMs"].ToString(), out timeGap))
                                        {
                                            timeGap = 0;
                                        }

                                        double networkLatency;
                                        if (!double.TryParse(newDr["ServerGatewayNetworkLatencyInMs"].ToString(),
                                            out networkLatency))
                                        {
                                            networkLatency = 0;
                                        }

                                        // Only the gap is added; the latency only decides whether
                                        // the adjustment happens. Example: a machine time of
                                        // 10:00:00.000 with a gap of 1500 gives TimeStamp
                                        // 10:00:01.500.
                                        if (timeGap != 0 || networkLatency != 0)
                                        {
                                            currDateTimeParsed = currDateTimeParsed.AddMilliseconds(timeGap);
                                            newDr["TimeStamp"] = currDateTimeParsed;
                                        }
                                    }

                                    retObj.Data.Rows.Add(newDr);
                                }

                            }
                            else
                            {
                                // A gateway reply with no rows leaves only the server rows and
                                // sets this message; those rows are still sorted and annotated
                                // below.
                                retObj.Message = string.Format("No logs are found for current request in gateway '{0}'",
                                                               gatewayConnectionObj.GatewayName);
                            }

                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetSpecificRequestEventLogs -> Complete Process", eLogActionType.GetSpecificRequestEventLogs__CompleteProcess, gatewayReponse);
                        }
                        else
                        {
                            retObj.Message = string.Format("Gateway '{0}' is not connected.", gatewayConnectionObj.GatewayName);
                        }
                    }
                    else
                    {
                        retObj.Message = "User not connected.";
                    }


                    // The default view's ToTable creates a new table in StepNumber order, so
                    // server and gateway rows interleave by step. The ReadOnly flag on the elapsed
                    // column is cleared on this copy.
                    retObj.Data.DefaultView.Sort = "StepNumber";
                    retObj.Data = retObj.Data.DefaultView.ToTable();

                    DateTime? lastLogDate = null;
                    retObj.Data.Columns["ElapsedTimeInMilliseconds"].ReadOnly = false;
                    retObj.Data.Columns.Add("FriendlyName", typeof(string));
                    // Elapsed time is the gap to the previous row's TimeStamp, and the first row
                    // gets 0. Stamps of 10:00:00.000, 10:00:00.250 and 10:00:01.000 give 0, 250
                    // and 750. A stamp earlier than the one before it gives a negative value.
                    foreach (DataRow currDr in retObj.Data.Rows)
                    {
                        currDateTimeParsed = Convert.ToDateTime(currDr["TimeStamp"]);

                        if (lastLogDate == null)
                        {
                            lastLogDate = currDateTimeParsed;
                        }
                        currDr["ElapsedTimeInMilliseconds"] = (currDateTimeParsed - lastLogDate.Value).TotalMilliseconds;
                        lastLogDate = Convert.ToDateTime(currDr["TimeStamp"]);

                        var actionObj = clsMngStat_LogActions.GetLogActionMetadata(prmLanguageName, currDr["LogActionTypeID"].ToString());

                        // FriendlyName was just added, so it is always blank at this point, and
                        // the metadata name is written whenever the action type is known.
                        if (actionObj != null && string.IsNullOrWhiteSpace(currDr["FriendlyName"].ToString()))
                        {
                            currDr["FriendlyName"] = actionObj.FriendlyName;
                        }
                    }
                }
            }

            return retObj;
        }


        /// <summary>
        /// Reads two tables. The first becomes the event type list; the second is grouped by
        /// EventTypeID into a map of sub-event lists. For example, rows (1,10), (1,11) and (2,20)
        /// give {"1": [10, 11], "2": [20]}. If a table is missing, the matching property keeps the
        /// value the response object starts with.
        /// </summary>
        public override clsResponseEventTypes GetEventTypes()
        {
            var retObj = new clsResponseEventTypes();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var dicParams = new Dictionary<string, object>
                                    {

                };

                var dsTables = adoContext.ExecuteSpDataSet("[VelvonoWeb].[GetEventTypes]", dicParams);

                if (dsTables != null)
                {
                    if (dsTables.Tables.Count > 0)
                    {
                        retObj.LstEventTypes = dsTables.Tables[0].AsEnumerable().Select(item =>
                            new clsListItem()
                            {
                                ID = item["EventTypeID"].ToString(),
                                Text = item["EventTypeName"].ToString(),
                            }).ToList();
                    }

                    if (dsTables.Tables.Count > 1)
                    {
                        retObj.DicSubEventTypes = dsTables.Tables[1].AsEnumerable().
                            GroupBy(item => item["EventTypeID"].ToString()).ToDictionary(
                            item => item.Key, item => item.Select(row =>
                            new clsListItem()
                            {
                                ID = row["LowLevelEventTypeID"].ToString(),
                                Text = row["FriendlyName"].ToString(),
                            }).ToList());
                    }
                }
            }
            return retObj;
        }

        #endregion

        #region Admin Implmentation

        /// <summary>
        /// Both filters go straight to the procedure; the default empty strings are sent as they
        /// are, not as null.
        /// </summary>
        public override DataTable GetBlockedFarms(string prmGatewayCode = "", string prmGatewayAliasName = "")
        {
            DataTable blockedGatewats = new DataTable();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                {
                    {"@GatewayCode",prmGatewayCode},
                    {"@GatewayAliasName",prmGatewayAliasName},
                };
                blockedGatewats =
                    adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetBlockedGateways]", lstParams);

            }

            return blockedGatewats;
        }

        /// <summary>
        /// Returns true when the procedure returns at least one row for the code; a null table or
        /// no rows gives false. SendAlarmsEmail and the alarm history methods use it as their
        /// registration check.
        /// </summary>
        public override bool CheckIfGatewayIsRegistered(string prmGatewayCode)
        {
            bool retObj = false;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                {
                    {"prmSerialNumber",prmGatewayCode},
                };
                var dtGatewayLicense =
                    adoContext.ExecuteSpDataTable("[VelvonoWeb].[CheckIfGatewayIsRegistered]", lstParams);

                if (dtGatewayLicense != null && dtGatewayLicense.Rows.Count > 0)
                {
                    retObj = true;
                }

            }

            return retObj;
        }



        public override DataTable GetBlockedUsers(string prmGatewayCode = "", string prmUserName = "")
        {
            DataTable blockedUsers = new DataTable();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                                    {
                                        {"@GatewayCode",prmGatewayCode},
                                        {"@UserName",prmUserName},
                                    };
                blockedUsers =
                    adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetBlockedGatewayUsers]", lstParams);

            }

            return blockedUsers;
        }

        /// <summary>
        /// Copies the client's change table into a new table with the same schema, named after the
        /// blocked gateways table, and passes it to UpdateMultipleDataTables inside a DataSet.
        /// ImportRow keeps each row's state, so added and modified rows go through as they are. The
        /// returned response is empty.
        /// </summary>
        public override clsHelper_ServiceSaveReponse SaveBlockedFarms(DataTable prmChangesDT)
        {
            var retObj = new clsHelper_ServiceSaveReponse();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                //tb_BlockedGateways
                var newDT = prmChangesDT.Clone();
                newDT.TableName = "VelvonoWeb.tb_BlockedGateways";

                foreach (DataRow row in prmChangesDT.Rows)
                {
                    newDT.ImportRow(row);

                    // Calling Delete on an Added row would remove it outright. AcceptChanges first
                    // makes the row Unchanged, so Delete then leaves it in the Deleted state.
                    if (row["ChangeType"].ToString() == "Delete")
                    {
                        newDT.Rows[newDT.Rows.Count - 1].AcceptChanges();
                        newDT.Rows[newDT.Rows.Count - 1].Delete();
                    }
                }

                var dsResult = new DataSet();

                dsResult.Tables.Add(newDT);

                adoContext.UpdateMultipleDataTables(dsResult);

            }

            return retObj;
        }

        /// <summary>
        /// Same flow as SaveBlockedFarms, aimed at the blocked gateway users table: clone the
        /// schema, import rows with their state, accept and then delete the rows marked "Delete",
        /// and make one UpdateMultipleDataTables call.
        /// </summary>
        public override clsHelper_ServiceSaveReponse SaveBlockedUsers(DataTable prmChangesDT)
        {
            var retObj = new clsHelper_ServiceSaveReponse();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                //tb_BlockedGatewayUsers
                var newDT = prmChangesDT.Clone();
                newDT.TableName = "VelvonoWeb.tb_BlockedGatewayUsers";

                foreach (DataRow row in prmChangesDT.Rows)
                {
                    newDT.ImportRow(row);

                    if (row["ChangeType"].ToString() == "Delete")
                    {
                        newDT.Rows[newDT.Rows.Count - 1].AcceptChanges();
                        newDT.Rows[newDT.Rows.Count - 1].Delete();
                    }
                }

                var dsResult = new DataSet();

                dsResult.Tables.Add(newDT);

                adoContext.UpdateMultipleDataTables(dsResult);

            }

            return retObj;
        }

        /// <summary>
        /// Maps the first row of the procedure's result; with no rows, the default clsVersionInfo
        /// is returned. The Convert calls throw on a null VersionID or ValueDT cell.
        /// </summary>
        public override clsVersionInfo GetLastVersionInfo()
        {
            clsVersionInfo retObj = new clsVersionInfo();

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var availableGatewaysVersions = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetLastVersionInfo]");

                if (availableGatewaysVersions != null && availableGatewaysVersions.Rows.Count > 0)
                {
                    var row = availableGatewaysVersions.Rows[0];
                    retObj = new clsVersionInfo()
                    {
                        VersionID = Convert.ToInt32(row["VersionID"]),
                        ValueDT = Convert.ToDateTime(row["ValueDT"]),
                        VersionNumber = row["VersionNumber"].ToString(),
                        IOSVersion = row["IOSVersion"].ToString(),
                        AndroidVersion = row["AndroidVersion"].ToString(),
                        Comments = row["Comments"].ToString(),
                    };
                }
            }

            return retObj;
        }


        #endregion

        #region Service Implmentation

        public override List<clsGatewayConnections> GetAllGatewayConnections()
        {
            return usersManagerObj.GetAllGatewayConnections();
        }

        public override List<clsGatewayConnections> GetLstGatewayConnectionsByUserID(int prmUserID)
        {
            return usersManagerObj.GetLstGatewayConnectionsByUserID(prmUserID);
        }


        public override bool TryGetGatewayConnectionObj(string prmGetwayName, out clsGatewayConnections outGatewayConnectionsObj)
        {
            return usersManagerObj.TryGetGatewayConnectionObj(prmGetwayName, out outGatewayConnectionsObj);
        }


        public override bool TryGetDicRegisteredGatewayByUserId(int prmUserID, out ConcurrentDictionary<string, tb_RegisteredGateways> outDicRegisteredGateway)
        {
            return usersManagerObj.TryGetDicRegisteredGatewayByUserId(prmUserID, out outDicRegisteredGateway);
        }

        public override bool TryGetRegisteredGatewayByUserIdAndGatewayName(int prmUserID, string prmGetwayName, out tb_RegisteredGateways outRegisteredGateway)
        {
            return usersManagerObj.TryGetRegisteredGatewayByUserIdAndGatewayName(prmUserID, prmGetwayName, out outRegisteredGateway);
        }

        /// <summary>
        /// Points the gateway info back at this instance before registration, so code that holds
        /// the gateway info can reach this object.
        /// </summary>
        public override clsGatewayConnections RegisterGateway(clsGatewayInfo prmGatewayInfo, string prmConnectionId)
        {
            prmGatewayInfo.WebDBInstanceObj = this;
            return usersManagerObj.RegisterGateway(prmGatewayInfo, prmConnectionId);
        }

        public override void SetGatewayIsScanningFlag(string prmGatewayName, bool prmIsScanning)
        {
            usersManagerObj.SetGatewayIsScanningFlag(prmGatewayName, prmIsScanning);
        }


        public override void RefreshAllUserAccountsCache()
        {
            usersManagerObj.RefreshAllUserAccountsCache();
        }

        /// <summary>
        /// Valid only when the registration check returns a table with no rows. A null table gives
        /// false, the same result as an already registered serial. It uses the same procedure as
        /// CheckIfGatewayIsRegistered, read the opposite way.
        /// </summary>
        public override bool IsRegisterComboxValid(string prmSerialNumber)
        {
            bool isValid = false;
            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>();

                lstParams.Add("prmSerialNumber", prmSerialNumber);

                var dtResult = adoContext.ExecuteSpDataTable("VelvonoWeb.CheckIfGatewayIsRegistered", lstParams);

                if (dtResult != null && dtResult.Rows.Count == 0)
                {
                    isValid = true;
                }
            }

            return isValid;

        }
        /// <summary>
        /// Registers a serial only after IsRegisterComboxValid passes, recording the comments, the
        /// version and the registering user's ID. Returns true once the procedure call returns, and
        /// false when the validity check fails.
        /// </summary>
        public override bool RegisterCombox(clsFarmUser prmUser, string prmComments, string prmSerialNumber, string prmVersionNumber)
        {
            bool isValid = false;

            if (IsRegisterComboxValid(prmSerialNumber))
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    var lstParams = new Dictionary<string, object>();

                    lstParams.Clear();

                    lstParams.Add("prmComments", prmComments);
                    lstParams.Add("prmSerialNumber", prmSerialNumber);
                    lstParams.Add("prmVersionNumber", prmVersionNumber);
                    lstParams.Add("prmRegisteredByUserID", prmUser.ID);

                    adoContext.ExecuteSp("VelvonoWeb.TesterRegisterGateway", lstParams);

                    isValid = true;
                }
            }

            return isValid;

        }
        /// <summary>
        /// Records a gateway's current state in one of two ways. The first time a gateway name
        /// appears that is not in dicExistingGateways, its row is written at once. Every later
        /// report is merged into dicGatewayInfoUpdates for the timer to write. Returns true
        /// whenever the connection, its command helpers and their gateway info are all present,
        /// whichever path ran; otherwise it returns false and does nothing.
        /// </summary>
        public override bool UpdateGatewayInfo(clsGatewayConnections prmGatewayConnections, bool prmIsUpdateOnlyNetworkState)
        {
            bool isUpdated = false;

            prmIsUpdateOnlyNetworkState = false;

            if (prmGatewayConnections != null && prmGatewayConnections.CommandHelpers != null && prmGatewayConnections.CommandHelpers.GatewayInfo != null)
            {
                var currHousesCount = 0;
                var currConnectedUsers = 0;
                var hasTouch = false;

                // Houses are counted from the house workspaces, and a single touch controller
                // among them sets hasTouch. With no workspace map, the count stays 0 and hasTouch
                // stays false.
                if (prmGatewayConnections.CommandHelpers.DicHouseWorkSpaces != null)
                {
                    currHousesCount = prmGatewayConnections.CommandHelpers.DicHouseWorkSpaces.Count;
                    hasTouch = prmGatewayConnections.CommandHelpers.DicHouseWorkSpaces.Any(house => house.Value.IsTouchController);
                }

                if (prmGatewayConnections.CommandHelpers.DicOnlineUserConnections_Gateway != null)
                {
                    // Counts the distinct entries of the online connection collection; when the
                    // collection is null, the count stays 0.
                    currConnectedUsers = prmGatewayConnections.CommandHelpers.DicOnlineUserConnections_Gateway.Distinct().Count();
                }

                var prmGatewayInfo = prmGatewayConnections.CommandHelpers.GatewayInfo;

                var lstParams = new Dictionary<string, object>();

                // The name is recorded before the write runs. A failed direct write therefore
                // still sends later reports for this gateway down the queued path.
                if (!dicExistingGateways.ContainsKey(prmGatewayInfo.GatewayName))
                {
                    dicExistingGateways[prmGatewayInfo.GatewayName] = prmGatewayInfo.GatewayName;

                    lstParams.Add("@GatewayCode", prmGatewayInfo.GatewayName);
                    lstParams.Add("@GatewayAliasName", prmGatewayInfo.GatewayAliasName);
                    lstParams.Add("@RegionCode", prmGatewayInfo.RegionCode);
                    lstParams.Add("@RegionUrl", prmGatewayInfo.RegionUrl);
                    lstParams.Add("@GatewayType", (int)prmGatewayInfo.GatewayType);
                    lstParams.Add("@IsConnectedToWeb", prmGatewayConnections.IsConnected);
                    lstParams.Add("@IsScanningFarmHouses", prmGatewayInfo.IsScanning);
                    lstParams.Add("@VersionNumber", prmGatewayInfo.UPDVersion);
                    lstParams.Add("@RnblVersion", prmGatewayInfo.RNBLVersion);
                    lstParams.Add("@HousesCount", currHousesCount);
                    lstParams.Add("@ConnectedUsersCount", currConnectedUsers);
                    lstParams.Add("@ConnectedFromCountry", prmGatewayInfo.ConnectedFromCountry);
                    lstParams.Add("@TeamViewerID", prmGatewayInfo.TeamViewerID);
                    lstParams.Add("@IsHasTouch", hasTouch);
                    lstParams.Add("@DealerID", (int)prmGatewayInfo.Dealer);
                    lstParams.Add("@ContactPhoneNumber", prmGatewayInfo.ContactPhoneNumber);
                    lstParams.Add("@ContactEmailAddress", prmGatewayInfo.ContactEmailAddress);
                    lstParams.Add("@ContactAddress", prmGatewayInfo.ContactAddress);

                    using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                    {
                        adoContext.ExecuteSp("VelvonoWeb.UpdateGatewayInfo", lstParams);
                    }
                }
                else
                {
                    // Updates the queued snapshot in place or adds a new one. Three reports for
                    // one gateway between ticks leave a single entry holding the third report's
                    // values. The shared lock keeps a merge from falling between the flush's
                    // writes and its clear.
                    lock (locker_UpdateGateways)
                    {
                        if (dicGatewayInfoUpdates.ContainsKey(prmGatewayInfo.GatewayName))
                        {
                            dicGatewayInfoUpdates[prmGatewayInfo.GatewayName].GatewayInfo = prmGatewayInfo;
                            dicGatewayInfoUpdates[prmGatewayInfo.GatewayName].HasTouch = hasTouch;
                            dicGatewayInfoUpdates[prmGatewayInfo.GatewayName].ConnectedUsersCount = currConnectedUsers;
                            dicGatewayInfoUpdates[prmGatewayInfo.GatewayName].HousesCount = currHousesCount;
                            dicGatewayInfoUpdates[prmGatewayInfo.GatewayName].IsConnected = prmGatewayConnections.IsConnected;
                        }
                        else
                        {
                            var newGatewayInfoForUpdate = new clsGatewayInfoForUpdate()
                            {
                                GatewayInfo = prmGatewayInfo,
                                HasTouch = hasTouch,
                                ConnectedUsersCount = currConnectedUsers,
                                HousesCount = currHousesCount,
                                IsConnected = prmGatewayConnections.IsConnected
                            };

                            dicGatewayInfoUpdates.TryAdd(prmGatewayInfo.GatewayName, newGatewayInfoForUpdate);
                        }
                    }
                }

                isUpdated = true;
            }

            return isUpdated;
        }



        #endregion

        /// <summary>
        /// Returns the first matching region, mapped by property name, or null when the code has no
        /// row.
        /// </summary>
        public override clsRegion GetRegionByCode(string prmRegionCode)
        {
            clsRegion retObj = null;

            var lstParams = new Dictionary<string, object>();

            lstParams.Add("RegionCode", prmRegionCode);

            DataTable dtResult;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                dtResult = adoContext.ExecuteSpDataTable("VelvonoWeb.GetRegion", lstParams);
            }

            if (dtResult != null && dtResult.Rows.Count > 0)
            {
                retObj = clsHelper_Reflection.CopyPropertiesFromDataRow<clsRegion>(dtResult.Rows[0]);
            }


            return retObj;
        }


        public override List<clsRegion> GetRegions()
        {
            var retObj = new List<clsRegion>();

            DataTable dtResult;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                dtResult = adoContext.ExecuteSpDataTable("VelvonoWeb.GetRegions");
            }

            if (dtResult != null)
            {
                foreach (DataRow currItem in dtResult.Rows)
                {
                    var currRegion = clsHelper_Reflection.CopyPropertiesFromDataRow<clsRegion>(currItem);
                    retObj.Add(currRegion);
                }
            }


            return retObj;
        }

        /// <summary>
        /// Maps gateway code to hosting site code. When a code appears more than once, the first
        /// row wins and later ones are skipped instead of throwing.
        /// </summary>
        public override Dictionary<string, string> GetGatewaysHostingUrls()
        {
            var retObj = new Dictionary<string, string>();

            DataTable dtResult;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                dtResult =
                    adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetRegisteredGatewaysHostingSites]");
            }

            if (dtResult != null)
            {
                foreach (DataRow currItemsRow in dtResult.Rows)
                {
                    string gatewayCode = clsHelperMngStat_Convert.ChkNullStr(currItemsRow["GatewayCode"]);
                    string hostingSiteCode = clsHelperMngStat_Convert.ChkNullStr(currItemsRow["HostingSiteCode"]);
                    if (!retObj.ContainsKey(gatewayCode))
                    {
                        retObj.Add(gatewayCode, hostingSiteCode);
                    }
                }
            }

            return retObj;
        }

        /// <summary>
        /// Maps hosting site code to its URL, keeping the first row for a repeated code.
        /// </summary>
        public override Dictionary<string, string> GetHostingSites()
        {
            var retObj = new Dictionary<string, string>();

            DataTable dtResult;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                dtResult = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetHostingSites]");
            }

            if (dtResult != null)
            {
                foreach (DataRow currItemsRow in dtResult.Rows)
                {
                    string hostingSiteCode = clsHelperMngStat_Convert.ChkNullStr(currItemsRow["HostingSiteCode"]);
                    string url = clsHelperMngStat_Convert.ChkNullStr(currItemsRow["URL"]);
                    if (!retObj.ContainsKey(hostingSiteCode))
                    {
                        retObj.Add(hostingSiteCode, url);
                    }
                }
            }

            return retObj;
        }

        /// <summary>
        /// Trims each field and keeps only rows in which region code, gateway version and URL
        /// suffix are all non-blank; other rows are dropped.
        /// </summary>
        public override List<clsGatewayServerNavigationUrl> GetGatewaysServerNavigationUrls()
        {
            var retObj = new List<clsGatewayServerNavigationUrl>();

            DataTable dtResult;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                dtResult =
                    adoContext.ExecuteSpDataTable("VelvonoWeb.GetGatewayVersionsServerUrls");
            }

            if (dtResult != null)
            {
                foreach (DataRow row in dtResult.Rows)
                {
                    var currGatewayServerObj = new clsGatewayServerNavigationUrl()
                                                   {
                                                       RegionCode = row["RegionCode"].ToString().Trim(),
                                                       GatewayVersion = row["GatewayVersion"].ToString().Trim(),
                                                       UrlSuffix = row["ServerUrlSuffix"].ToString().Trim()
                                                   };
                    if (!string.IsNullOrWhiteSpace(currGatewayServerObj.RegionCode)
                        && !string.IsNullOrWhiteSpace(currGatewayServerObj.GatewayVersion)
                        && !string.IsNullOrWhiteSpace(currGatewayServerObj.UrlSuffix))
                    {
                        retObj.Add(currGatewayServerObj);
                    }
                }
            }

            return retObj;
        }

        /// <summary>
        /// Accepts an encrypted table of alarm emails from a registered gateway and sends them in a
        /// background task, returning before any email goes out. The response carries only input
        /// errors. A null request, a blank name or an unregistered gateway gives
        /// Server_Gateway_Not_Registered. A decryption failure or a bad table gives
        /// Server_Input_Is_Null_Or_Invalid. A blank DataStr returns an empty response and does no
        /// work.
        /// </summary>
        public override clsAlarmSystemResponse SendAlarmsEmail(clsAlarmSystemWebRequest prmSendAlarmsEmailRequest)
        {
            var retObj = new clsAlarmSystemResponse();

            if (prmSendAlarmsEmailRequest != null && !string.IsNullOrWhiteSpace(prmSendAlarmsEmailRequest.GatewayName)
                && CheckIfGatewayIsRegistered(prmSendAlarmsEmailRequest.GatewayName))
            {
                if (!string.IsNullOrWhiteSpace(prmSendAlarmsEmailRequest.DataStr))
                {
                    try
                    {
                        var decryptedDataSet = clsCryptoHelper.DecryptToDataSet(prmSendAlarmsEmailRequest.DataStr);

                        if (decryptedDataSet != null && decryptedDataSet.Tables.Count > 0)
                        {
                            //We expect only one datatable that represented the sending emails info
                            var dtMailsToSend = decryptedDataSet.Tables[0];

                            var mailAddressFieldName = "Address";
                            var mailContentFieldName = "Content";
                            var mailIsPassFieldName = "IsEmailSentSuccess";
                            var mailErrorFieldName = "EmailSendError";

                            // The table needs Address and Content columns and at least one row.
                            // The two result columns are added only if the sender did not include
                            // them.
                            if (dtMailsToSend.Columns.Contains(mailAddressFieldName)
                                && dtMailsToSend.Columns.Contains(mailContentFieldName)
                                && dtMailsToSend.Rows.Count > 0)
                            {
                                //Add the response fields
                                if (!dtMailsToSend.Columns.Contains(mailIsPassFieldName))
                                {
                                    dtMailsToSend.Columns.Add(mailIsPassFieldName, typeof(Boolean));
                                }
                                if (!dtMailsToSend.Columns.Contains(mailErrorFieldName))
                                {
                                    dtMailsToSend.Columns.Add(mailErrorFieldName);
                                }

                                // One parameter map serves the whole loop. [AlarmsList] is
                                // overwritten for each row before sending, which works because the
                                // rows are sent one at a time.
                                var dicMailParams = new Dictionary<string, string>();
                                dicMailParams.Add("[GatewayName]", prmSendAlarmsEmailRequest.GatewayAliasName);
                                dicMailParams.Add("[AlarmsList]", string.Empty);
                                dicMailParams.Add("LANGUAGE", prmSendAlarmsEmailRequest.UserLanguage);

                                //prevent blocking the gateway by running that on background task
                                var task = System.Threading.Tasks.Task.Factory.StartNew(() =>
                                {
                                    // Runs on a task started with StartNew that is never awaited.
                                    // An exception inside it does not reach the catch below, which
                                    // only covers work done before StartNew returns.
                                    foreach (DataRow row in dtMailsToSend.Rows)
                                    {
                                        dicMailParams["[AlarmsList]"] = row[mailContentFieldName].ToString();
                                        string mailSendError = usersManagerObj.SendEmail(eMailType.Notification_When_Gateway_Is_Alarming,
                                            dicMailParams, row[mailAddressFieldName].ToString(), false);

                                        // A blank string from SendEmail counts as success; any
                                        // other text is stored as that row's error.
                                        if (string.IsNullOrWhiteSpace(mailSendError))
                                        {
                                            row[mailIsPassFieldName] = true;
                                        }
                                        else
                                        {
                                            row[mailIsPassFieldName] = false;
                                            row[mailErrorFieldName] = mailSendError;
                                        }
                                    }

                                    //Save the gateways sent emails result
                                    SaveGatewaysAlarmsEmailSendResult(System.Guid.NewGuid().ToString(),
                                        prmSendAlarmsEmailRequest.GatewayName, dtMailsToSend);

                                });
                            }
                            else
                            {
                                // Throwing into the local catch turns a bad table shape into the
                                // same input error as a decryption failure.
                                throw new Exception(eAlarmSystemErrorTypes.Server_Input_Is_Null_Or_Invalid.ToString());
                            }
                        }
                        else
                        {
                            throw new Exception(eAlarmSystemErrorTypes.Server_Input_Is_Null_Or_Invalid.ToString());
                        }
                    }
                    catch
                    {
                        retObj.LstErrors.Add(eAlarmSystemErrorTypes.Server_Input_Is_Null_Or_Invalid);
                    }
                }
            }
            else
            {
                retObj.LstErrors.Add(eAlarmSystemErrorTypes.Server_Gateway_Not_Registered);
            }

            return retObj;
        }

        /// <summary>
        /// Serializes the send results to XML, with one Item element per row carrying EmailAddress,
        /// EmailContent, IsEmailSentSuccess and EmailSendError attributes under Root. It stores the
        /// XML with the task ID and gateway code. Any exception, including a missing column, is
        /// logged through logManagerObj rather than thrown, since this runs at the end of the
        /// background send task.
        /// </summary>
        private void SaveGatewaysAlarmsEmailSendResult(string prmSendTaskID, string prmGatewayCode, DataTable prmDtEmailSendResult)
        {
            try
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    var strResult = new XDocument(new XElement("Root",
                       from row in prmDtEmailSendResult.AsEnumerable()
                       select new XElement("Item",
                          new XAttribute("EmailAddress", row["Address"]),
                          new XAttribute("EmailContent", row["Content"]),
                          new XAttribute("IsEmailSentSuccess", row["IsEmailSentSuccess"]),
                          new XAttribute("EmailSendError", row["EmailSendError"]))
                   )).ToString();

                    var lstParams = new Dictionary<string, object>()
                    {
                        {"@GatewayCode",prmGatewayCode},
                        {"@SendTaskID",prmSendTaskID},
                        {"@EmailSendResult",strResult},
                    };

                    adoContext.ExecuteSp("[VelvonoWeb].[SaveGatewaysAlarmsEmailSendResult]", lstParams);
                }
            }
            catch (Exception exc)
            {
                logManagerObj.AddExceptionMessageToLog(exc, "SaveGatewaysAlarmsEmailSendResult");
            }
        }

        /// <summary>
        /// Returns an empty table for a blank or unregistered code; otherwise it returns the
        /// procedure's table, which may be null.
        /// </summary>
        public override DataTable GetGatewaysEmailAlarmsHistory(string prmGatewayCode)
        {
            var retObj = new DataTable();

            if (!string.IsNullOrWhiteSpace(prmGatewayCode)
                && CheckIfGatewayIsRegistered(prmGatewayCode))
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    var lstParams = new Dictionary<string, object>()
                    {
                        {"@GatewayCode",prmGatewayCode},
                    };

                    retObj = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetGatewaysEmailAlarmsHistory]", lstParams);
                }
            }

            return retObj;
        }

        /// <summary>
        /// Returns true once the clear procedure has run for a registered code. A blank or
        /// unregistered code gives false and leaves the history untouched.
        /// </summary>
        public override bool ClearOldGatewaysEmailAlarmsHistory(string prmGatewayCode)
        {
            var flag = false;
            if (!string.IsNullOrWhiteSpace(prmGatewayCode)
                && CheckIfGatewayIsRegistered(prmGatewayCode))
            {
                using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    var lstParams = new Dictionary<string, object>()
                    {
                        {"@GatewayCode",prmGatewayCode},
                    };

                    adoContext.ExecuteSp("[VelvonoWeb].[ClearOldGatewaysEmailAlarmsHistory]", lstParams);
                    flag = true;
                }
            }
            return flag;
        }

        /// <summary>
        /// All five license keys must be in the dictionary; the indexer throws KeyNotFoundException
        /// for a missing key before any procedure call. IsActive is always sent as true.
        /// </summary>
        public override void AddGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams)
        {
            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>() 
                    {
                        {"@GatewayCode",prmDicLicenseParams[eLicenseParams.GatewayCode]},
                        {"@EffectiveDT",prmDicLicenseParams[eLicenseParams.EffectiveDT]},
                        {"@ExpirationDT",prmDicLicenseParams[eLicenseParams.ExpirationDT]},
                        {"@IsActive",true},
                        {"@MacAddress",prmDicLicenseParams[eLicenseParams.MacAddress]},
                        {"@LicenseKey",prmDicLicenseParams[eLicenseParams.LicenseKey]},
                    };
                adoContext.ExecuteSp("[VelvonoWeb].[AddGatewayLicense]", lstParams);

            }
        }

        /// <summary>
        /// Returns the procedure's table as it comes back, so the caller must handle null and empty
        /// results.
        /// </summary>
        public override DataTable CheckActiveGatewayLicense(string prmGatewayCode)
        {
            DataTable dtgatewayLicense = null;
            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                    {
                        {"@GatewayCode",prmGatewayCode},
                    };
                dtgatewayLicense =
                    adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetActiveGatewayLicense]", lstParams);
            }
            return dtgatewayLicense;
        }

        /// <summary>
        /// The action type is sent as its integer value; the other fields pass through unchanged.
        /// </summary>
        public override void AddLorviNorLogRecord(LorviNor.Contract.clsOnlineLorviNorLogItem prmOnlineLorviNorLogItem)
        {
            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>() 
                    {
                        {"@SessionID",prmOnlineLorviNorLogItem.SessionID}, 
                        {"@GatewayCode",prmOnlineLorviNorLogItem.GatewayCode}, 
                        {"@ActionTypeID",(int)prmOnlineLorviNorLogItem.ActionType}, 
                        {"@Version",prmOnlineLorviNorLogItem.Version},
                        {"@InstalledVersion",prmOnlineLorviNorLogItem.InstalledVersion},
                        {"@ConnectedFromCountry",prmOnlineLorviNorLogItem.ConnectedFromCountry},
                    };
                adoContext.ExecuteSp("[VelvonoWeb].[AddLorviNorLogRecord]", lstParams);
            }
        }

        /// <summary>
        /// Looks up the download file for a key of the form version_devicetype, the same key
        /// InitAvailableLorviNors builds. A version without an underscore gets "_1" appended, so
        /// "3.2.1" is looked up as "3.2.1_1". Returns null when the key is missing or maps to null;
        /// otherwise the FileInfo points into the configured versions folder.
        /// </summary>
        public override System.IO.FileInfo GetAvailableLorviNorFile(string prmFullVersion)
        {
            System.IO.FileInfo retFileInfo = null;

            if (!prmFullVersion.Contains("_"))
            {
                prmFullVersion += string.Format("_{0}", 1);
            }

            if (clsMngIns_WebDB.DicAvailableLorviNors.ContainsKey(prmFullVersion))
            {
                var currUpgradeObj = clsMngIns_WebDB.DicAvailableLorviNors[prmFullVersion];

                if (currUpgradeObj != null)
                {
                    retFileInfo = new System.IO.FileInfo(System.IO.Path.Combine(clsMngStat_AppSettings.LorviNorServerVersionsPath, currUpgradeObj.DownloadFileName));
                }
            }

            return retFileInfo;
        }

        /// <summary>
        /// Filters the cached upgrade set to entries whose own version parses and that match this
        /// product and device type, or the special critical-error device type. An entry is kept
        /// only if its controller limits fit every reported controller and its minimum upgrade
        /// version is at or below the installed one. An empty cache or an unparsable installed
        /// version returns an empty list. Example: with 2.5 installed, an entry of 3.0 with minimum
        /// 2.0 is kept and sets IsNewVersionAvailable; an entry with minimum 2.6 is skipped.
        /// </summary>
        public override LorviNor.Contract.clsAvailableLorviNors GetAvailableLorviNors(int prmProductTypeID, string prmInstalledVersion, List<clsControllerTypeInfo> prmLstConrollersTypeInfo, int? prmDeviceTypeID)
        {
            var retObj = new LorviNor.Contract.clsAvailableLorviNors()
            {
                LstAvailableUpgrates = new List<LorviNor.Contract.clsAvailableOnlineLorviNor>()
            };

            Version currInstalledVersion = null;

            if (clsMngIns_WebDB.DicAvailableLorviNors != null && clsMngIns_WebDB.DicAvailableLorviNors.Count > 0
                && Version.TryParse(prmInstalledVersion, out currInstalledVersion))
            {
                Version currUpgradeVersionParsed;

                foreach (var currOnlineLorviNor in clsMngIns_WebDB.DicAvailableLorviNors.Values)
                {
                    if (currOnlineLorviNor.CurrentSystemVersion != null
                        && Version.TryParse(currOnlineLorviNor.CurrentSystemVersion.FullVersion, out currUpgradeVersionParsed)
                        && currOnlineLorviNor.ProductTypeID == prmProductTypeID
                        && (currOnlineLorviNor.DeviceTypeID == prmDeviceTypeID || currOnlineLorviNor.DeviceTypeID == clsMngStat_LorviNor.C_SpecialDeviceType_CriticalError)
                    )
                    {
                        //Everything is fine we didn't add the standard controllers check conditions or the conditions are met
                        if (prmLstConrollersTypeInfo == null || currOnlineLorviNor.DicMinMaxControllerVersions == null || !prmLstConrollersTypeInfo.Any(controller =>
                    {
                        // The lambda returns true for a controller that has limits for its type
                        // and falls below the minimum or above the maximum. isValid therefore
                        // means out of range, and any such controller excludes the entry. A
                        // missing type, a null controller list or a null limit map imposes no
                        // limit.
                        var isValid = false;
                        if (currOnlineLorviNor.DicMinMaxControllerVersions.ContainsKey(controller.Type.ToString()))
                        {
                            var currMinMaxVersionsForType = currOnlineLorviNor.DicMinMaxControllerVersions[controller.Type.ToString()];
                            // This Version constructor fills Major, Minor and Build. Against a
                            // two-part limit such as 1.2, the value 1.2.0 counts as greater,
                            // because a missing Build is -1.
                            var currControllerVersionString = new Version(controller.ControllerVersionMajor, controller.ControllerVersionMinor, controller.ControllerVersionRevision);
                            if ((currMinMaxVersionsForType.MinVersion != null && currControllerVersionString < currMinMaxVersionsForType.MinVersion)
                                || (currMinMaxVersionsForType.MaxVersion != null && currControllerVersionString > currMinMaxVersionsForType.MaxVersion))
                            {
                                isValid = true;
                            }
                        }

                        return isValid;
                    }))
                        {
                            //Check if the upgraded minimum version is not too high from device current version
                            var minUpgradeVersion = new Version(currOnlineLorviNor.CurrentSystemVersion.MinUpgradeVersion);
                            // MinUpgradeVersion is parsed with the Version constructor above,
                            // which throws on a null or malformed string instead of skipping the
                            // entry. Entries equal to or older than the installed version are
                            // still listed; only the flag requires a newer one.
                            if (minUpgradeVersion <= currInstalledVersion)
                            {
                                retObj.LstAvailableUpgrates.Add(currOnlineLorviNor);

                                if (currUpgradeVersionParsed > currInstalledVersion)
                                {
                                    retObj.IsNewVersionAvailable = true;
                                }

                            }
                        }
                    }

                }
            }

            return retObj;
        }

        /// <summary>
        /// Rebuilds the upgrade cache from the database, with one entry per version and device
        /// type. Each entry carries the file's version info read from disk, the product and device
        /// type, the download file name, the file hash and min/max limits per controller type. The
        /// new dictionary is assigned only at the end, and an empty result replaces the cache with
        /// an empty set. Hashes that are blank, or all of them when prmIsForceHashRefresh is set,
        /// are recomputed from files that exist and written back in one batch.
        /// </summary>
        public override void InitAvailableLorviNors(bool prmIsForceHashRefresh)
        {
            DataTable dtAvailableLorviNors = null;

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                {
                };
                dtAvailableLorviNors = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetAvailableOnlineUpgrades]", lstParams);
            }

            var dicNewAvailableLorviNors = new ConcurrentDictionary<string, LorviNor.Contract.clsAvailableOnlineLorviNor>();

            if (dtAvailableLorviNors != null && dtAvailableLorviNors.Rows.Count > 0)
            {
                bool isNeedUpdateHashes = false;

                using (var md5 = System.Security.Cryptography.MD5.Create())
                {
                    foreach (DataRow row in dtAvailableLorviNors.Rows)
                    {
                        // Version 3.2.1 with device type 4 gives the key "3.2.1_4" and the file
                        // "LorviNor_Version_3_2_1_4.upd" in the configured versions folder.
                        var dicKey = string.Format("{0}_{1}", row["Version"], row["DeviceTypeID"]);
                        var downloadFileName = string.Concat("LorviNor_Version_", dicKey.Replace(".", "_"), ".", "upd");
                        var fullDownloadFilepath = System.IO.Path.Combine(clsMngStat_AppSettings.LorviNorServerVersionsPath, downloadFileName);

                        LorviNor.Contract.clsAvailableOnlineLorviNor currAvailableOnlineLorviNor = null;

                        // Several rows can share a key, one per controller type. The first row
                        // creates the entry and later rows reuse it, so scalar fields end with the
                        // last row's values while each row adds its own controller limits. Version
                        // info is read from disk only once per key.
                        if (!dicNewAvailableLorviNors.ContainsKey(dicKey))
                        {
                            currAvailableOnlineLorviNor = new LorviNor.Contract.clsAvailableOnlineLorviNor()
                            {
                                CurrentSystemVersion = LorviNor.Contract.clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(fullDownloadFilepath),
                                DicMinMaxControllerVersions = new ConcurrentDictionary<string, LorviNor.Contract.clsMinMaxControllerVersions>()
                            };

                            dicNewAvailableLorviNors.TryAdd(dicKey, currAvailableOnlineLorviNor);
                        }
                        else
                        {
                            dicNewAvailableLorviNors.TryGetValue(dicKey, out currAvailableOnlineLorviNor);
                        }

                        if (currAvailableOnlineLorviNor != null)
                        {
                            Int32 currProductType;
                            // A product or device type cell that does not parse leaves the entry's
                            // previous value, which is the default for a new entry.
                            if (Int32.TryParse(row["ProductTypeID"].ToString(), out currProductType))
                            {
                                currAvailableOnlineLorviNor.ProductTypeID = currProductType;
                            }

                            Int32 currDeviceTypeInt;
                            if (Int32.TryParse(row["DeviceTypeID"].ToString(), out currDeviceTypeInt))
                            {
                                currAvailableOnlineLorviNor.DeviceTypeID = currDeviceTypeInt;
                            }

                            currAvailableOnlineLorviNor.DownloadFileName = downloadFileName;
                            // The stored hash is taken first, and it is replaced below only when
                            // it is blank or a forced refresh was requested.
                            currAvailableOnlineLorviNor.FileHash = row["UpdFileHash"].ToString();

                            //If this is new update the hash
                            if ((string.IsNullOrWhiteSpace(currAvailableOnlineLorviNor.FileHash) || prmIsForceHashRefresh) && System.IO.File.Exists(fullDownloadFilepath))
                            {
                                using (var stream = System.IO.File.OpenRead(fullDownloadFilepath))
                                {
                                    // A single MD5 instance serves every file in this pass. A
                                    // changed hash is written into the row as well as the entry,
                                    // which moves a row loaded unchanged to Modified for the batch
                                    // update below. An unchanged hash writes nothing.
                                    var newHash = LorviNor.Contract.clsMngStat_FileSystemHelpers.GetFileCheckSum(stream, md5);
                                    if (currAvailableOnlineLorviNor.FileHash != newHash)
                                    {
                                        currAvailableOnlineLorviNor.FileHash = newHash;

                                        row["UpdFileHash"] = newHash;
                                        isNeedUpdateHashes = true;
                                    }
                                }
                            }

                            //Get controller min\max versions for update
                            var currControllerType = row["ControllerType"].ToString();

                            if (!string.IsNullOrWhiteSpace(currControllerType))
                            {
                                Version currMinControllerVersion = null;
                                Version currMaxControllerVersion = null;

                                // A limit that does not parse becomes null. A controller type gets
                                // an entry only when at least one of its limits parses, and a
                                // later row for the same type overwrites both limits.
                                if (!Version.TryParse(row["MinControllerVersion"].ToString(), out currMinControllerVersion))
                                {
                                    currMinControllerVersion = null;
                                }

                                if (!Version.TryParse(row["MaxControllerVersion"].ToString(), out currMaxControllerVersion))
                                {
                                    currMaxControllerVersion = null;
                                }

                                if (currMinControllerVersion != null || currMaxControllerVersion != null)
                                {
                                    LorviNor.Contract.clsMinMaxControllerVersions currDicControllerItem = null;

                                    if (!currAvailableOnlineLorviNor.DicMinMaxControllerVersions.ContainsKey(currControllerType))
                                    {
                                        currDicControllerItem = new LorviNor.Contract.clsMinMaxControllerVersions();
                                        currAvailableOnlineLorviNor.DicMinMaxControllerVersions.TryAdd(currControllerType, currDicControllerItem);

                                    }
                                    else
                                    {
                                        currAvailableOnlineLorviNor.DicMinMaxControllerVersions.TryGetValue(currControllerType, out currDicControllerItem);
                                    }

                                    if (currDicControllerItem != null)
                                    {
                                        currDicControllerItem.MinVersion = currMinControllerVersion;
                                        currDicControllerItem.MaxVersion = currMaxControllerVersion;
                                    }
                                }
                            }

                        }


                    }
                }

                //Check if we need to update db file hashes
                if (isNeedUpdateHashes)
                {
                    using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                    {
                        // Only rows whose hash changed, which are in the Modified state, go into
                        // the XML. Each becomes an Item element with ID and UpdFileHash attributes
                        // under Root, and all are sent in one procedure call.
                        var strChangedRecords = new XDocument(new XElement("Root",
                           from row in dtAvailableLorviNors.AsEnumerable()
                                                     where row.RowState == DataRowState.Modified
                           select new XElement("Item",
                              new XAttribute("ID", row["ID"]),
                              new XAttribute("UpdFileHash", row["UpdFileHash"])
                           )
                       )).ToString();

                        var lstParams = new Dictionary<string, object>()
                    {
                        {"@ProductVersionsUpdFilesHash", strChangedRecords},
                    };

                        adoContext.ExecuteSp("[VelvonoWeb].[UpdateProductVersionsUpdFilesHash]", lstParams);
                    }
                }
            }

            // The new set is assigned as a whole after all rows are processed; the old set is
            // never changed in place. Readers therefore see either the previous set or the
            // finished new one.
            DicAvailableLorviNors = dicNewAvailableLorviNors;
        }

        public override clsHelper_ServiceSaveReponse SaveFarmUser(clsFarmUser prmFarmUser, bool prmIsChangePassword, string prmLangauge)
        {
            var lstErrors = new List<clsValidationNotification>();

            var saveResponse = new clsHelper_ServiceSaveReponse(0, lstErrors);

            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                // Called before the unit values are read into the parameters. Null text fields are
                // sent as empty strings, and each unit enum is sent as the text of its integer
                // value.
                prmFarmUser.UnitConverterSettings.Set_Metric_Or_NonMetric_UnitTypes();
                var lstParams = new Dictionary<string, object>()
                    {
                        {"@UserID",prmFarmUser.ID},
                        {"@DisplayName",prmFarmUser.DisplayName ?? string.Empty},
                        {"@EmailAddress",prmFarmUser.EmailAddress ?? string.Empty},
                        {"@PhoneNumber",prmFarmUser.PhoneNumber ?? string.Empty},
                        {"@Language",prmFarmUser.Language ?? string.Empty},
                        {"@TempUnit",((int)prmFarmUser.UnitConverterSettings.TemperatureUnit).ToString()},
                        {"@LengthUnit",((int)prmFarmUser.UnitConverterSettings.LengthUnit).ToString()},
                        {"@WeightUnit",((int)prmFarmUser.UnitConverterSettings.WeightUnit).ToString()},
                        {"@VolumeUnit",((int)prmFarmUser.UnitConverterSettings.VolumeFluidUnit).ToString()},
                        {"@PressureUnit",((int)prmFarmUser.UnitConverterSettings.PressureUnit).ToString()},
                        {"@CapacityUnit",((int)prmFarmUser.UnitConverterSettings.CapacityUnit).ToString()},
                        {"@WindSpeedUnit",((int)prmFarmUser.UnitConverterSettings.SpeedUnit).ToString()},
                        {"@Password",string.Empty},
                        {"@IsFeedStandByActive",prmFarmUser.IsFeedStandByActive},
                        {"@FeedStandByIntervalInMinutes",prmFarmUser.FeedStandByIntervalInMinutes},
                    };

                clsHelperMngStat_Validations.ValidateMandatoryString("DisplayName", prmFarmUser.DisplayName, "AP_Sign_Up_DisplayName_Mandatory", ref lstErrors);

                if (clsHelperMngStat_Validations.ValidateMandatoryString("EmailAddress", prmFarmUser.EmailAddress, "AP_Sign_Up_Email_Address_Mandatory", ref lstErrors))
                {
                    clsHelperMngStat_Validations.ValidateEmail("EmailAddress", prmFarmUser.EmailAddress, false, "AP_Sign_Up_Invalid_Email_Address", ref lstErrors);
                }

                if (prmIsChangePassword)
                {
                    if (clsHelperMngStat_Validations.ValidateMandatoryString("Password", prmFarmUser.Password, "AP_ChangeUserPassword_New_Password_Mandatory", ref lstErrors))
                    {
                        // A password shorter than MinimumPasswordLength is rejected: with a
                        // minimum of 8, a 7-character password adds a notification.
                        if (prmFarmUser.Password.Length < clsMngStat_AppSettings.MinimumPasswordLength)
                        {
                            saveResponse.lstValidationNotifications.Add(new clsValidationNotification()
                            {
                                FieldName = "Password",
                                Message = "AP_ChangeUserPassword_Invalid_Password_Length"
                            });
                        }
                    }
                    if (saveResponse.isValid)
                    {
                        // The current password is checked with ValidateUserLogin against the email
                        // on the form. Only a returned row lets the new password into the save
                        // parameters.
                        if (prmFarmUser.Password == prmFarmUser.ConfirmPassword)
                        {
                            var loginParams = new Dictionary<string, object>()
                            {
                                {"@prmUserEmail",prmFarmUser.EmailAddress},
                                {"@prmUserPassword",prmFarmUser.CurrentPassword},
                            };
                            var objLoginResult = adoContext.ExecuteSpDataTable("[WebSecurity].[ValidateUserLogin]", loginParams);

                            if (objLoginResult != null && objLoginResult.Rows.Count > 0)
                            {
                                lstParams["@Password"] = prmFarmUser.Password;
                            }
                            else
                            {
                                saveResponse.lstValidationNotifications.Add(new clsValidationNotification()
                                {
                                    FieldName = "CurrentPassword",
                                    Message = "AP_ChangeUserPassword_Invalid_Current_Password"
                                });
                            }
                        }
                        else
                        {
                            saveResponse.lstValidationNotifications.Add(new clsValidationNotification()
                            {
                                FieldName = "ConfirmPassword",
                                Message = "AP_ChangeUserPassword_Invalid_Confirm_Password"
                            });
                        }
                    }
                }

                if (saveResponse.isValid)
                {
                    var emailParams = new Dictionary<string, object>()
                            {
                                {"@prmUserEmail",prmFarmUser.EmailAddress},
                            };
                    var objLoginResult = adoContext.ExecuteSpDataTable("[WebSecurity].[GetUserByEmail]", emailParams);

                    if (objLoginResult != null && objLoginResult.Rows.Count > 0)
                    {
                        // A different user's row with the same email blocks the save. The user's
                        // own row is allowed, so keeping the current email passes.
                        if (Convert.ToInt32(objLoginResult.Rows[0]["ID"]) != prmFarmUser.ID)
                        {
                            saveResponse.lstValidationNotifications.Add(new clsValidationNotification()
                            {
                                FieldName = "EmailAddress",
                                Message = "AP_Sign_Up_Email_Address_Already_Exists"
                            });
                        }
                    }

                    if (saveResponse.isValid)
                    {
                        // After saving, the session copy is replaced with the object passed in, so
                        // the session holds the new settings without another load.
                        adoContext.ExecuteSp("[VelvonoWeb].[SaveUserSettings] ", lstParams);
                        prmFarmUser.UpdateUintsSigns();
                        clsFarmUser.SetUserSession(prmFarmUser);
                    }
                }
            }

            return saveResponse;

        }

        /// <summary>
        /// Returns the Version cell of the first row as text, or "0" when no row comes back.
        /// </summary>
        public override string GetLatestWebProductVersion(int prmProductTypeID)
        {
            string retVersion = "0";
            var lstParams = new Dictionary<string, object>();
            lstParams.Add("prmProductTypeID", prmProductTypeID);

            DataSet dsResult;

            using (var adoContext = clsGlobals.CreateADOContext())
            {
                dsResult = adoContext.ExecuteSpDataSet("VelvonoWeb.GetLatestProductVersion", lstParams);
            }

            if (dsResult != null && dsResult.Tables.Count > 0 && dsResult.Tables[0].Rows.Count > 0)
            {
                retVersion = dsResult.Tables[0].Rows[0]["Version"].ToString();
            }

            return retVersion;
        }

        /// <summary>
        /// Passes the number of days to keep to the cleanup procedure, which decides what is
        /// removed.
        /// </summary>
        public override void ClearOldLogFiles(int prmNumberOfLastDaysOfLogsToKeep)
        {
            using (var adoContext = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
            {
                var lstParams = new Dictionary<string, object>()
                    {
                        {"@NumberOfLastDaysOfLogsToKeep",prmNumberOfLastDaysOfLogsToKeep},
                    };

                adoContext.ExecuteSp("[VelvonoWeb].[ClearOldLogFiles]", lstParams);
            }
        }
    }
}
