/*
 * Moves alarm-system data between the gateway, the communicator service and the web server.
 * Outgoing gateway data such as users, alarm settings, settings and houses to scan is built into
 * DataSets, encrypted with clsCryptoHelper and sent as a query string to AlarmSystemURL, which
 * answers with JSON. SetData takes incoming encrypted data, decrypts it and passes it to
 * subscribers of the static events, or forwards email alarms to the web server. After email alarms
 * are posted, a flag and a lock allow only one background task at a time; that task waits, reads
 * back the sent-email history, passes it to the communicator and clears the old history. Init must
 * run first, because every catch block that logs uses the stored log manager.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Core;
using System.Net;
using System.Threading.Tasks;
using System.Data;
using DalraZo.Contract;
using DalraZo.Helpers.Reflactions;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Helpers.Validation;
using Newtonsoft.Json;
using System.IO;
using DalraZo.Helpers.Services;

namespace DalraZo.GatewayBL.Communicator
{
    /// <summary>
    /// Static Class that manages Data enquiries from Communicator's service
    /// </summary>
    public class clsMngStat_Communicator
    {
        #region ++  Private Shared Fields  ++


        /// <summary>
        /// Manages the logging system of this library
        /// </summary>
        private static DalraZo.Core.clsMngIns_Log logManagerObj;

        /// <summary>
        /// the following property manage if there are email alarms task already pending sagainst the gateway
        /// so if new email alarms are sent in the middle, it will only add them to existing queue
        /// </summary>
        static bool isSendEmailAlarmsPendingTask;

        /// <summary>
        /// guards the access to isSendEmailAlarmsPendingTask
        /// </summary>
        private static readonly object sendEmailAlarmsPendingTaskLock = new object();

        #endregion  --  Private Shared Fields  --




        #region Public Shared Events

        /// <summary>
        /// Event raise when something has change/been set on Power Management data
        /// </summary>
        public static event SetPowerManagementEventHandler OnSetPowerManagement;

        /// <summary>
        /// Event raise when something has change/been set on Hardware Profile data
        /// </summary>
        public static event SetHardwareProfileEventHandler OnSetHardwareProfile;

        /// <summary>
        /// Event raise when something has change/been set on Generator Profile data
        /// </summary>

        public static event SetGeneratorProfileEventHandler OnSetGeneratorProfile;
        #endregion  --  Public Shared Event  --







        #region  --  Public  Shared Methods  --

        /// <summary>
        /// Initialize the static class with param manager Object
        /// </summary>
        /// <param name="prmLogManagerObj"></param>
        public static void Init(DalraZo.Core.clsMngIns_Log prmLogManagerObj)
        {
            // Until this runs, logManagerObj is null, so any catch block below that logs would
            // throw a NullReferenceException instead of returning an error response.
            logManagerObj = prmLogManagerObj;
        }

        /// <summary>
        /// Save AlarmSettings From Gateway and informs Web Server in a comm Alarm (with data concistence - after local save succeed)
        /// </summary>
        /// <param name="prmAlarmSettingsObj"></param>
        public static List<clsValidationNotification> SaveAlarmSettings(DalraZo.Core.clsAlarmSettings prmAlarmSettingsObj)
        {
            // An empty list means the alarm settings were saved locally and also reached the
            // communicator.
            List<clsValidationNotification> lstNotifications = new List<clsValidationNotification>();

            // The local save runs first and is not wrapped in a try block, so if it throws,
            // nothing is sent to the communicator and the exception reaches the caller.
            clsMngStat_GatewayDB.SaveAlarmSettings(prmAlarmSettingsObj);

            // Runs through ExportAlarmSettingsToDataSet and then encrypts the result; a null
            // settings object still produces an encrypted DataSet that has no tables.
            string alarmSettingsDataEncryptedForComm = clsMngStat_Communicator.GetDataEncryptedForComm(eAlarmSystemDataTypes.GatewayAlarmSetting, prmAlarmSettingsObj);
            // SetAlarmSystemNotification catches its own errors and reports them in the response,
            // so a failed send never undoes the local save. It only adds a notification to the
            // returned list.
            if (!clsMngStat_Communicator.SetAlarmSystemNotification(eAlarmSystemDataTypes.Communicator, alarmSettingsDataEncryptedForComm).IsSuccess)
            {
                // The notification is a default instance with no details set. It only signals that
                // the communicator was not informed.
                lstNotifications.Add(new clsValidationNotification());
            }

            return lstNotifications;
        }






        /// <summary>
        /// Recieves new data from Communicator/Web server Service
        /// </summary>
        /// <param name="prmAlarmSystemDataType">Data Type</param>
        /// <param name="prmEncDsDataStr">Data According to Type (Encrypted Dataset string)</param>
        /// <returns>clsAlarmSystemResponse</returns>
        public static clsAlarmSystemResponse SetData(eAlarmSystemDataTypes prmAlarmSystemDataType, string prmEncDsDataStr)
        {
            // This default response is what the caller gets for the profile types and for any type
            // not handled below, which is a no-op.
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();
            // WebServer data is email alarms waiting to be posted. Any exception thrown while
            // posting them is not caught here.
            if (prmAlarmSystemDataType == eAlarmSystemDataTypes.WebServer)
            {
                response = SendEmailAlarmsToWebServer(prmEncDsDataStr);

            }
            else if ((prmAlarmSystemDataType == eAlarmSystemDataTypes.PowerManagement) ||
                (prmAlarmSystemDataType == eAlarmSystemDataTypes.HardwareProfile) ||
                    prmAlarmSystemDataType == eAlarmSystemDataTypes.GeneratorProfile)
            {
                // A payload that decrypts to null or to a DataSet with no tables is ignored
                // without raising an error.
                System.Data.DataSet dsData = clsCryptoHelper.DecryptToDataSet(prmEncDsDataStr);

                if (dsData != null && dsData.Tables.Count > 0)
                {
                    switch (prmAlarmSystemDataType)
                    {
                        case eAlarmSystemDataTypes.PowerManagement:
                            // Raising an event with no subscribers would throw, so each event is
                            // raised only after a null check. Handlers get the decrypted DataSet
                            // unchanged.
                            if (OnSetPowerManagement != null)
                            {
                                OnSetPowerManagement(dsData);
                            }
                            break;
                        case eAlarmSystemDataTypes.HardwareProfile:
                            if (OnSetHardwareProfile != null)
                            {
                                OnSetHardwareProfile(dsData);
                            }
                            break;
                        case eAlarmSystemDataTypes.GeneratorProfile:
                            // Generator profiles arrive as one wide row and are reshaped into
                            // key/value rows before handlers see them. A null result means the
                            // DataSet did not contain exactly one table.
                            dsData = ConvertCommIItable2KeyValueTable(dsData);
                            if (dsData != null)
                            {
                                if (OnSetGeneratorProfile != null)
                                {
                                    OnSetGeneratorProfile(dsData);
                                }
                            }
                            else
                            {
                                // This is not caught inside SetData, so a malformed generator
                                // profile reaches whoever called SetData.
                                throw new InvalidDataException();
                            }
                            break;
                    }
                }
            }

            return response;
        }















        /// <summary>
        /// to convert communicator 2 version DataSet to Key Value Table
        /// </summary>
        /// <param name="dsData"></param>
        /// <returns></returns>
        public static DataSet ConvertCommIItable2KeyValueTable(DataSet dsData)
        {
            // Turns the first row of a single-table DataSet into a two-column key/value table with
            // one row per column, leaving out the ID column.
            DataSet dsKeyValueTable = new DataSet();
            // If there are zero tables or more than one, null is returned, and SetData treats that
            // as invalid data.
            if (dsData.Tables.Count != 1)
            {
                return null;
            }
            // Only the first row is read and any other rows are dropped. A table with no rows
            // makes Rows[0] throw.
            DataTable dtComm2 = dsData.Tables[0];
            DataTable dtKeyValue = new DataTable();
            dtKeyValue.Columns.Add("key");
            dtKeyValue.Columns.Add("value");

            // For example, columns ID, Power and Mode with the row (7, 12, "Auto") give the rows
            // (Power, 12) and (Mode, Auto). Key rows follow the order of the source columns.
            foreach (DataColumn col in dtComm2.Columns)
            {
                if (col.ColumnName != "ID")
                {
                    DataRow newRow = dtKeyValue.NewRow();
                    newRow["key"] = col.ColumnName;
                    newRow["value"] = dtComm2.Rows[0][col.ColumnName];
                    dtKeyValue.Rows.Add(newRow);

                }
            }

            dsKeyValueTable.Tables.Add(dtKeyValue);
            return dsKeyValueTable;
        }


        /// <summary>
        /// GetDataEncryptedForComm
        /// </summary>
        /// <param name="prmAlarmSystemDataType"></param>
        /// <param name="prmStateObj">dataFrom Gateway to Web</param>
        /// <returns>string</returns>
        public static string GetDataEncryptedForComm(DalraZo.Contract.AlarmSystem.Enums.eAlarmSystemDataTypes prmAlarmSystemDataType, object prmStateObj = null)
        {
            // Returns null for any type that has no export case here; otherwise it returns the
            // encrypted form of the exported DataSet.
            string encryptedDataStr = null;
            DataSet rtnDS = null;

            switch (prmAlarmSystemDataType)
            {
                case eAlarmSystemDataTypes.GatewayUser:
                    // A null state object makes the export fall back to the stored active users. A
                    // state object of another type throws an InvalidCastException.
                    rtnDS = ExportUsersToDataSet((clsFarmUser)prmStateObj);
                    break;

                case eAlarmSystemDataTypes.GatewayAlarmSetting:
                    // A null settings object exports an empty DataSet, which still gets encrypted.
                    rtnDS = ExportAlarmSettingsToDataSet((clsAlarmSettings)prmStateObj);
                    break;
                case eAlarmSystemDataTypes.GatewayStartUp:
                case eAlarmSystemDataTypes.StartUpTables: // the names the communicator asks by (ClsConnectToWebApp)
                    // The startup export holds both the Settings table and the HouseNumbersToScan
                    // table.
                    rtnDS = ExportStartupTablesToDataSet();
                    break;

                case eAlarmSystemDataTypes.GatewayHouseCheck:
                case eAlarmSystemDataTypes.GetHouseNumbersToScan:
                    rtnDS = ExportHouseNumbersToScanToDataSet();
                    break;

                case eAlarmSystemDataTypes.GatewaySetting:
                    rtnDS = ExportSettingsToDataSet();
                    break;
                default:
                    break;
            }

            if (rtnDS != null)
            {
                // Every table in the DataSet is encrypted together into a single string, and that
                // string is sent as one query-string value.
                encryptedDataStr = clsCryptoHelper.EncryptFromDataSet(rtnDS);
            }

            return encryptedDataStr;

        }

        /// <summary>
        /// To Merge multiple DataSets
        /// </summary>
        /// <returns></returns>
        private static DataSet ExportStartupTablesToDataSet()
        {
            // The two source tables have different names, so the merge leaves two separate tables
            // in one DataSet: Settings and HouseNumbersToScan.
            System.Data.DataSet rtnDs = new System.Data.DataSet();
            System.Data.DataSet tmpDS = ExportSettingsToDataSet();
            rtnDs.Merge(tmpDS);

            tmpDS = ExportHouseNumbersToScanToDataSet();
            rtnDs.Merge(tmpDS);

            return rtnDs;

        }






        /// <summary>
        /// To Get all settings table
        /// </summary>
        /// <returns></returns>
        private static DataSet ExportSettingsToDataSet()
        {
            System.Data.DataSet rtnDs = new System.Data.DataSet();

            // Has the same key/value shape as the generator-profile conversion. At present it
            // holds one row, FarmName, taken from the gateway alias name.
            DataTable dtSettings = new DataTable("Settings");
            dtSettings.Columns.Add("key");
            dtSettings.Columns.Add("value");

            DataRow dr = dtSettings.NewRow();

            dr["key"] = "FarmName";
            dr["value"] = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayAliasName;
            dtSettings.Rows.Add(dr);

            rtnDs.Tables.Add(dtSettings);

            return rtnDs;
        }







        /// <summary>
        /// This method gets DataTable structures and returns a list of returns a list of clsContact 
        /// </summary>
        /// <param name="dtUsers">User's Table</param>
        /// <returns>List of type clsContact</returns>
        public static List<object> ExportDataSetToUsers(DataTable dtUsers)
        {
            // Rebuilds clsContact objects from an Operators-style table. Priority comes from row
            // order, so the first row gets 1, the second gets 2, and so on.
            List<object> users = new List<object>();
            int contactPriority = 1;

            foreach (DataRow drContact in dtUsers.Rows)
            {
                clsContact conatct = new clsContact();

                conatct.Priority = contactPriority++;
                // If there is no IsActive column, every contact counts as active. If there is one,
                // only the text "1" counts as active.
                conatct.IsActive = (!dtUsers.Columns.Contains("IsActive") || drContact["IsActive"].ToString() == "1");
                // Name, Email, FromTime, ToTime and Language are cast directly to string, so a
                // missing column or a DBNull value throws and stops the whole conversion.
                conatct.DisplayName = (string)drContact["Name"];
                try
                {
                    // The phone and SMS numbers are optional. A missing column or a value that is
                    // not a string leaves the property unset instead of failing the row.
                    conatct.PhoneNumber = (string)drContact["PhoneNumber"];
                }
                catch { }
                try
                {
                    conatct.Mobile = (string)drContact["SMSNumber"];
                }
                catch { }
                conatct.EmailAddress = (string)drContact["Email"];

                conatct.AlarmNotificationFrom = (string)drContact["FromTime"];
                conatct.AlarmNotificationTo = (string)drContact["ToTime"];
                // Any window other than the full day 00:00–24:00 marks the contact as
                // time-limited. For example, FromTime "08:00" with ToTime "24:00" sets the flag.
                if (conatct.AlarmNotificationFrom != "00:00" || conatct.AlarmNotificationTo != "24:00")
                {
                    conatct.IsAlarmNotificationTimeLimited = true;
                }
                conatct.Language = (string)drContact["Language"];
                conatct.IsResetAlarmPermission = drContact["ResetMaster"].ToString() == "1";
                conatct.IsRecievesStatusReport = (drContact["StatusReportMember"].ToString() == "1");

                // Each channel flag set to "1" adds its notification type to the list. A contact
                // can end up with several channels or none at all.
                if (drContact["SendToVoiceMsg"].ToString() == "1")
                {
                    conatct.LstAlarmNotificationTypes.Add((int)eAlarmNotificationTypes.SystemPhoneCall);
                }

                if (drContact["SendToTextMsg"].ToString() == "1")
                {
                    conatct.LstAlarmNotificationTypes.Add((int)eAlarmNotificationTypes.TextMessage);
                }

                if (drContact["SendToEmailMsg"].ToString() == "1")
                {
                    conatct.LstAlarmNotificationTypes.Add((int)eAlarmNotificationTypes.Email);
                }

                // Unlike the other flags, push notification and the day columns are tested against
                // the text "true" and not "1".
                if (drContact["Push_Notification"].ToString() == "true")
                {
                    conatct.LstAlarmNotificationTypes.Add((int)eAlarmNotificationTypes.PushNotification);
                }

                try
                {
                    // ToString on a DBNull value gives an empty string, so this catch only matters
                    // when the PinCode column is missing.
                    conatct.PinCodeForInCalls = drContact["PinCode"]?.ToString();
                }
                catch { }
                // This read is not inside a try block, so a table without a CallBeforeTextMsg
                // column throws here.
                conatct.CallBeforeTextMsg = drContact["CallBeforeTextMsg"]?.ToString() == "1";


                // Days are numbered 1 to 7 and read from columns Day1 to Day7. For example, Day2
                // and Day5 set to "true" give the list {2, 5}.
                for (int evekyDay = 1; evekyDay <= 7; evekyDay++)
                {
                    if (drContact["Day" + evekyDay].ToString() == "true")
                    {
                        conatct.LstAlarmNotificationWeekDays.Add(evekyDay);
                    }
                }

                users.Add(conatct);
            }
            return users;


        }


        /// <summary>
        /// This method gets a clsFarmUser (or the stored users) and returns their contacts as a DataSet
        /// </summary>
        /// <param name="dataFromWeb">Data received from web (Contacts may be null)</param>
        /// <returns>DataSet</returns>
        private static DataSet ExportUsersToDataSet(clsFarmUser dataFromWeb)
        {
            // Given a user, this exports that user's contacts as they are, including inactive ones
            // and in list order. Given null, it collects the contacts of all stored users, keeps
            // only active ones and sorts them by Priority.
            DataSet rtnDs = new System.Data.DataSet();
            List<clsContact> users = null;

            if (dataFromWeb != null)
            {
                // If the user has a null contact list, the result is an Operators table with
                // columns but no rows.
                users = dataFromWeb.LstContacts;
            }
            else
            {
                if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers.Values.Any())
                {
                    //should send only where IsActive
                    users = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers.Values.SelectMany(e => e.LstContacts).Where(e => e.IsActive == true).OrderBy(e => e.Priority).ToList();
                }
            }

            // The table is named Operators, and its column names are the ones ExportDataSetToUsers
            // reads back on the way in.
            DataTable dtUsers = new DataTable("Operators");

            dtUsers.Columns.Add("Name", typeof(string));
            dtUsers.Columns.Add("PhoneNumber", typeof(string));
            dtUsers.Columns.Add("SMSNumber", typeof(string));
            dtUsers.Columns.Add("Email", typeof(string));
            dtUsers.Columns.Add("FromTime", typeof(string));
            dtUsers.Columns.Add("ToTime", typeof(string));
            dtUsers.Columns.Add("Language", typeof(string));
            dtUsers.Columns.Add("ResetMaster", typeof(int));
            dtUsers.Columns.Add("StatusReportMember", typeof(int));
            dtUsers.Columns.Add("SendToVoiceMsg", typeof(int));
            dtUsers.Columns.Add("SendToTextMsg", typeof(int));
            dtUsers.Columns.Add("SendToEmailMsg", typeof(int));
            dtUsers.Columns.Add("Push_Notification", typeof(bool));
            dtUsers.Columns.Add("DailyFrequency", typeof(int));

            // The seven day columns, Day1 to Day7, are bool columns. Each one is true when that
            // weekday number is in the contact's weekday list.
            for (int evekyDay = 1; evekyDay <= 7; evekyDay++)
            {
                dtUsers.Columns.Add("Day" + evekyDay, typeof(bool));
            }

            dtUsers.Columns.Add("PinCodeForInCalls", typeof(string));
            dtUsers.Columns.Add("CallBeforeTextMsg", typeof(int));
            dtUsers.Columns.Add("IsActive", typeof(int));


            // The Operators table is added even when there are no users, so the receiver always
            // gets the table structure.
            if (users != null)
            {
                foreach (clsContact clsUser in users)
                {
                    DataRow drUser = dtUsers.NewRow();

                    drUser["Name"] = clsUser.DisplayName;
                    drUser["PhoneNumber"] = clsUser.PhoneNumber;
                    drUser["SMSNumber"] = clsUser.Mobile;
                    drUser["Email"] = clsUser.EmailAddress;
                    drUser["FromTime"] = clsUser.AlarmNotificationFrom;
                    drUser["ToTime"] = clsUser.AlarmNotificationTo;
                    drUser["Language"] = clsUser.Language;
                    drUser["ResetMaster"] = clsUser.IsResetAlarmPermission;
                    // Some flags are stored as 0/1 integers and others as the Contains result
                    // directly, matching the column types declared above.
                    drUser["StatusReportMember"] = (clsUser.IsRecievesStatusReport) ? 1 : 0;
                    drUser["SendToVoiceMsg"] = clsUser.LstAlarmNotificationTypes.Contains((int)eAlarmNotificationTypes.SystemPhoneCall); //1
                    drUser["SendToTextMsg"] = clsUser.LstAlarmNotificationTypes.Contains((int)eAlarmNotificationTypes.TextMessage); //4
                    drUser["SendToEmailMsg"] = clsUser.LstAlarmNotificationTypes.Contains((int)eAlarmNotificationTypes.Email); //2
                    drUser["Push_Notification"] = clsUser.LstAlarmNotificationTypes.Contains((int)eAlarmNotificationTypes.PushNotification); //3
                    drUser["DailyFrequency"] = clsUser.DailyFrequency;
                    for (int evekyDay = 1; evekyDay <= 7; evekyDay++)
                    {

                        // For example, a weekday list of {1, 7} sets Day1 and Day7 to true and the
                        // other five day columns to false.
                        drUser["Day" + evekyDay] = clsUser.LstAlarmNotificationWeekDays.Contains(evekyDay);
                    }
                    drUser["PinCodeForInCalls"] = clsUser.PinCodeForInCalls;
                    drUser["CallBeforeTextMsg"] = (clsUser.CallBeforeTextMsg) ? 1 : 0;
                    drUser["IsActive"] = (clsUser.IsActive) ? 1 : 0;

                    dtUsers.Rows.Add(drUser);
                }
            }

            rtnDs.Tables.Add(dtUsers);

            return rtnDs;

        }




        /// <summary>
        /// This method get the Houses to scan list and returns structured DataTable  
        /// </summary>
        /// <returns></returns>
        private static DataSet ExportHouseNumbersToScanToDataSet()
        {
            // Writes one row per key in the houses-to-scan dictionary. The table is still added,
            // empty, when the settings or the dictionary are null or have no entries.
            DataSet rtnDS = new DataSet();

            DataTable dt = new DataTable("HouseNumbersToScan");

            dt.Columns.Add("HouseNumber");


            if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicHousesToScan != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicHousesToScan.Count > 0)
            {
                // Only the dictionary keys are exported, which are the house numbers; the values
                // are not sent.
                foreach (int houseNumber in clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicHousesToScan.Keys)
                {
                    dt.Rows.Add(new object[] { houseNumber });
                }

            }

            rtnDS.Tables.Add(dt);

            return rtnDS;
        }





        /// <summary>
        /// This method gets Dataset structures and returns a DataSet
        /// </summary>
        /// <param name="AlarmSettingsObj">contains Alarm objects like FreezeAlaramThreshold</param>
        /// <returns></returns>
        private static DataSet ExportAlarmSettingsToDataSet(clsAlarmSettings AlarmSettingsObj)
        {
            DataSet rtnDS = new DataSet();

            // A null settings object gives a DataSet with no tables, and that empty DataSet is
            // still what gets encrypted and sent.
            if (AlarmSettingsObj != null)
            {
                // The clsHelper_Reflection helpers build the table and fill the row from the
                // settings object.
                DataTable alarmSettingsItemsDT = Helpers.Reflactions.clsHelper_Reflection.CreateTable<clsAlarmSettings>(AlarmSettingsObj);

                DataRow tmpAlarmSettings = alarmSettingsItemsDT.NewRow();
                // The blank row created just above is replaced by the row the helper returns, and
                // that returned row is the one added to the table.
                tmpAlarmSettings = Helpers.Reflactions.clsHelper_Reflection.CopyPropertiesFromObjectToDataRow(AlarmSettingsObj, alarmSettingsItemsDT);
                alarmSettingsItemsDT.Rows.Add(tmpAlarmSettings);

                rtnDS.Tables.Add(alarmSettingsItemsDT);
            }

            return rtnDS;

        }










        #region  Commnicator Service

        /// <summary>
        /// Builds a query string from the parameters and makes a GET request to the events or
        /// history function. The raw reply text is handed back unparsed.
        /// </summary>
        public static clsAlarmSystemResponse GetAlarmSystemEvents(eAlarmSystemDataTypes prmAlarmSystemDataType, Dictionary<string, string> prmDicParams)
        {
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();
            string dicStr = string.Empty;
            string methodName = string.Empty;
            if (prmDicParams != null)
            {
                foreach (string key in prmDicParams.Keys)
                {
                    // Keys and values are inserted exactly as given, with no URL escaping. For
                    // example, {from: 1, to: 5} builds "&from=1&to=5".
                    dicStr += "&" + key + "=" + prmDicParams[key];
                }

                if (!string.IsNullOrWhiteSpace(dicStr))
                {
                    // Removes the leading '&', so the example becomes "from=1&to=5". With no
                    // parameters the string stays empty.
                    dicStr = dicStr.Substring(1);
                }
            }
            switch (prmAlarmSystemDataType)
            {
                case eAlarmSystemDataTypes.CommunicatorEvents:
                    methodName = clsMngStat_AppSettings.AlarmSystemGetAlarmSystemEventsFunctionName;
                    break;
                case eAlarmSystemDataTypes.CommunicatorHistoryCalls:
                    methodName = clsMngStat_AppSettings.AlarmSystemGetAlarmSystemHistoryFunctionName;
                    break;
                default:
                    // Any type other than CommunicatorHistoryCalls falls back to the events
                    // function.
                    methodName = clsMngStat_AppSettings.AlarmSystemGetAlarmSystemEventsFunctionName;
                    break;
            }

            try
            {
                // With no parameters the URL ends with a bare '?'.
                string url = string.Format("{0}/{1}?{2}", clsMngStat_AppSettings.AlarmSystemURL, methodName, dicStr);

                string data = null;
                using (WebClient wc = new WebClient())
                {
                    data = wc.DownloadString(url);
                }

                // The reply text is passed on as it is and marked as table data. An empty reply
                // leaves the default response unchanged.
                if (!string.IsNullOrWhiteSpace(data))
                {
                    response.IsDataTable = true;
                    response.DataStr = data;
                }

            }
            catch (Exception excp)
            {
                // Network and HTTP failures do not escape this method. They are logged and
                // reported as CommunicatorInternalError in the response.
                logManagerObj.AddExceptionMessageToLog(excp, "clsSvc_Communicator.GetAlarmSystemEvents");
                response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorInternalError);
            }

            return response;
        }













        /// <summary>
        /// Routes a request by type. HistoryCsv returns an empty default response, the events and
        /// history types go to GetAlarmSystemEvents, and TestCommPort runs the port test. Every
        /// other type is sent as encrypted parameters, and the JSON reply is deserialized.
        /// </summary>
        public static clsAlarmSystemResponse GetAlarmSystemNotification(eAlarmSystemDataTypes prmAlarmSystemDataType, Dictionary<string, string> prmDicParams)
        {
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();

            if (prmAlarmSystemDataType != eAlarmSystemDataTypes.HistoryCsv)
            {
                if (prmAlarmSystemDataType == eAlarmSystemDataTypes.CommunicatorEvents ||
                    prmAlarmSystemDataType == eAlarmSystemDataTypes.CommunicatorHistoryCalls)
                {
                    response = GetAlarmSystemEvents(prmAlarmSystemDataType, prmDicParams);
                }
                else if (prmAlarmSystemDataType == eAlarmSystemDataTypes.TestCommPort)
                {
                    response = TestCommPort(prmDicParams);
                }
                else
                {
                    string encDSDataParams = string.Empty;

                    // Parameters are sent as an encrypted DataSet with one Params table, one
                    // Key/Value row per entry. With no parameters an empty string is sent instead.
                    if (prmDicParams != null && prmDicParams.Count > 0)
                    {
                        System.Data.DataSet myDataset = new DataSet();
                        System.Data.DataTable dt = new DataTable("Params");
                        dt.Columns.Add("Key");
                        dt.Columns.Add("Value");
                        foreach (string key in prmDicParams.Keys)
                        {
                            System.Data.DataRow dr = dt.NewRow();
                            dr["Key"] = key;
                            dr["Value"] = prmDicParams[key];
                            dt.Rows.Add(dr);
                        }
                        myDataset.Tables.Add(dt);
                        encDSDataParams = clsCryptoHelper.EncryptFromDataSet(myDataset);
                    }

                    try
                    {


                        // The placeholders are filled as requested-type name = the numeric value
                        // of the enum, then params name = the escaped encrypted DataSet. For
                        // example, an enum value of 5 gives "?<type name>=5&<params name>=<data>".
                        string url = string.Format("{0}/{1}?{2}={4}&{3}={5}",
                            clsMngStat_AppSettings.AlarmSystemURL,
                             clsMngStat_AppSettings.AlarmSystemGetAlarmSystemNotificationFunctionName,
                            clsMngStat_AppSettings.AlarmSystemGetAlarmSystemNotificationRequestedType,
                            clsMngStat_AppSettings.AlarmSystemGetAlarmSystemNotificationParams,
                            (int)prmAlarmSystemDataType,
                            Uri.EscapeDataString(encDSDataParams));

                        string data = null;
                        using (WebClient wc = new WebClient())
                        {
                            data = wc.DownloadString(url);
                        }

                        // The deserialized reply replaces the local response completely, so any
                        // errors reported come from the communicator itself.
                        response = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(data);

                    }
                    catch (Exception excp)
                    {
                        // A failed request or unreadable JSON is logged and returned as
                        // CommunicatorInternalError in the original empty response.
                        logManagerObj.AddExceptionMessageToLog(excp, "clsSvc_Communicator.GetAlarmSystemNotification");
                        response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorInternalError);
                    }
                }
            }


            return response;
        }








        /// <summary>
        /// This function is used to test impact with the communicator 
        /// </summary>
        /// <param name="prmDicParams"></param>
        /// <returns></returns>
        private static clsAlarmSystemResponse TestCommPort(Dictionary<string, string> prmDicParams)
        {
            // Tests one serial port in order: check the requested port, read the communicator's
            // current port, switch to the requested port if needed, run the test, then switch back
            // to COM4. Every failure adds CommunicatorTestCommPortError.
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();

            string testCommPortKey = "test_comm_port";
            string defaultPortNumber = "COM4";

            // Only "2" and "4" are accepted. For example, "3" is rejected without contacting the
            // communicator.
            HashSet<string> hsCommPortNumbers = new HashSet<string>() { "2", "4" };

            if (prmDicParams != null && prmDicParams.ContainsKey(testCommPortKey))
            {
                string commPortNumber = prmDicParams[testCommPortKey];
                //1. check if "2" or "4"
                if (hsCommPortNumbers.Contains(commPortNumber))
                {
                    string commPortKeyName = "SerialConnection/ComPort";

                    // For example, "2" becomes "COM2", which is the value the commbox setting
                    // expects.
                    string commPortNumberStr = "COM" + commPortNumber;



                    //2. get commbox current port from communicator
                    Dictionary<string, string> commboxSettings = new Dictionary<string, string>() { { commPortKeyName, string.Empty } };
                    // The request holds the key with an empty value, and the result is expected to
                    // contain the current value for that key.
                    commboxSettings = clsSvc_RNBL_Gateway.GetCommboxSettings(commboxSettings);



                    if (commboxSettings.ContainsKey(commPortKeyName))
                    {
                        //3. if (1 -> !=), set current port to port we want to test
                        string currentPortNumber = commboxSettings[commPortKeyName];
                        // The comparison ignores case. The port is switched only when it differs
                        // from the one being tested, so testing COM4 while already on COM4 skips
                        // the change.
                        if (currentPortNumber.ToUpper() != commPortNumberStr.ToUpper())
                        {
                            commboxSettings = new Dictionary<string, string>() { { commPortKeyName, commPortNumberStr } };
                            bool changeSuccess = clsSvc_RNBL_Gateway.ChangeCommboxSettings(commboxSettings);
                            if (!changeSuccess)
                            {
                                response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorTestCommPortError);
                            }
                        }


                        //4. if (3 was success), start comm port test
                        if (response.IsSuccess)
                        {
                            // The test result replaces the response. The test runs only if no
                            // switch failed earlier, so no earlier error is lost.
                            response = StartCommPortTest(commPortNumber);

                            //5. if port was changed, change back to the default port
                            if (commPortNumberStr.ToUpper() != defaultPortNumber.ToUpper())
                            {
                                // The port is reset whenever the tested port is not COM4. For
                                // example, testing "2" from COM4 switches to COM2, tests, and goes
                                // back to COM4. Testing "4" from COM2 switches to COM4 and leaves
                                // it there.
                                commboxSettings = new Dictionary<string, string>() { { commPortKeyName, defaultPortNumber } };
                                bool changeSuccess = clsSvc_RNBL_Gateway.ChangeCommboxSettings(commboxSettings);
                                if (!changeSuccess)
                                {
                                    // A failed restore is added to the test response, so the
                                    // caller sees an error even if the test itself passed.
                                    response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorTestCommPortError);
                                }
                            }
                        }
                    }


                    else
                    {
                        // The communicator did not report the port setting, so the test is not
                        // started.
                        response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorTestCommPortError);
                    }

                }
                else
                {
                    response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorTestCommPortError);
                }
            }
            else
            {
                response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorTestCommPortError);
            }

            return response;
        }


        /// <summary>
        /// Set Communicator Test Comm Port
        /// </summary>
        /// <param name="prmCommPortNumber"></param>
        public static clsAlarmSystemResponse StartCommPortTest(string prmCommPortNumber)
        {
            // Holds a single row with the bare port number, such as "2" and not "COM2", and is
            // sent as a TestCommPort notification.
            DataSet dsData = new DataSet("DsData");
            DataTable dt = new DataTable("DtData");
            dt.Columns.Add("CommPortNumber", typeof(string));
            dt.Rows.Add(new object[] { prmCommPortNumber });
            dsData.Tables.Add(dt);

            return clsMngStat_Communicator.SetAlarmSystemNotification(eAlarmSystemDataTypes.TestCommPort, dsData);
        }












        /// <summary>
        /// Encrypts the DataSet and then uses the string overload, so both overloads send the same
        /// request.
        /// </summary>
        public static clsAlarmSystemResponse SetAlarmSystemNotification(eAlarmSystemDataTypes prmAlarmSystemDataType, DataSet prmDsData)
        {
            string encDSDataParams = clsCryptoHelper.EncryptFromDataSet(prmDsData);

            return SetAlarmSystemNotification(prmAlarmSystemDataType, encDSDataParams);
        }

        public static clsAlarmSystemResponse SetAlarmSystemNotification(eAlarmSystemDataTypes prmAlarmSystemDataType, string prmEncDsData)
        {
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();

            try
            {
                // Has the same URL shape as GetAlarmSystemNotification, but uses the Set function,
                // the Set requested-type name and the MyDataSet parameter name.
                string url = string.Format("{0}/{1}?{2}={4}&{3}={5}",
                    clsMngStat_AppSettings.AlarmSystemURL,
                   clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationFunctionName,
                    clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationRequestedType,
                    clsMngStat_AppSettings.AlarmSystemSetAlarmSystemNotificationMyDataSet,
                    (int)prmAlarmSystemDataType,
                    Uri.EscapeDataString(prmEncDsData));


                string data = null;
                using (WebClient wc = new WebClient())
                {
                    data = wc.DownloadString(url);
                }

                // The communicator's JSON reply becomes the whole response. Errors raised while
                // sending are caught below and do not escape.
                response = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(data);

            }
            catch (Exception excp)
            {
                logManagerObj.AddExceptionMessageToLog(excp, "clsSvc_Communicator.SetAlarmSystemNotification");
                response.LstErrors.Add(eAlarmSystemErrorTypes.CommunicatorInternalError);
            }

            return response;
        }



        #endregion Service



        #region  Web Server Service

        /// <summary>
        /// This function gets all email alarms for the gateway from the server web
        /// </summary>
        /// <returns>the result DataTable</returns>
        public static DataTable GetGatewaysEmailAlarmsHistory()
        {
            // Returns an empty table when the web server URL is blank, when gateway info is
            // missing, or when the request fails. Otherwise it returns the table inside the
            // service's JSON wrapper.
            DataTable dtResult = new DataTable();
            if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) && clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null)
            {
                try
                {
                    // Create a request using a URL that can receive a post.
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetGatewaysEmailAlarmsHistory"));
                    request.ContentType = "text/json";
                    request.Method = "POST";

                    // The gateway is identified to the web server by its GatewayName, sent as
                    // prmGatewayCode in a JSON body.
                    Dictionary<string, object> paramDictionary = new Dictionary<string, object> { { "prmGatewayCode", clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.GatewayName } };
                    // The body must be fully written and the stream closed before GetResponse
                    // sends the POST.
                    using (StreamWriter streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(paramDictionary);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }


                    // Get the response.
                    using (StreamReader streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {
                        clsHelper_ServiceResponse<DataTable> response = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<DataTable>>(streamReader.ReadToEnd());

                        // A reply with no payload keeps the empty table, so callers never get null
                        // from this method.
                        if (response != null && response.reponseObj != null)
                        {
                            dtResult = response.reponseObj;
                        }
                    }
                }
                catch (Exception excp)
                {
                    // Failures are only logged, and callers see them as an empty history.
                    logManagerObj.AddExceptionMessageToLog(excp, "GetGatewaysEmailAlarmsHistory");

                }
            }
            return dtResult;
        }

        /// <summary>
        /// This function clears all email alarms, untill current time, for the gateway from the server web
        /// we want to keep one hour back 
        /// </summary>
        public static bool ClearOldGatewaysEmailAlarmsHistory()
        {
            // False is returned when the call is skipped or fails, and also when the server itself
            // replies false.
            bool bResult = false;
            if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) && clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null)
            {
                try
                {
                    // Create a request using a URL that can receive a post.
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/ClearOldGatewaysEmailAlarmsHistory"));
                    request.ContentType = "text/json";
                    request.Method = "POST";

                    // Uses the same gateway identification and the same JSON body shape as the
                    // history request.
                    Dictionary<string, object> paramDictionary = new Dictionary<string, object> { { "prmGatewayCode", clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.GatewayName } };
                    using (StreamWriter streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(paramDictionary);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }


                    // Get the response.
                    using (StreamReader streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {
                        clsHelper_ServiceResponse<bool> response = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<bool>>(streamReader.ReadToEnd());
                        if (response != null)
                        {
                            // The server's boolean reply is returned unchanged.
                            bResult = response.reponseObj;
                        }
                    }
                }
                catch (Exception excp)
                {
                    // The error is logged, and the method returns false as the result.
                    logManagerObj.AddExceptionMessageToLog(excp, "ClearOldGatewaysEmailAlarmsHistory");

                }
            }
            return bResult;
        }

        /// <summary>
        /// Post Gateway EmailAlarms to server web
        /// </summary>
        /// <param name="prmEncDsDataStr">controled alarm events encrypted dataset as parameters string</param>
        /// <returns>clsAlarmSystemResponse</returns>
        private static clsAlarmSystemResponse SendEmailAlarmsToWebServer(string prmEncDsDataStr)
        {
            // Posts the encrypted email-alarm batch to the web server and, when that succeeds,
            // schedules one task to collect the delivery results. The HTTP call here is not inside
            // a try block, so its exceptions go back to SetData's caller.
            clsAlarmSystemResponse response = new clsAlarmSystemResponse();

            System.Data.DataSet myDataset = clsCryptoHelper.DecryptToDataSet(prmEncDsDataStr);
            // The payload is decrypted only to check it. It must have a first table with rows and
            // with Address and Content columns, otherwise nothing is sent.
            if (myDataset != null && myDataset.Tables.Count > 0)
            {
                DataTable dtEmailAlarms = myDataset.Tables[0];
                if (dtEmailAlarms.Rows.Count > 0 && dtEmailAlarms.Columns.Contains("Address") && dtEmailAlarms.Columns.Contains("Content") &&
                    !string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) && clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null)
                {
                    // Create a request using a URL that can receive a post.
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/SendAlarmsEmail"));
                    request.ContentType = "text/json";
                    request.Method = "POST";

                    clsAlarmSystemWebRequest request2Web = new clsAlarmSystemWebRequest();
                    // The original encrypted string is forwarded as it was received, not
                    // re-encrypted, together with the gateway's name and alias.
                    request2Web.DataStr = prmEncDsDataStr;
                    request2Web.GatewayName = clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.GatewayName;
                    request2Web.GatewayAliasName = clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.GatewayAliasName;
                    if (clsMngStat_GatewayDB.GatewayData != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers != null)
                    {
                        // The email language comes from the first farm-admin user found. If there
                        // is no admin, UserLanguage is left unset.
                        clsFarmUser system = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers.Values.FirstOrDefault(user => user.IsFarmAdmin);
                        if (system != null)
                        {
                            request2Web.UserLanguage = system.Language;
                        }
                    }

                    // The request object is wrapped under the key prmSendAlarmsEmailRequest, so
                    // the JSON body is {"prmSendAlarmsEmailRequest": {...}}.
                    Dictionary<string, object> paramDictionary = new Dictionary<string, object> { { "prmSendAlarmsEmailRequest", request2Web } };
                    using (StreamWriter streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(paramDictionary);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }


                    // Get the response.
                    using (StreamReader streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {
                        clsHelper_ServiceResponse<clsAlarmSystemResponse> webResponse = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsAlarmSystemResponse>>(streamReader.ReadToEnd());

                        // Only a reply that reports success replaces the default response and
                        // starts the follow-up. Otherwise the default response is returned.
                        if (webResponse != null && webResponse.reponseObj != null && webResponse.reponseObj.IsSuccess)
                        {
                            response = webResponse.reponseObj;
                            // The lock makes the check and the set a single step, so batches sent
                            // at the same time start at most one follow-up task. Later batches are
                            // collected by the task already waiting.
                            lock (sendEmailAlarmsPendingTaskLock)
                            {
                                if (!isSendEmailAlarmsPendingTask)
                                {
                                    // The flag stays set until the task has fetched the history,
                                    // so no second task starts during the wait or the fetch.
                                    isSendEmailAlarmsPendingTask = true;
                                    //once the email server sends the emails, try to get the sent results back from the web server
                                    Task.Factory.StartNew(() =>
                                    {
                                        //wait until the email server sends all email alarms
                                        System.Threading.Thread.Sleep(clsMngStat_AppSettings.SendEmailAlarmWaitInMilliseconds * (dtEmailAlarms.Rows.Count + 2));
                                        // Runs after SendEmailAlarmWaitInMilliseconds × (rows +
                                        // 2). For example, 1000 ms with 3 rows waits 5000 ms. Only
                                        // the row count of the batch that started the task sets
                                        // the delay.
                                        StartGetGatewaysEmailAlarmsHistoryTask();
                                    });
                                }
                            }
                        }
                    }
                }
            }

            return response;
        }

        /// <summary>
        /// This function gets all email alarms for the gateway from the server web
        /// and sends it to the communicator and generates alarms in the lcd that the emils were sent successfully if they do
        /// at the end it clears old email alarms for gateway (untill current time, but with one hour back)
        /// </summary>
        private static void StartGetGatewaysEmailAlarmsHistoryTask()
        {
            // The flag is cleared only after the fetch, so a batch sent after this point starts
            // its own follow-up task.
            DataTable dtResult = GetGatewaysEmailAlarmsHistory();
            lock (sendEmailAlarmsPendingTaskLock)
            {
                isSendEmailAlarmsPendingTask = false;
            }
            // If the history is empty or could not be fetched, nothing is forwarded and the old
            // history is not cleared.
            if (dtResult != null && dtResult.Rows.Count > 0)
            {
                System.Data.DataSet myDataset = new System.Data.DataSet();
                myDataset.Tables.Add(dtResult);
                // The history table is sent to the communicator as AlarmHistoryLogEmail. The
                // response is not checked, so clearing below happens even if this send fails.
                clsMngStat_Communicator.SetAlarmSystemNotification(eAlarmSystemDataTypes.AlarmHistoryLogEmail, clsCryptoHelper.EncryptFromDataSet(myDataset));
                clsMngStat_Communicator.ClearOldGatewaysEmailAlarmsHistory();
            }
        }



        #endregion  Web Server Service







        #endregion  --  Public  Shared Methods  --
        #region delegates

        /// <summary>
        /// delegate for Power Management change 
        /// </summary>
        /// <param name="prmDataSet">data as DataSet</param>
        public delegate void SetPowerManagementEventHandler(System.Data.DataSet prmDataSet);


        /// <summary>
        /// delegate for HardwareProfile  change 
        /// </summary>
        /// <param name="prmDataSet">data as DataSet</param>
        public delegate void SetHardwareProfileEventHandler(System.Data.DataSet prmDataSet);



        /// <summary>
        ///  delegate for GeneratorProfile  change 
        /// </summary>
        /// <param name="prmDataSet">data as DataSet</param>
        public delegate void SetGeneratorProfileEventHandler(System.Data.DataSet prmDataSet);
        #endregion
    }
}
