/*
 * Defines the database-manager surface the web layer calls: login, event logs, blocked farms and
 * users, licensing, available software files, farm users, accounts and invitations, admin farm
 * queries, gateway connections, caching, device registration, regions and email alarm history.
 * Every method and the flag property are virtual. Their base bodies do nothing or return null,
 * false or a default, so storage has to come from a subclass. The one static member,
 * DicAvailableLorviNors, is shared by all instances and is not assigned in this class.
 */
using Velvono.Interfaces.Models;
using LorviNor.Contract;
using System.Collections.Concurrent;
using System.Data;
using System.IO;
using System.Web;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using System;
using System.Collections.Generic;
using DalraZo.Core.Admin.Farms;
using DalraZo.Core.Admin.AdminUsers;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using DalraZo.Helpers;
using DalraZo.Core.Enums;

namespace DalraZo.Core.BaseClasses
{
    public class clsMngIns_WebDB
    {
        /// <summary>
        /// Static and built for concurrent reads and writes, keyed by string; it is null unless
        /// some caller sets it.
        /// </summary>
        public static ConcurrentDictionary<string, clsAvailableOnlineLorviNor> DicAvailableLorviNors { get; set; }

        /// <summary>
        /// The base always reports the account load as incomplete.
        /// </summary>
        public virtual bool IsLoadAllUserAccountsComplete { get { return false; } }
        #region [ LOGIN ]
        /// <summary>
        /// The base returns null; the optional analytics ID and native-app flag match the Login
        /// hook on the gateway requests manager.
        /// </summary>
        public virtual clsCheckLoginResult CheckLogin(string prmUserName, string prmPassword, string prmAnalyticsID = null, bool prmIsNativeAppLogin = false)
        {
            return null;
        }
        #endregion

        #region [ Log ]
        /// <summary>
        /// Takes page number and size, sort direction and column, and filters that include a
        /// nullable time range; the base returns null.
        /// </summary>
        public virtual clsResponsePageData GetLogEvents(int prmPageNumber, int prmPageSize, string prmSortDirection, string prmSortColumn, string prmGatewayName, DateTime? prmTimeStampFrom, DateTime? prmTimeStampTo, int prmEventID, int prmSubEventID, string prmUserName, string prmCommandID, string prmLanguageName)
        {
            return null;
        }

        public virtual clsResponseDataTable GetSpecificRequestEventLogs(string prmSpecificRequestID, string prmLanguageName)
        {
            return null;
        }

        public virtual clsResponseEventTypes GetEventTypes()
        {
            return null;
        }
        #endregion

        #region [ Blocked Devices ]
        /// <summary>
        /// The gateway code, alias and user-name filters default to empty strings; these lookups
        /// return null or false in the base.
        /// </summary>
        public virtual DataTable GetBlockedFarms(string prmGatewayCode = "", string prmGatewayAliasName = "") { return null; }
        public virtual bool CheckIfGatewayIsRegistered(string prmGatewayCode) { return false; }
        public virtual DataTable GetBlockedUsers(string prmGatewayCode = "", string prmUserName = "") { return null; }
        /// <summary>
        /// Both save methods take a DataTable of changes and return a save response, which is null
        /// in the base.
        /// </summary>
        public virtual clsHelper_ServiceSaveReponse SaveBlockedFarms(DataTable prmChangesDT) { return null; }
        public virtual clsHelper_ServiceSaveReponse SaveBlockedUsers(DataTable prmChangesDT) { return null; }
        #endregion

        public virtual clsVersionInfo GetLastVersionInfo()
        {
            return null;
        }

        public virtual void AddGatewayLicense(Dictionary<eLicenseParams, Object> prmDicLicenseParams)
        {
        }

        public virtual DataTable CheckActiveGatewayLicense(string prmGatewayCode)
        {
            return null;
        }

        public virtual void AddLorviNorLogRecord(clsOnlineLorviNorLogItem prmOnlineLorviNorLogItem)
        {
        }

        public virtual FileInfo GetAvailableLorviNorFile(string prmFullVersion)
        {
            return null;
        }
        public virtual clsAvailableLorviNors GetAvailableLorviNors(int prmProductTypeID, string prmInstalledVersion, List<clsControllerTypeInfo> prmLstConrollersTypeInfo, int? prmDeviceTypeID)
        {
            return null;
        }
        public virtual void InitAvailableLorviNors(bool prmIsForceHashRefresh)
        {
        }

        #region [ ==== Farm User ==== ]

        public virtual clsHelper_ServiceSaveReponse SaveFarmUser(clsFarmUser prmFarmUser, bool prmIsChangePassword, string prmLangauge)
        {
            return null;
        }

