using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Security;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;

namespace DalraZo.GatewayBL
{
    /// <summary>
    /// The gateway's own stored data (clsMngIns_GatewayData): one file per component in clsMngStat_AppSettings.GatewayDBFolder,
    /// JSON encrypted with saveToFileSecret (clsMngStat_StringCipher), with a backup copy; the farm's local users and their logins;
    /// the combox serial number; the gateway's event log in its database.
    /// In the gateway's namespace, which all its callers (DalraZoGatewayBL, DalraZoTestCommboxBL, DalraZoWebSite) import.
    /// </summary>
    public static class clsMngStat_GatewayDB
    {
        public const string C_dataFileBackupExtesion = ".bak";
        private const string C_ComboxSerialNumberFileName = "ComboxSerialNumber.txt";
        private const string C_AlarmSettingsFileName = "GatewayData_AlarmSettings.dat";
        private const string C_DatabaseFileName = "GatewayDB.sdf";

        public static string saveToFileSecret = "DalraZo.GatewayDB";

        private static readonly object _syncObj = new object();

        public static string AppVersion { get; set; }
        public static clsMngIns_Log LogManagerObj { get; set; }
        public static clsMngIns_GatewayData GatewayData { get; private set; }
        public static clsAlarmSettings AlarmSettingsObj { get; private set; }
        public static string ComboxSerialNumber { get; private set; }
        public static string LogsTableName { get { return @"[VelvonoWeb].[tb_LogEvents]"; } }

        public static bool IsGatewayActivated
        {
            get { return GatewayData != null && GatewayData.GatewayData_UserSettings != null && GatewayData.GatewayData_UserSettings.IsActivated; }
        }

