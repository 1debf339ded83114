using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    /// <summary>
    /// The user engine's accounts (what each user reaches, sub-accounts included) and the connected gateways, kept by gateway code,
    /// with the farms each user's accounts reach.
    /// </summary>
    public partial class clsMngIns_Users
    {
        private readonly ConcurrentDictionary<string, clsGatewayConnections> dicGatewayConnections = new ConcurrentDictionary<string, clsGatewayConnections>(StringComparer.OrdinalIgnoreCase);
        private ConcurrentDictionary<int, ConcurrentDictionary<string, tb_RegisteredGateways>> dicUsersRegisteredGateways = new ConcurrentDictionary<int, ConcurrentDictionary<string, tb_RegisteredGateways>>();

        public bool IsLoadAllUserAccountsComplete { get; private set; }

        #region Accounts

        /// <summary>The accounts that a user (or every user, prmUserID null) reaches, with their farms: (user ID, parent account ID, account).</summary>
        private List<Tuple<int, int?, tb_Accounts>> loadUsersAccounts(int? prmUserID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dicGateways = adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccountsGateways]").Rows.Cast<DataRow>()
                    .ToLookup(row => Convert.ToInt32(row["AccountID"]), row => clsHelper_Reflection.CopyPropertiesFromDataRow<tb_RegisteredGateways>(row));
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetUsersAccounts]", new Dictionary<string, object> { { "@prmUserID", prmUserID } });
                return dt.Rows.Cast<DataRow>().Select(row =>
                {
                    var accountObj = clsHelper_Reflection.CopyPropertiesFromDataRow<tb_Accounts>(row);
                    accountObj.LstGateways = dicGateways[accountObj.AccountID].Select(gateway =>
                    {
                        var gatewayObj = gateway.Clone();
                        gatewayObj.AccessTypeID = accountObj.AccessTypeID;
                        return gatewayObj;
                    }).ToList();
                    return Tuple.Create(Convert.ToInt32(row["UserID"]), row["ParentAccountID"] == DBNull.Value ? (int?)null : Convert.ToInt32(row["ParentAccountID"]), accountObj);
                }).ToList();
            }
        }

        /// <summary>The accounts the user reaches, each once with its strongest access type (a lower ID is stronger).</summary>
        public List<tb_Accounts> GetUserAccounts(int prmUserID)
        {
            return loadUsersAccounts(prmUserID).Select(item => item.Item3).GroupBy(account => account.AccountID)
                .Select(accounts => accounts.OrderBy(account => account.AccessTypeID).First()).ToList();
        }

        /// <summary>The user's own accounts of that state, each with its sub-accounts below it.</summary>
        public List<tb_Accounts> GetUserAccountsHierarchy(int prmUserID, bool prmIsActive)
        {
            var lstAccounts = loadUsersAccounts(prmUserID).Where(item => item.Item3.IsActive == prmIsActive).ToList();
            foreach (var item in lstAccounts.Where(item => item.Item2.HasValue))
            {
                var parent = lstAccounts.FirstOrDefault(other => other.Item3.AccountID == item.Item2.Value);
                if (parent != null && !parent.Item3.LstSubAccounts.Any(sub => sub.AccountID == item.Item3.AccountID))
                {
                    parent.Item3.LstSubAccounts.Add(item.Item3);
                }
            }
            return lstAccounts.Where(item => !item.Item2.HasValue).Select(item => item.Item3).ToList();
        }

        /// <summary>The account, when the user reaches it; else null.</summary>
        public tb_Accounts GetAccountDetails(int prmUserID, int prmAccountID)
        {
            var accountObj = GetUserAccounts(prmUserID).FirstOrDefault(account => account.AccountID == prmAccountID);
            if (accountObj != null)
            {
                accountObj.LstSubAccounts = getSubAccounts(prmAccountID);
            }
            return accountObj;
        }

        public List<clsValidationNotification> SaveAccountDetails(int prmUserID, tb_Accounts prmAccountObj)
        {
            var lstErrors = new List<clsValidationNotification>();
            var accountObj = GetAccountDetails(prmUserID, prmAccountObj.AccountID);
            if (accountObj == null || !accountObj.IsAdmin)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "AccountID", Message = "AP_User_Accounts_Not_Authorized" });
            }
            else if (clsHelperMngStat_Validations.ValidateMandatoryString("AccountName", prmAccountObj.AccountName, "AP_User_Accounts_Account_Name_Mandatory", ref lstErrors))
            {
                using (var adoContext = clsGlobals.CreateADOContext())
                {
                    adoContext.ExecuteSp("[WebSecurity].[UpdateAccount]", new Dictionary<string, object>
                    {
                        { "@prmAccountID", prmAccountObj.AccountID },
                        { "@prmAccountName", prmAccountObj.AccountName },
                        { "@prmAccountPassword", prmAccountObj.AccountPassword },
                        { "@prmComments", prmAccountObj.Comments },
                        { "@prmIsActive", prmAccountObj.IsActive },
                    });
                }
                RefreshAllUserAccountsCache();
            }
            return lstErrors;
        }

        public List<tbPrm_AccessTypes> GetAccessTypes()
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                return adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccessTypes]").Rows.Cast<DataRow>()
                    .Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<tbPrm_AccessTypes>(row)).ToList();
            }
        }

        public List<clsAccountActiveUser> GetAccountRemovedUsers(int prmAccountID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccountRemovedUsers]", new Dictionary<string, object> { { "@prmAccountID", prmAccountID } });
                return dt.Rows.Cast<DataRow>().Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<clsAccountActiveUser>(row)).ToList();
            }
        }

        private bool isAccountAdmin(int prmAccountID, int prmUserID)
        {
            return GetAccountActiveUsers(prmAccountID).Any(user => user.ID == prmUserID && user.AccessTypeID == (int)eAccessType.Admin);
        }

        private List<clsValidationNotification> saveAccountUser(int prmUserID, int prmAccountID, int prmAccessTypeID, bool prmIsActive, int prmSessionUserID, bool prmIsAuthorized)
        {
            var lstErrors = new List<clsValidationNotification>();
            if (!prmIsAuthorized)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "AccountID", Message = "AP_User_Accounts_Not_Authorized" });
                return lstErrors;
            }
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                adoContext.ExecuteSp("[WebSecurity].[SaveAccountUser]", new Dictionary<string, object>
                {
                    { "@prmUserID", prmUserID },
                    { "@prmAccountID", prmAccountID },
                    { "@prmAccessTypeID", prmAccessTypeID },
                    { "@prmIsActive", prmIsActive },
                    { "@prmSessionUserID", prmSessionUserID },
                });
            }
            return lstErrors;
        }

        /// <summary>An account admin's changes to its users: a deleted one leaves the account, an updated one gets his access type.</summary>
        public List<clsValidationNotification> SaveAccountActiveUsers(List<clsAccountActiveUser> prmLstAccountUsers, int prmAccountID, int prmSessionUserID)
        {
            var lstErrors = new List<clsValidationNotification>();
            var isAdmin = isAccountAdmin(prmAccountID, prmSessionUserID);
            foreach (var userObj in prmLstAccountUsers.Where(user => user.IsDeleted || user.IsUpdated))
            {
                lstErrors.AddRange(saveAccountUser(userObj.ID, prmAccountID, userObj.AccessTypeID, !userObj.IsDeleted, prmSessionUserID, isAdmin));
            }
            RefreshAllUserAccountsCache();
            return lstErrors;
        }

        /// <summary>A user leaves an account: himself, or by its admin.</summary>
        public List<clsValidationNotification> DeAttachUserFromAccount(int prmUserID, int prmAccountID, int prmSessionUserID)
        {
            var userObj = GetAccountActiveUsers(prmAccountID).FirstOrDefault(user => user.ID == prmUserID);
            var lstErrors = saveAccountUser(prmUserID, prmAccountID, userObj != null ? userObj.AccessTypeID : 0, false, prmSessionUserID,
                userObj != null && (prmUserID == prmSessionUserID || isAccountAdmin(prmAccountID, prmSessionUserID)));
            RefreshAllUserAccountsCache();
            return lstErrors;
        }

        public List<clsValidationNotification> AttachUserToAccount(int prmUserID, int prmAccountID, int prmAccessTypeID, int prmSessionUserID)
        {
            var lstErrors = saveAccountUser(prmUserID, prmAccountID, prmAccessTypeID, true, prmSessionUserID, isAccountAdmin(prmAccountID, prmSessionUserID));
            RefreshAllUserAccountsCache();
            return lstErrors;
        }

        private List<tb_Accounts> getSubAccounts(int prmAccountID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccountSubAccounts]", new Dictionary<string, object> { { "@prmAccountID", prmAccountID } });
                return dt.Rows.Cast<DataRow>().Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<tb_Accounts>(row)).ToList();
            }
        }

        /// <summary>The sub-accounts right below an account that the user reaches.</summary>
        public List<tb_Accounts> GetAccountSubAccounts(int prmUserID, int prmAccountID)
        {
            return GetUserAccounts(prmUserID).Any(account => account.AccountID == prmAccountID) ? getSubAccounts(prmAccountID) : new List<tb_Accounts>();
        }

        /// <summary>The sub-accounts of an account that it administers.</summary>
        public List<tb_Accounts> GetAccountAdminSubAccounts(int prmUserID, int prmAccountID)
        {
            return GetAccountSubAccounts(prmUserID, prmAccountID).Where(account => account.IsAdmin).ToList();
        }

        /// <summary>Puts an account below another (or changes its access type there); an account is not put below itself or one below it.</summary>
        public List<clsValidationNotification> AttachAccountToSubAccount(int prmAccountID, int prmSubAccountID, int prmAccessTypeID)
        {
            var lstErrors = new List<clsValidationNotification>();
            var lstBelow = new List<int> { prmSubAccountID };
            for (int i = 0; i < lstBelow.Count && !lstBelow.Contains(prmAccountID); i++)
            {
                lstBelow.AddRange(getSubAccounts(lstBelow[i]).Select(account => account.AccountID).Where(id => !lstBelow.Contains(id)));
            }
            if (lstBelow.Contains(prmAccountID))
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "SubAccountID", Message = "AP_User_Accounts_Not_Authorized" });
                return lstErrors;
            }
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                adoContext.ExecuteSp("[WebSecurity].[SaveSubAccount]", new Dictionary<string, object>
                {
                    { "@prmAccountID", prmAccountID },
                    { "@prmSubAccountID", prmSubAccountID },
                    { "@prmAccessTypeID", prmAccessTypeID },
                });
            }
            RefreshAllUserAccountsCache();
            return lstErrors;
        }

        public List<clsValidationNotification> UpdateSubAccountsAccessType(int prmAccountID, List<tb_Accounts> prmLstSubAccounts)
        {
            var lstErrors = new List<clsValidationNotification>();
            foreach (var subAccount in prmLstSubAccounts)
            {
                lstErrors.AddRange(AttachAccountToSubAccount(prmAccountID, subAccount.AccountID, subAccount.AccessTypeID));
            }
            return lstErrors;
        }

        public List<clsValidationNotification> DeAttachAccountFromSubAccount(int prmAccountID, int prmSubAccountID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                adoContext.ExecuteSp("[WebSecurity].[DeleteSubAccount]", new Dictionary<string, object>
                {
                    { "@prmAccountID", prmAccountID },
                    { "@prmSubAccountID", prmSubAccountID },
                });
            }
            RefreshAllUserAccountsCache();
            return new List<clsValidationNotification>();
        }

        /// <summary>The accounts that hold the farm.</summary>
        public List<tb_Accounts> GetAllGatewayAccounts(string prmGatewayCode)
        {
            return loadUsersAccounts(null).Select(item => item.Item3).Where(account => account.LstGateways.Any(gateway => string.Equals(gateway.GatewayCode, prmGatewayCode, StringComparison.OrdinalIgnoreCase)))
                .GroupBy(account => account.AccountID).Select(accounts => accounts.First()).ToList();
        }

        #endregion

        #region Gateways

        /// <summary>Reloads, for every user, the farms his accounts reach (each with its strongest access type).</summary>
        public void RefreshAllUserAccountsCache()
        {
            var dicNew = new ConcurrentDictionary<int, ConcurrentDictionary<string, tb_RegisteredGateways>>();
            foreach (var item in loadUsersAccounts(null).OrderBy(item => item.Item3.AccessTypeID))
            {
                var dicGateways = dicNew.GetOrAdd(item.Item1, id => new ConcurrentDictionary<string, tb_RegisteredGateways>(StringComparer.OrdinalIgnoreCase));
                foreach (var gateway in item.Item3.LstGateways)
                {
                    dicGateways.TryAdd(gateway.GatewayCode, gateway);
                }
            }
            dicUsersRegisteredGateways = dicNew;
            IsLoadAllUserAccountsComplete = true;
        }

        public bool TryGetDicRegisteredGatewayByUserId(int prmUserID, out ConcurrentDictionary<string, tb_RegisteredGateways> outDicRegisteredGateway)
        {
            if (!IsLoadAllUserAccountsComplete)
            {
                RefreshAllUserAccountsCache();
            }
            if (dicUsersRegisteredGateways.TryGetValue(prmUserID, out outDicRegisteredGateway))
            {
                foreach (var gateway in outDicRegisteredGateway.Values)
                {
                    clsGatewayConnections gatewayObj;
                    dicGatewayConnections.TryGetValue(gateway.GatewayCode, out gatewayObj);
                    gateway.GatewayConnectionsObj = gatewayObj;
                    gateway.IsScanning = gatewayObj != null && gatewayObj.CommandHelpers != null && gatewayObj.CommandHelpers.GatewayInfo != null && gatewayObj.CommandHelpers.GatewayInfo.IsScanning;
                }
                return true;
            }
            return false;
        }

        public bool TryGetRegisteredGatewayByUserIdAndGatewayName(int prmUserID, string prmGetwayName, out tb_RegisteredGateways outRegisteredGateway)
        {
            ConcurrentDictionary<string, tb_RegisteredGateways> dicGateways;
            outRegisteredGateway = null;
            return prmGetwayName != null && TryGetDicRegisteredGatewayByUserId(prmUserID, out dicGateways) && dicGateways.TryGetValue(prmGetwayName, out outRegisteredGateway);
        }

        public eAccessType GetFarmAccessType(int prmUserID, string prmGatewayCode)
        {
            tb_RegisteredGateways gatewayObj;
            return TryGetRegisteredGatewayByUserIdAndGatewayName(prmUserID, prmGatewayCode, out gatewayObj) ? gatewayObj.AccessType : eAccessType.NotAuthorized;
        }

        /// <summary>The gateway of that code joins (or joins again) on a SignalR connection: its connection object, kept by its code.</summary>
        public clsGatewayConnections RegisterGateway(clsGatewayInfo prmGatewayInfo, string prmConnectionId)
        {
            var gatewayObj = dicGatewayConnections.GetOrAdd(prmGatewayInfo.GatewayName, name => new clsGateway_WebAppBL() { GatewayName = name });
            gatewayObj.GatewayAliasName = prmGatewayInfo.GatewayAliasName;
            gatewayObj.GatewayToken = prmGatewayInfo.GatewayToken;
            gatewayObj.GatewayVersion = prmGatewayInfo.GatewayVersion;
            gatewayObj.GatewayType = prmGatewayInfo.GatewayType;
            gatewayObj.CommandHelpers.GatewayInfo = prmGatewayInfo;
            gatewayObj.AddSignalRConnection(prmConnectionId);
            return gatewayObj;
        }

        public bool TryGetGatewayConnectionObj(string prmGetwayName, out clsGatewayConnections outGatewayConnectionsObj)
        {
            outGatewayConnectionsObj = null;
            return prmGetwayName != null && dicGatewayConnections.TryGetValue(prmGetwayName, out outGatewayConnectionsObj);
        }

        public List<clsGatewayConnections> GetAllGatewayConnections()
        {
            return dicGatewayConnections.Values.ToList();
        }

        public List<clsGatewayConnections> GetLstGatewayConnectionsByUserID(int prmUserID)
        {
            ConcurrentDictionary<string, tb_RegisteredGateways> dicGateways;
            var lstConnections = new List<clsGatewayConnections>();
            if (TryGetDicRegisteredGatewayByUserId(prmUserID, out dicGateways))
            {
                lstConnections.AddRange(dicGateways.Values.Where(gateway => gateway.GatewayConnectionsObj != null).Select(gateway => gateway.GatewayConnectionsObj));
            }
            return lstConnections;
        }

        public void SetGatewayIsScanningFlag(string prmGatewayName, bool prmIsScanning)
        {
            clsGatewayConnections gatewayObj;
            if (TryGetGatewayConnectionObj(prmGatewayName, out gatewayObj) && gatewayObj.CommandHelpers != null && gatewayObj.CommandHelpers.GatewayInfo != null)
            {
                gatewayObj.CommandHelpers.GatewayInfo.IsScanning = prmIsScanning;
            }
        }

        #endregion
    }
}