        /// <summary>
        /// default(eAccessType) is the enum's zero value, whichever member that is.
        /// </summary>
        public virtual eAccessType GetFarmAccessType(int prmUserID, string prmGatewayCode)
        {
            return default(eAccessType);
        }

        #endregion

        #region [ ==== Web User/Account/Gateway ==== ]

        /// <summary>
        /// The account, region and URL lookups below return null in the base, so callers get null
        /// rather than an empty collection.
        /// </summary>
        public virtual List<tb_Accounts> GetUserAccountsHierarchy(int prmUserID, bool prmIsActive)
        {
            return null;
        }

        public virtual List<tb_Accounts> GetUserAccounts(int prmUserID, bool prmIsOnlyAdminAccounts)
        {
            return null;
        }

        public virtual List<tb_Accounts> GetGatewayAccounts(int prmUserID, int prmGatewayID)
        {
            return null;
        }

        public virtual Dictionary<string, string> CreateAccount(int prmOwnerUserID, string prmAccountName, string prmAccountPassword)
        {
            return null;
        }

        public virtual clsCheckLoginResult CreateWebUser(string prmUserName, string prmUserEmail, string prmPassword)
        {
            return null;
        }

        public virtual List<clsRegion> GetRegions()
        {
            return null;
        }

        public virtual List<clsGatewayServerNavigationUrl> GetGatewaysServerNavigationUrls()
        {
            return null;
        }

        public virtual Dictionary<string, string> GetGatewaysHostingUrls()
        {
            return null;
        }

        public virtual Dictionary<string, string> GetHostingSites()
        {
            return null;
        }
        /// <summary>
        /// The base ignores both the invitations and the session user ID.
        /// </summary>
        public virtual void SavePendingInvitations(List<tb_PendingInvitations> prmLstPendingInvitations, int prmSessionUserID)
        {

        }
        public virtual clsHelper_ServiceSaveReponse RegisterGatewayToWeb(int prmGatewayID, string prmActivationUserToken, List<int> prmLstAccountIDs)
        {
            return null;
        }
        public virtual clsHelper_ServiceSaveReponse DeAttachFarmFromAccount(int prmUserID, int prmGatewayID, int prmAccountID)
        {
            return null;
        }

        public virtual List<tb_PendingInvitations> GetUserPendingInvitations(string prmUserEmail)
        {
            return null;
        }
        #endregion

        /// <summary>
        /// The base deletes nothing and ignores the day count.
        /// </summary>
        public virtual void ClearOldLogFiles(int prmNumberOfLastDaysOfLogsToKeep)
        {
        }

        public virtual Users GetUserByEmail(string prmUserEmail) { return null; }
        public virtual bool IsNativeAppUser(string prmUserEmail) { return false; }
        public virtual List<tbPrm_AccessTypes> GetAccessTypes() { return null; }

        #region [ Admin ]
        #region [ Farms ]
        /// <summary>
        /// Takes a filter plus page number, page size and sort arguments; the base returns null.
        /// </summary>
        public virtual clsResponseAdminFarm GetAdminFarms(clsAdminFarms_Filter prmFilter, int prmPageNumber, int prmPageSize, string prmSortColumn, string prmSortDirection) { return null; }
        public virtual clsResponseAdminFarmDetails GetAdminFarmDetails(string prmGatewayName) { return null; }
        #endregion [ Farms ]
        #endregion [ Admin ]

        #region [ Manage Users MobileApp ]
        /// <summary>
        /// Mobile-app user management: the save, attach and detach calls return validation
        /// notifications, which are null in the base rather than an empty list.
        /// </summary>
        public virtual List<clsAccountActiveUser> GetAccountActiveUsers(int prmUserID, int prmAccountID) { return null; }
        public virtual List<clsValidationNotification> SaveAccountActiveUsers(List<clsAccountActiveUser> prmLstAccountUsers, int prmAccountID, int prmSessionUserID) { return null; }
        public virtual List<clsAccountInvitedUser> GetAccountInvitedUsers(int prmAccountID) { return null; }
        public virtual List<clsValidationNotification> SaveAccountInvitedUsers(List<clsAccountInvitedUser> prmLstAccountUsers, int prmAccountID, int prmInviterUserID) { return null; }
        public virtual List<clsValidationNotification> DeAttachAccountFromSubAccount(int prmAccountID, int prmSubAccountID) { return null; }
        public virtual List<clsValidationNotification> DeAttachUserFromAccount(int prmUserID, int prmAccountID, int prmSessionUserID) { return null; }
        public virtual List<clsValidationNotification> AttachUserToAccount(int prmUserID, int prmAccountID, int prmAccessTypeID, int prmSessionUserID) { return null; }
        public virtual List<tb_Accounts> GetAccountAdminSubAccounts(int prmUserID, int prmAccountID) { return null; }
        public virtual List<tb_Accounts> GetAccountSubAccounts(int prmUserID, int prmAccountID) { return null; }
        public virtual List<clsValidationNotification> AttachAccountToSubAccount(int prmAccountID, int prmSubAccountID, int prmAccessTypeID) { return null; }
        public virtual tb_Accounts GetAccountDetails(int prmUserID, int prmAccountID) { return null; }
        public virtual List<clsValidationNotification> SaveAccountDetails(int prmUserID, tb_Accounts prmAccountObj) { return null; }
        /// <summary>
        /// Password reset pair: the first call takes an email and a reset URL, the second a new
        /// password, its confirmation and a token.
        /// </summary>
        public virtual List<clsValidationNotification> ForgotPassword(string prmEmail, string prmResetPasswordURL) { return null; }
        public virtual List<clsValidationNotification> ResetPassword(string prmNewPassword, string prmNewPasswordConfirm, string prmToken) { return null; }
        public virtual List<clsValidationNotification> UpdateSubAccountsAccessType(int prmAccountID, List<tb_Accounts> prmLstSubAccounts) { return null; }
        public virtual List<clsAccountActiveUser> GetAccountRemovedUsers(int prmAccountID) { return null; }
        public virtual string GetLatestWebProductVersion(int prmProductTypeID) { return null; }