        public static string DbFolder
        {
            get
            {
                string folder = string.IsNullOrWhiteSpace(clsMngStat_AppSettings.GatewayDBFolder) ? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GatewayDB") : clsMngStat_AppSettings.GatewayDBFolder;
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        /// <summary>The gateway database's connection string: GatewayDBConnectionString, its "{0}" the database file in the data folder.</summary>
        public static string DbConnectionString
        {
            get { return string.Format(clsMngStat_AppSettings.GatewayDBConnectionString ?? string.Empty, Path.Combine(DbFolder, C_DatabaseFileName)); }
        }

        /// <summary>The unified data file of the older versions (clsUnifiedGatewayData), read once by the convert process.</summary>
        public static string OldGatewayDataFileName
        {
            get { return Path.Combine(DbFolder, "GatewayData.dat"); }
        }

        public static string GetSecretKey()
        {
            return saveToFileSecret;
        }

        #region Files

        private static string getComponentFileName(eGatewayDBComponents prmComponent)
        {
            switch (prmComponent)
            {
                case eGatewayDBComponents.GatewayDBComponent_UserSettings: return Path.Combine(DbFolder, "GatewayData_UserSettings.dat");
                case eGatewayDBComponents.GatewayDBComponent_SystemSettings: return Path.Combine(DbFolder, "GatewayData_SystemSettings.dat");
                case eGatewayDBComponents.GatewayDBComponent_RuntimeData: return Path.Combine(DbFolder, "GatewayData_Runtime.dat");
                case eGatewayDBComponents.GatewayDBComponent_ExternalDevices: return Path.Combine(DbFolder, "GatewayData_ExternalDevices.dat");
            }
            throw new ArgumentException("No data file for " + prmComponent);
        }

        private static readonly eGatewayDBComponents[] _fileComponents = new eGatewayDBComponents[]
        {
            eGatewayDBComponents.GatewayDBComponent_UserSettings,
            eGatewayDBComponents.GatewayDBComponent_SystemSettings,
            eGatewayDBComponents.GatewayDBComponent_RuntimeData,
            eGatewayDBComponents.GatewayDBComponent_ExternalDevices
        };

        private static void writeEncrypted(string prmFileName, object prmObj, bool prmIsWriteBackup)
        {
            string encrypted = clsMngStat_StringCipher.Encrypt(clsHelperMngStat_Serialization.JsonSerializeNewton(prmObj), saveToFileSecret);
            File.WriteAllText(prmFileName, encrypted);
            if (prmIsWriteBackup)
            {
                File.WriteAllText(prmFileName + C_dataFileBackupExtesion, encrypted);
            }
        }

        /// <summary>The file's decrypted text, or its backup's where the file is missing or unreadable; null where neither reads.</summary>
        private static string readDecrypted(string prmFileName)
        {
            foreach (string fileName in new[] { prmFileName, prmFileName + C_dataFileBackupExtesion })
            {
                try
                {
                    if (File.Exists(fileName))
                    {
                        return clsMngStat_StringCipher.Decrypt(File.ReadAllText(fileName), saveToFileSecret);
                    }
                }
                catch (Exception ex)
                {
                    if (LogManagerObj != null)
                        LogManagerObj.AddExceptionMessageToLog(ex, "clsMngStat_GatewayDB.readDecrypted: " + fileName);
                }
            }
            return null;
        }

        private static object getComponent(clsMngIns_GatewayData prmGatewayData, eGatewayDBComponents prmComponent)
        {
            return prmComponent == eGatewayDBComponents.GatewayDBComponent_ExternalDevices ? prmGatewayData.GatewayData_ExternalDevices : prmGatewayData.GetComponentObject(prmComponent);
        }

        /// <summary>Loads the serial number and every data component; a component without a readable file gets its defaults and is written.</summary>
        public static void LoadDB()
        {
            lock (_syncObj)
            {
                ComboxSerialNumber = GetComboxSerialNumber();
                clsMngIns_GatewayData gatewayData = new clsMngIns_GatewayData(ComboxSerialNumber);
                foreach (eGatewayDBComponents component in _fileComponents)
                {
                    clsMngIns_GatewayData defaults = new clsMngIns_GatewayData(ComboxSerialNumber);
                    string text = readDecrypted(getComponentFileName(component));
                    if (text != null)
                    {
                        gatewayData.ConvertDataFileJsonStringToObject(text, component);
                    }
                    if (getComponent(gatewayData, component) == null)
                    {
                        gatewayData.ConvertDataFileJsonStringToObject(clsHelperMngStat_Serialization.JsonSerializeNewton(getComponent(defaults, component)), component);
                        writeEncrypted(getComponentFileName(component), getComponent(gatewayData, component), true);
                    }
                }
                string alarmSettingsText = readDecrypted(Path.Combine(DbFolder, C_AlarmSettingsFileName));
                AlarmSettingsObj = alarmSettingsText == null ? null : clsHelperMngStat_Serialization.JsonDeserializeNewton<clsAlarmSettings>(alarmSettingsText);
                GatewayData = gatewayData;
            }
        }

        public static clsMngIns_GatewayData GetGatewayData()
        {
            if (GatewayData == null)
            {
                LoadDB();
            }
            return GatewayData;
        }

        public static void SaveDataToFile(eGatewayDBComponents prmComponent, bool prmIsWriteBackup = false)
        {
            SaveDataToFileAfterConvert(GetGatewayData(), prmIsWriteBackup, prmComponent);
        }

        /// <summary>Writes the data's components (all, or the one named) to their files and makes it the gateway's data.</summary>
        public static void SaveDataToFileAfterConvert(clsMngIns_GatewayData prmGatewayData, bool prmIsWriteBackup, eGatewayDBComponents prmComponent = eGatewayDBComponents.AllComponents)
        {
            lock (_syncObj)
            {
                foreach (eGatewayDBComponents component in _fileComponents)
                {
                    object componentObj = getComponent(prmGatewayData, component);
                    if ((prmComponent == eGatewayDBComponents.AllComponents || prmComponent == component) && componentObj != null)
                    {
                        writeEncrypted(getComponentFileName(component), componentObj, prmIsWriteBackup);
                    }
                }
                GatewayData = prmGatewayData;
            }
        }

        #endregion

        #region Combox and gateway

        public static string GetComboxSerialNumber()
        {
            string fileName = Path.Combine(DbFolder, C_ComboxSerialNumberFileName);
            return File.Exists(fileName) ? File.ReadAllText(fileName).Trim() : string.Empty;
        }

        public static void SaveComboxSerialNumber(string prmSerialNumber)
        {
            File.WriteAllText(Path.Combine(DbFolder, C_ComboxSerialNumberFileName), prmSerialNumber ?? string.Empty);
            ComboxSerialNumber = prmSerialNumber;
            clsGatewayData_UserSettings userSettings = GetGatewayData().GatewayData_UserSettings;
            if (string.IsNullOrEmpty(userSettings.GatewayToken))
                userSettings.GatewayToken = prmSerialNumber;
            if (string.IsNullOrEmpty(userSettings.GatewayName))
                userSettings.GatewayName = prmSerialNumber;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
        }

        /// <summary>Back to a new gateway's data (the serial number stays).</summary>
        public static void ResetCommboxDatabase()
        {
            lock (_syncObj)
            {
                foreach (eGatewayDBComponents component in _fileComponents)
                {
                    File.Delete(getComponentFileName(component));
                    File.Delete(getComponentFileName(component) + C_dataFileBackupExtesion);
                }
                File.Delete(Path.Combine(DbFolder, C_AlarmSettingsFileName));
                GatewayData = null;
            }
            LoadDB();
        }

        public static void ResetCommboxUsers()
        {
            GetGatewayData().GatewayData_UserSettings.DicUsers = new ConcurrentDictionary<int, clsFarmUser>();
            GatewayData.GatewayData_UserSettings.DicUsersComparisonSettings = new ConcurrentDictionary<int, ConcurrentDictionary<string, object>>();
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
        }

        public static bool SaveGateway(clsGatewayInfo prmGatewayInfo)
        {
            // an activated gateway stays activated, whatever form its settings come from
            prmGatewayInfo.IsActivated = prmGatewayInfo.IsActivated || IsGatewayActivated;
            GetGatewayData().ConvertFromOldGatewayInfoDataStructure(prmGatewayInfo);
            GatewayData.UpdateUnifiedGatewayInfo();
            SaveDataToFile(eGatewayDBComponents.AllComponents, true);
            return true;
        }

        public static void SaveGatewayAccounts(List<tb_Accounts> prmLstAccounts)
        {
            GetGatewayData().GatewayData_UserSettings.DicAccounts = new ConcurrentDictionary<int, tb_Accounts>((prmLstAccounts ?? new List<tb_Accounts>()).ToDictionary(account => account.AccountID));
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
        }

        public static void SetIsHouseScanActivated(string prmGatewayName)
        {
            GetGatewayData().GatewayData_RuntimeData.IsHouseScanActivated = true;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_RuntimeData);
        }

        public static void SetMaxHousesToScan(string prmGatewayName, int prmMaxHousesToScan)
        {
            GetGatewayData().GatewayData_RuntimeData.MaxHousesToScan = prmMaxHousesToScan;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_RuntimeData);
        }

