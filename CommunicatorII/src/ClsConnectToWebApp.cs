/*
 * Exchanges data with the web app over JSON POST requests. GetData sends a numeric data-type code
 * to the configured WebAppURL plus "/GetData" and decrypts the reply into a DataSet.
 * SetDataToWebApp encrypts a DataSet and posts it to "/SetData". The startup, house-list and
 * operator methods either rewrite local tables by clearing them and inserting each row, or return
 * a list. The Set...ToWebApp methods read a local table and push it on a background task, so
 * callers return at once and failures are only logged; only the hardware profile push is
 * serialized, by a shared lock.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Linq;
using System.Net;
using CommunicatorII;
using CommunicatorIICommon;
using Newtonsoft.Json;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;

namespace CommunicatorII
{
    public static class ClsConnectToWebApp
    {
        /// <summary>
        /// Held while the hardware profile table is read and posted, so overlapping
        /// SetHardwareProfileToWebApp tasks upload one after another instead of side by side.
        /// </summary>
        private static readonly object HardwareProfileLock = new object();

        /// <summary>
        /// Returns false only when GetData yields null, which covers request, reply and decryption
        /// failures already logged there. A failed farm-name update is logged but still returns
        /// true. Unexpected exceptions are logged and rethrown.
        /// </summary>
        public static bool GetStartUpTablesFromWebAppAndUpdateDB()
        {
            var ReturnValue = false;
            try
            {
                var webAppData = GetData(eAlarmSystemDataTypes.StartUpTables);

                if (webAppData == null)
                {
                    ErrorHandler.ErrorMessage("Error getting GetStartUpTablesFromWebAppAndUpdateDB from WebApp");
                    return false;
                }

                for (int i = 0; i < webAppData.Tables.Count; i++)
                {
                    DataTable dtTemp = webAppData.Tables[i];

                    // The match is exact and case sensitive; every table not named "Settings" is
                    // ignored.
                    if (dtTemp.TableName == "Settings")
                    {
                        if (!UpdateFarmName(dtTemp))
                        {
                            ErrorHandler.ErrorMessage("Error update Farm name table");
                        }
                    }
                }

                return true;

            }
            catch (Exception e)
            {
                ReturnValue = false;
                ErrorHandler.ProcessException(e);
                // Rethrows after logging, so the caller still sees the original exception and
                // stack.
                throw;
            }
        }


        /// <summary>
        /// Reports which house numbers to scan. When GetData fails it falls back to every number
        /// from 1 to 64. When the first table has another name, or an outer exception occurs, the
        /// list comes back empty or as far as it got.
        /// </summary>
        public static List<string> GetExpectedHousesFromWebApp()
        {
            List<string> expectedHouses = new List<string>();
            try
            {

                var webAppData = GetData(eAlarmSystemDataTypes.GetHouseNumbersToScan);

                if (webAppData == null)
                {
                    ErrorHandler.ErrorMessage("Error getting GetExpectedHousesFromWebApp from WebApp");
                    // The condition i < 65 gives exactly 64 entries, "1" through "64".
                    for (int i = 1; i < 65; i++)
                    {
                        expectedHouses.Add(i.ToString());
                    }
                    return expectedHouses;
                }


                // Only the first table is read. An empty DataSet makes this indexer throw, which
                // the outer catch logs, and the empty list is returned.
                DataTable dtTemp = webAppData.Tables[0];

                if (dtTemp.TableName == "HouseNumbersToScan")
                {
                    foreach (DataRow item in dtTemp.Rows)
                    {
                        
                        // A per-row try, so a row that throws is logged and the remaining rows are
                        // still processed.
                        try
                        {
                            int tryValInt;
                            string houseNumberStr = item["HouseNumber"].ToString();
                            // The parse only filters values; the original string is stored, so
                            // "07" stays "07" rather than becoming "7", and non-numeric values are
                            // silently skipped.
                            if (int.TryParse(houseNumberStr, out tryValInt))
                            {
                                ErrorHandler.DebugMessage("Add the number " + houseNumberStr + " To list of connected controllers");
                                expectedHouses.Add(houseNumberStr);
                            }

                        }
                        catch (Exception ex)
                        {
                            ErrorHandler.ProcessException(ex);
                        }

                    }
                    
                }

            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }

            return expectedHouses;
        }


        /// <summary>
        /// The web App return a list of Farm Names  we will create a table  from it before use it
        /// </summary>
        /// <param name="dtFarmName"></param>
        public static bool UpdateFarmName(DataTable dtFarmName)
        {
            bool ReturnValue = false;
            try
            {


                DBFarmName objDBFarmName = ObjectFactory.CreateType<DBFarmName>();

                // An empty table returns false and keeps the existing rows. A non-empty one clears
                // the table first, so the web app's rows replace the local ones rather than
                // merging with them. If an insert throws midway, only the rows inserted so far
                // remain and false is returned.
                if (dtFarmName.Rows.Count > 0)
                {
                    objDBFarmName.CleanTable();
                }
                else return ReturnValue;


                foreach (DataRow SystemInformationForControllers in dtFarmName.Rows)
                {
                    FarmNameTable newdev = new FarmNameTable(SystemInformationForControllers);
                    objDBFarmName.Insert(newdev);
                }


                ReturnValue = true;
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
                ReturnValue = false;
            }
            return ReturnValue;
        }


        /// <summary>
        /// Returns null on any exception (network, JSON or decryption) and when the reply reports
        /// failure; every caller in this class treats null as "no data".
        /// </summary>
        private static DataSet GetData(eAlarmSystemDataTypes SystemDataTypes)
        {
            DataSet dtReturnValues;
            try
            {

                string strAlarmServerUri = ConfigurationManager.AppSettings["WebAppURL"];


                strAlarmServerUri += "/GetData";

                ErrorHandler.DebugMessage("Get Data from GUI url is " + strAlarmServerUri);

                // Sends only the enum's integer value, for example {"prmAlarmSystemDataType":3}
                // when the member's value is 3.
                var jsonString =
                            "{\"prmAlarmSystemDataType\":" + (int)SystemDataTypes + "}";

                using (WebClient client = new WebClient())
                {

                    client.Headers[HttpRequestHeader.ContentType] = "application/json; charset=UTF-8";

                    var newRetString = client.UploadString(strAlarmServerUri, "POST", jsonString);

                    var returnResults = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(newRetString);

                    if (returnResults.IsSuccess)
                    {
                        // The payload arrives encrypted in DataStr. A decryption failure throws
                        // into the catch below and yields null.
                        dtReturnValues = clsCryptoHelper.DecryptToDataSet(returnResults.DataStr);
                    }
                    else
                    {
                        // Only the first entry of LstErrors is logged.
                        ErrorHandler.ErrorMessage("Got reply error from WebApp error number Make sure you have the ecription key in registry " + returnResults.LstErrors[0]);
                        dtReturnValues = null;
                    }


                }

            }
            catch (Exception w)
            {


                ErrorHandler.ProcessException(w);
                dtReturnValues = null;
            }
            return dtReturnValues;
        }


        /// <summary>
        /// A null table returns false. An empty table keeps the existing operators and returns
        /// true, unlike UpdateFarmName. CleanTable runs outside the try, so an exception there
        /// reaches the caller instead of being logged.
        /// </summary>
        public static bool UpdateOperatorsFromWebApp(DataTable OperatorsDataTable)
        {
            bool ReturnValue = false;
            DbOperators objDBOperators = ObjectFactory.CreateType<DbOperators>();

            if (OperatorsDataTable == null)
            {
                ErrorHandler.ErrorMessage("Error getting operators from WebApp GetOperatorssSettingsFromWebAppAndUpdateDB");
                return false;
            }

            if (OperatorsDataTable.Rows.Count > 0)
            {
                objDBOperators.CleanTable();
            }

            try
            {

                foreach (DataRow databaseInformation in OperatorsDataTable.Rows)
                {
                    OperatorsTable newdev = new OperatorsTable(databaseInformation);
                    objDBOperators.Insert(newdev);
                }

                ReturnValue = true;
            }
            catch (Exception e)
            {
                ReturnValue = false;
                ErrorHandler.ProcessException(e);

            }

            return ReturnValue;

        }

        /// <summary>
        /// Used to add new data to Web app  
        /// SA-838
        /// </summary>
        /// <param name="dt"></param>
        public static void SendEmailToWebApp(DataTable dt)
        {
            // Fire and forget on the thread pool: the method returns before the upload starts. The
            // given table must not already belong to another DataSet, or Tables.Add throws and the
            // error is only logged.
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    var dsTable = new DataSet();
                    dsTable.Tables.Add(dt);
                    SetDataToWebApp(eAlarmSystemDataTypes.SendEmailData, dsTable);
                    ErrorHandler.DebugMessage("Asked Web All to send Email ");
                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
                return;
            });


        }


        /// <summary>
        /// Used to add new data to Web app  Usually linked to a change in the system from gateway or command that will arrive to the web app from system file
        /// SA-838
        /// </summary>
        public static void SetPowerManagmentToWebApp()
        {
            // The power board table is read when the task runs, not when this method is called, so
            // it sends the state at that moment.
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    var objDBPowerBoard = ObjectFactory.CreateType<DbPowerBoards>();
                    var dt = objDBPowerBoard.GetDataTable();
                    var dsTable = new DataSet();
                    dsTable.Tables.Add(dt);
                    SetDataToWebApp(eAlarmSystemDataTypes.SetPowerStatus, dsTable);
                    ErrorHandler.DebugMessage("Power Board Data were sent to web App");
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                return;
            });
        }

        /// <summary>
        /// Used to add new data to Web app  Usually linked to a change in the system from gateway or  power down 
        /// SA-835
        /// </summary>
        public static void SetHardwareProfileToWebApp()
        {
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    // The read and the upload both happen inside the lock, so each upload carries
                    // the table as it was just before that upload.
                    lock (HardwareProfileLock)
                    {
                        var objDBHardwareProfile = ObjectFactory.CreateType<DbHardwareProfile>();
                        var dt = objDBHardwareProfile.GetDataTable();
                        var dsTable = new DataSet();
                        dsTable.Tables.Add(dt);
                        SetDataToWebApp(eAlarmSystemDataTypes.SetHardWareProfile, dsTable);
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                return;
            });
        }

        /// <summary>
        /// Used to add new data to Web app  Usually linked to a change in the system from gateway or  power down 
        /// SA-835
        /// </summary>
        public static void SetGeneratorProfileToWebApp()
        {
            // Unlike the hardware profile, there is no lock here, so overlapping calls can post at
            // the same time.
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    var objDBGeneratorProfile = ObjectFactory.CreateType<DbGeneratorProfile>();
                    var dt = objDBGeneratorProfile.GetDataTable();
                    var dsTable = new DataSet();
                    dsTable.Tables.Add(dt);
                    SetDataToWebApp(eAlarmSystemDataTypes.SetGeneratorProfile, dsTable);
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                return;
            });
        }


        /// <summary>
        /// This function get one table with my be zero rows and send update to the web app with the  update data.
        /// </summary>
        /// <param name="dataSetTable">dataset table with the table Name</param>
        public static void PublicSetDataToWebApp(eAlarmSystemDataTypes SystemDataTypes, DataSet dataSetTable)
        {
            // Runs SetDataToWebApp synchronously on the caller's thread. Errors are logged, not
            // thrown, and the caller gets no success result.
            SetDataToWebApp(SystemDataTypes, dataSetTable);
        }


        /// <summary>
        /// This function get one table with may be zero rows and send update to the web app with the  update data.
        /// </summary>
        /// <param name="dataSetTable">dataset table with the table Name</param>
        private static void SetDataToWebApp(eAlarmSystemDataTypes SystemDataTypes, DataSet dataSetTable)
        {
            try
            {

                // An empty DataSet makes Tables[0] throw here. The catch logs it along with the
                // encryption-key hint.
                ErrorHandler.DebugMessage(" SetDataToWebApp table name " + dataSetTable.Tables[0].TableName);
                string EncryptedDS = clsCryptoHelper.EncryptFromDataSet(dataSetTable);


                string strAlarmServerUri = ConfigurationManager.AppSettings["WebAppURL"];

                strAlarmServerUri += "/SetData";

                // Surrounding quotes are trimmed from the encrypted text, which is then pasted
                // into the JSON without escaping, so it must contain no inner quote or backslash.
                // For example, "\"abc\"" becomes {"prmAlarmSystemDataType":5, "prmEncDsDataStr":
                // "abc"} when the type's value is 5.
                var jsonString =
                            "{\"prmAlarmSystemDataType\":" + (int)SystemDataTypes + ", \"" +
                            "prmEncDsDataStr\": \"" + EncryptedDS.TrimStart('"').TrimEnd('"') +
                            "\"}";

                using (WebClient client = new WebClient())
                {

                    client.Headers[HttpRequestHeader.ContentType] = "application/json; charset=UTF-8";
                    ErrorHandler.DebugMessage(" SetDataToWebApp Try to upload string to server");
                    var newRetString = client.UploadString(strAlarmServerUri, "POST", jsonString);


                    if (newRetString == null)
                    {
                        ErrorHandler.ErrorMessage(" Failed to set data to Web App table name check port in config file " );
                        return;
                    }
                    else
                    {
                        ErrorHandler.DebugMessage(" SetDataToWebApp SUCCESS  to upload string to server");
                    }
                    clsAlarmSystemResponse webAppRet = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(newRetString);

                    // A reported failure is logged with the table name only. Nothing is retried or
                    // returned to the caller.
                    if (webAppRet.IsSuccess == false)
                    {
                        ErrorHandler.ErrorMessage(" Failed to set data to Web App table name " + dataSetTable.Tables[0].TableName);

                    }
                    else
                    {
                        ErrorHandler.DebugMessage(" Success to set data to Web App table name " + dataSetTable.Tables[0].TableName);

                    }

                }

            }
            catch (Exception w)
            {
                ErrorHandler.ProcessException(w);
                // This hint is logged after every exception here, including network and JSON
                // errors that have nothing to do with the key.
                ErrorHandler.ErrorMessage("Make sure you have the encrypt key in registry");
            }
        }


    }


}