        #endregion

        #region [ Gateway Connections ]
        public virtual List<clsGatewayConnections> GetAllGatewayConnections() { return null; }
        public virtual List<clsGatewayConnections> GetLstGatewayConnectionsByUserID(int prmUserID) { return null; }
        /// <summary>
        /// Try pattern: the base sets the out value to null and returns false, so every gateway
        /// lookup reports not found.
        /// </summary>
        public virtual bool TryGetGatewayConnectionObj(string prmGetwayName, out clsGatewayConnections outGatewayConnectionsObj)
        {
            outGatewayConnectionsObj = null;
            return false;
        }
        public virtual bool TryGetDicRegisteredGatewayByUserId(int prmUserID, out ConcurrentDictionary<String, tb_RegisteredGateways> outDicRegisteredGateway)
        {
            outDicRegisteredGateway = null;
            return false;
        }
        public virtual bool TryGetRegisteredGatewayByUserIdAndGatewayName(int prmUserID, string prmGetwayName, out tb_RegisteredGateways outRegisteredGateway)
        {
            outRegisteredGateway = null;
            return false;
        }
        /// <summary>
        /// Same signature as RegisterGateway on the gateway requests manager; the base returns
        /// null.
        /// </summary>
        public virtual clsGatewayConnections RegisterGateway(clsGatewayInfo prmGatewayInfo, string prmConnectionId) { return null; }

        public virtual void SetGatewayIsScanningFlag(string prmGatewayName, bool prmIsScanning)
        {
        }
        public virtual void AddConnectionGetway(clsGatewayConnections prmGatewayConnections)
        {
        }

        #endregion
        #region [ DB Caching ]
        /// <summary>
        /// The base refresh does nothing.
        /// </summary>
        public virtual void RefreshAllUserAccountsCache() { }
        #endregion
        #region [ Cloud ]
        /// <summary>
        /// Both serial-number calls return false in the base, so each combox is reported as invalid
        /// and unregistered.
        /// </summary>
        public virtual bool IsRegisterComboxValid(string prmSerialNumber)
        {
            return false;
        }
        public virtual bool RegisterCombox(clsFarmUser prmUser, string prmComments, string prmSerialNumber, string prmVersionNumber)
        {
            return false;
        }
        #endregion
        #region [ Country Region ]

        public virtual clsRegion GetRegionByCode(string prmRegionCode) { return null; }

        #endregion

        #region [ Gateway Information ]

        /// <summary>
        /// Returns a bool and takes a connection object, unlike the void UpdateGatewayInfo on the
        /// gateway requests manager, which takes a gateway name.
        /// </summary>
        public virtual bool UpdateGatewayInfo(clsGatewayConnections prmGatewayConnections, bool prmIsUpdateOnlyNetworkState) { return false; }

        #endregion

        #region [ Email Alarm System ]
        #region [ eMail History ]
        /// <summary>
        /// The email alarm calls return null or false in the base.
        /// </summary>
        public virtual clsAlarmSystemResponse SendAlarmsEmail(clsAlarmSystemWebRequest prmSendAlarmsEmailRequest) { return null; }
        public virtual DataTable GetGatewaysEmailAlarmsHistory(string prmGatewayCode) { return null; }
        public virtual bool ClearOldGatewaysEmailAlarmsHistory(string prmGatewayCode) { return false; }
        #endregion
        #endregion
    }

}