        public static void SaveCollectData(DalraZo.Core.Collect.clsCollectSettings prmCollectSettings)
        {
            GetGatewayData().GatewayData_UserSettings.CollectDataObj = prmCollectSettings;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
        }

        public static void SaveAlarmSettings(clsAlarmSettings prmAlarmSettingsObj)
        {
            writeEncrypted(Path.Combine(DbFolder, C_AlarmSettingsFileName), prmAlarmSettingsObj, true);
            AlarmSettingsObj = prmAlarmSettingsObj;
        }

        public static List<clsValidationNotification> SaveExternalDevicesData(Dictionary<string, string> prmDicParams)
        {
            List<clsValidationNotification> lstNotifications = new List<clsValidationNotification>();
            if (prmDicParams == null || prmDicParams.Count == 0)
            {
                lstNotifications.Add(new clsValidationNotification("ExternalDevices", "AP_General_Invalid_Input"));
                return lstNotifications;
            }
            DalraZo.Core.GatewayDB.clsGatewayData_ExternalDevices externalDevices = GetGatewayData().GatewayData_ExternalDevices;
            foreach (KeyValuePair<string, string> item in prmDicParams)
            {
                externalDevices.DicExternalDevicesInfo[item.Key] = item.Value;
            }
            externalDevices.LastSaveDT = DateTime.Now;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_ExternalDevices, true);
            return lstNotifications;
        }

        #endregion

        #region Users

        private static ConcurrentDictionary<int, clsFarmUser> dicUsers
        {
            get { return GetGatewayData().GatewayData_UserSettings.DicUsers; }
        }

        private static clsCheckLoginResult createLoginResult(clsFarmUser prmUser)
        {
            if (prmUser == null)
            {
                return new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.UserAndPasswordNotFound };
            }
            prmUser.LastLoginDT = DateTime.Now;
            clsFarmUser loggedInUser = prmUser.Clone();
            loggedInUser.UserToken = Guid.NewGuid().ToString();
            loggedInUser.GatewayName = GatewayData.GatewayData_UserSettings.GatewayName;
            loggedInUser.Password = null;
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings);
            return new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.Ok, FarmUser = loggedInUser };
        }

        /// <summary>An active user of that name (any case) and password.</summary>
        public static clsCheckLoginResult CheckLogin(string prmUserName, string prmPassword)
        {
            if (string.IsNullOrWhiteSpace(prmUserName) || string.IsNullOrEmpty(prmPassword))
            {
                return new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.InvalidInput };
            }
            clsFarmUser user = dicUsers.Values.FirstOrDefault(item => item.IsActive && string.Equals(item.UserName, prmUserName.Trim(), StringComparison.OrdinalIgnoreCase) && item.Password == prmPassword);
            return createLoginResult(user);
        }

        /// <summary>The farm's admin (created on a gateway without users), or the user of that name, logged in without a password.</summary>
        public static clsCheckLoginResult AutoLogin(string prmUserName = null)
        {
            clsFarmUser user;
            if (!string.IsNullOrWhiteSpace(prmUserName))
            {
                user = dicUsers.Values.FirstOrDefault(item => item.IsActive && string.Equals(item.UserName, prmUserName.Trim(), StringComparison.OrdinalIgnoreCase));
            }
            else
            {
                user = dicUsers.Values.Where(item => item.IsFarmAdmin).OrderBy(item => item.ID).FirstOrDefault();
                if (user == null)
                {
                    user = new clsFarmUser() { ID = getNextUserID(), UserName = "admin", DisplayName = "admin", IsFarmAdmin = true, IsActive = true, CreatedDT = DateTime.Now };
                    dicUsers[user.ID] = user;
                }
            }
            return createLoginResult(user);
        }

        private static int getNextUserID()
        {
            return dicUsers.Count == 0 ? 1 : dicUsers.Keys.Max() + 1;
        }

        /// <summary>The stored users, without their passwords.</summary>
        public static List<clsFarmUser> GetFarmUsers()
        {
            return dicUsers.Values.OrderBy(user => user.ID).Select(user =>
            {
                clsFarmUser copy = user.Clone();
                copy.Password = null;
                return copy;
            }).ToList();
        }

        public static List<clsFarmUser> GetLocalUsers()
        {
            return GetFarmUsers();
        }

        private static List<clsValidationNotification> validateUser(clsFarmUser prmUser, bool prmIsNew)
        {
            List<clsValidationNotification> lstNotifications = new List<clsValidationNotification>();
            if (string.IsNullOrWhiteSpace(prmUser.UserName))
            {
                lstNotifications.Add(new clsValidationNotification("UserName", "AP_Validation_Required_Field"));
            }
            else if (dicUsers.Values.Any(item => item.ID != prmUser.ID && string.Equals(item.UserName, prmUser.UserName.Trim(), StringComparison.OrdinalIgnoreCase)))
            {
                lstNotifications.Add(new clsValidationNotification("UserName", "AP_Validation_UserName_Exists"));
            }
            if ((prmIsNew || !string.IsNullOrEmpty(prmUser.Password)) && (prmUser.Password ?? string.Empty).Length < clsMngStat_AppSettings.MinimumPasswordLength)
            {
                lstNotifications.Add(new clsValidationNotification("Password", "AP_Validation_Password_Too_Short"));
            }
            if (!string.IsNullOrEmpty(prmUser.ConfirmPassword) && prmUser.ConfirmPassword != prmUser.Password)
            {
                lstNotifications.Add(new clsValidationNotification("ConfirmPassword", "AP_Validation_Password_Not_Match"));
            }
            return lstNotifications;
        }

        /// <summary>Stores a user's details; a new password only where one is given; the contacts only where asked.</summary>
        private static void storeUser(clsFarmUser prmUser, bool prmIsSaveCommunicatorContacts)
        {
            clsFarmUser stored;
            if (!dicUsers.TryGetValue(prmUser.ID, out stored))
            {
                stored = new clsFarmUser() { ID = prmUser.ID, CreatedDT = DateTime.Now, IsActive = true };
                dicUsers[prmUser.ID] = stored;
            }
            stored.UserName = prmUser.UserName.Trim();
            stored.DisplayName = string.IsNullOrWhiteSpace(prmUser.DisplayName) ? stored.UserName : prmUser.DisplayName;
            stored.IsFarmAdmin = prmUser.IsFarmAdmin;
            stored.IsActive = prmUser.IsActive;
            stored.Language = prmUser.Language;
            stored.PhoneNumber = prmUser.PhoneNumber;
            stored.EmailAddress = prmUser.EmailAddress;
            stored.IsFeedStandByActive = prmUser.IsFeedStandByActive;
            stored.FeedStandByIntervalInMinutes = prmUser.FeedStandByIntervalInMinutes;
            if (prmUser.UnitConverterSettings != null)
                stored.UnitConverterSettings = prmUser.UnitConverterSettings;
            if (!string.IsNullOrEmpty(prmUser.Password))
                stored.Password = prmUser.Password;
            if (prmIsSaveCommunicatorContacts && prmUser.LstContacts != null)
                stored.LstContacts = prmUser.LstContacts;
            stored.UpdatedDT = DateTime.Now;
        }

        public static clsHelper_ServiceSaveReponse SaveFarmUser(clsFarmUser prmFarmUser, bool prmIsSaveCommunicatorContacts = false)
        {
            bool isNew = prmFarmUser.ID == 0 || !dicUsers.ContainsKey(prmFarmUser.ID);
            List<clsValidationNotification> lstNotifications = validateUser(prmFarmUser, isNew && prmFarmUser.ID == 0);
            if (lstNotifications.Count == 0)
            {
                if (prmFarmUser.ID == 0)
                    prmFarmUser.ID = getNextUserID();
                storeUser(prmFarmUser, prmIsSaveCommunicatorContacts);
                SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
            }
            return new clsHelper_ServiceSaveReponse(prmFarmUser.ID, lstNotifications);
        }

        /// <summary>Adds, changes and (IsMarkedForRemove) removes the local users; nothing is stored where one of them is invalid.</summary>
        public static List<clsValidationNotification> SaveLocalUsers(List<clsFarmUser> prmLstUsers)
        {
            List<clsValidationNotification> lstNotifications = new List<clsValidationNotification>();
            foreach (clsFarmUser user in prmLstUsers.Where(item => !item.IsMarkedForRemove))
            {
                lstNotifications.AddRange(validateUser(user, user.ID == 0));
            }
            if (lstNotifications.Count == 0)
            {
                foreach (clsFarmUser user in prmLstUsers)
                {
                    clsFarmUser removed;
                    if (user.IsMarkedForRemove)
                    {
                        dicUsers.TryRemove(user.ID, out removed);
                        continue;
                    }
                    if (user.ID == 0)
                        user.ID = getNextUserID();
                    storeUser(user, false);
                }
                SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
            }
            return lstNotifications;
        }

        /// <summary>Removes a user; the farm's admin stays.</summary>
        public static clsHelper_ServiceSaveReponse DeleteFarmUser(int prmUserID)
        {
            List<clsValidationNotification> lstNotifications = new List<clsValidationNotification>();
            clsFarmUser user;
            if (!dicUsers.TryGetValue(prmUserID, out user))
            {
                lstNotifications.Add(new clsValidationNotification("ID", "AP_Validation_User_Not_Found"));
            }
            else if (user.IsFarmAdmin)
            {
                lstNotifications.Add(new clsValidationNotification("ID", "AP_General_Not_Authorized"));
            }
            else
            {
                dicUsers.TryRemove(prmUserID, out user);
                ConcurrentDictionary<string, object> removedSettings;
                GatewayData.GatewayData_UserSettings.DicUsersComparisonSettings.TryRemove(prmUserID, out removedSettings);
                SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings, true);
            }
            return new clsHelper_ServiceSaveReponse(prmUserID, lstNotifications);
        }

        public static List<clsValidationNotification> SaveUserComparisonSettings(int prmUserID, ConcurrentDictionary<string, object> prmDicUserComparisonSettings)
        {
            GetGatewayData().GatewayData_UserSettings.DicUsersComparisonSettings[prmUserID] = prmDicUserComparisonSettings ?? new ConcurrentDictionary<string, object>();
            SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings);
            return new List<clsValidationNotification>();
        }

        public static ConcurrentDictionary<string, object> GetUserComparisonSettings(int prmUserID)
        {
            ConcurrentDictionary<string, object> result;
            return GetGatewayData().GatewayData_UserSettings.DicUsersComparisonSettings.TryGetValue(prmUserID, out result) ? result : new ConcurrentDictionary<string, object>();
        }

        #endregion

        #region Event log

        /// <summary>A page of the gateway's event log (the database's GetLogEvents procedure): the total rows, then the page's rows.</summary>
        public static clsResponsePageData GetLogEvents(int prmPageNumber, int prmPageSize, string prmSortDirection, string prmSortColumn, string prmGatewayName,
            DateTime? prmTimeStampFrom, DateTime? prmTimeStampTo, int prmEventID, int prmSubEventID, string prmUserName, string prmCommandID, string prmLanguageName)
        {
            clsResponsePageData retObj = new clsResponsePageData() { PageDataTable = new DataTable() };
            Dictionary<string, object> dicParams = new Dictionary<string, object>
            {
                { "@PageSize", prmPageSize > 0 ? prmPageSize : 50 },
                { "@PageNumber", prmPageNumber > 0 ? prmPageNumber : 1 },
                { "@SortDirection", string.IsNullOrWhiteSpace(prmSortDirection) ? "DESC" : prmSortDirection.ToUpper() },
                { "@SortColumn", string.IsNullOrWhiteSpace(prmSortColumn) ? "TimeStamp" : prmSortColumn },
                { "@GatewayName", prmGatewayName ?? string.Empty },
                { "@TimeStampFrom", prmTimeStampFrom.HasValue ? (object)prmTimeStampFrom.Value : string.Empty },
                { "@TimeStampTo", prmTimeStampTo.HasValue ? (object)prmTimeStampTo.Value : string.Empty },
                { "@UserName", prmUserName ?? string.Empty },
                { "@CommandID", prmCommandID ?? string.Empty },
                // the gateway keeps its log actions as a list (clsMngStat_LogActions.Init), handed on in the procedure's XML form
                { "@LowLevelEventTypeIDs", new System.Xml.Linq.XElement("Root", clsMngStat_LogActions.GetLogActionIDsStr(prmSubEventID, prmEventID).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(id => new System.Xml.Linq.XElement("Item", new System.Xml.Linq.XAttribute("LowLevelEventTypeID", id)))).ToString() }
            };
            using (clsHelperMngIns_AdoDataSet adoContext = new clsHelperMngIns_AdoDataSet(DbConnectionString))
            {
                DataSet ds = adoContext.ExecuteSpDataSet("[VelvonoWeb].[GetLogEvents]", dicParams);
                int totalRows;
                if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0 && int.TryParse(ds.Tables[0].Rows[0][0].ToString(), out totalRows))
                    retObj.TotalRows = totalRows;
                if (ds.Tables.Count > 1)
                    retObj.PageDataTable = ds.Tables[1];
            }
            return retObj;
        }

        public static clsResponseDataTable GetSpecificRequestEventLogs(string prmSpecificRequestID, string prmLanguageName)
        {
            using (clsHelperMngIns_AdoDataSet adoContext = new clsHelperMngIns_AdoDataSet(DbConnectionString))
            {
                return new clsResponseDataTable()
                {
                    Data = adoContext.ExecuteSpDataTable("[VelvonoWeb].[GetSpecificRequestEventLogs]", new Dictionary<string, object> { { "@SignalR_Request_RequestID", prmSpecificRequestID } })
                };
            }
        }

        #endregion
    }
}
