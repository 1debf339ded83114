/*
 * Holds the gateway's shared state: house workspaces keyed by house number and online user
 * connections keyed by connection id. Most of its methods reshape a command's response DataSet,
 * built from tables named MDT, SecondaryMDT and Data, into what the web client reads: translated
 * texts, Kendo grid column definitions, one-row transposed views, pages of rows and per-connection
 * cached copies. PrepareDataForGUI is the main path: it translates MDT texts and numbers the Data
 * rows first, then picks a builder by command id or by the MDT screen template, and runs
 * SetRowConditions last. ConvertUnifiedDashboard turns a site-wide controllers response into house
 * objects and per-field comparison dictionaries, using the ComparisonDisplayFields table that
 * LoadComparisonDisplayFields fills. The static helpers share LogManagerObj,
 * DicUintsConvesionFieldTypes and ComparisonDisplayFields, so LogManagerObj has to be assigned
 * before any path that logs.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Hosting;
using Newtonsoft.Json;
using Velvono.Interfaces.Models;
using LorviNor.Contract;
using DalraZo.Contract;
using T = DalraZo.Contract;
using DalraZo.Helpers;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Data;


namespace DalraZo.Core
{
    /// <summary>
    /// Mixes instance members, which need the house workspaces and connection dictionaries, with
    /// static helpers that only transform the DataSets and DataTables passed to them. Several
    /// helpers change the tables they receive in place, so the order of calls on one response
    /// object matters.
    /// </summary>
    public class clsMngIns_CommandHelpers
    {

        #region members 

        #region Collections

        /// <summary>
        /// Keyed by house number. GetControllerUnitSettingsByHouseNumber, the menu layout lookup in
        /// ResolveTableColumnsForKendoUI, the irrigation check in SetTableDataPagingIfRequired and
        /// the house types in ConvertUnifiedDashboard all read it. PrepareMainTableForGUI indexes
        /// it directly, so the house has to be present before that method runs.
        /// </summary>
        public ConcurrentDictionary<int, clsMngIns_HouseWorkSpace> DicHouseWorkSpaces { get; set; }

        #region OnlineUserConnections - Users stuff

        /// <summary>
        /// the key is the user connection ID (guid)
        /// </summary>
        public ConcurrentDictionary<string, clsUserConnection> DicOnlineUserConnections_Gateway { get; set; }

        /// <summary>
        /// the key is the user connection ID (guid)
        /// </summary>
        public ConcurrentDictionary<string, clsUserConnection> DicOnlineUserConnections_All { get; set; }
        #endregion OnlineUserConnections - Users stuff

        public clsGatewayInfo GatewayInfo { get; set; }

        /// <summary>
        /// Static, so every instance and every static helper writes to the same log object. The
        /// catch blocks and the parse helpers call it directly, which means it has to be assigned
        /// before any of them runs.
        /// </summary>
        public static clsMngIns_Log LogManagerObj { get; set; }
        #endregion Collections

        #endregion members

        #region helper methods

        /// <summary>
        /// Creates the three concurrent dictionaries empty, so lookups can run before any house or
        /// connection has been registered.
        /// </summary>
        public clsMngIns_CommandHelpers(clsMngIns_Log prmLogManagerObj)
        {
            this.DicOnlineUserConnections_Gateway = new ConcurrentDictionary<string, clsUserConnection>();
            this.DicOnlineUserConnections_All = new ConcurrentDictionary<string, clsUserConnection>();
            this.DicHouseWorkSpaces = new ConcurrentDictionary<int, clsMngIns_HouseWorkSpace>();
        }

        /// <summary>
        /// Reads GeneralResources/ComparisonDisplayFields.csv under the application's physical path
        /// into the static ComparisonDisplayFields table. The header line supplies the column names
        /// and one extra CaptionLanguageKey column is appended. Fields are split on plain commas
        /// with no quote handling, so a value can't contain a comma. A FieldName holding a positive
        /// braced number expands into that many rows. Any failure, including a missing file, is
        /// logged rather than thrown, and the table keeps whatever rows were read before the
        /// failure.
        /// </summary>
        public static void LoadComparisonDisplayFields()
        {
            // The lookarounds match the text between the first '{' and the next '}', without the
            // braces. For "Temp_{3}" the match is "3".
            Regex rgxDoubleInsertToKey = new Regex("(?<=\\{)[^}]*(?=\\})");
            // Assigning a new table before reading means a reload replaces the old content instead
            // of appending to it, and a failed load leaves an empty or partly filled table rather
            // than stale rows.
            ComparisonDisplayFields = new DataTable();
            try
            {
                string fieldsFilePath = Path.Combine(HostingEnvironment.ApplicationPhysicalPath, "GeneralResources", "ComparisonDisplayFields.csv");

                if (!File.Exists(fieldsFilePath))
                {
                    // Caught by the handler at the end of the method, so a missing file only
                    // leaves the table empty and writes a log entry.
                    throw new FileNotFoundException(string.Format("The comparison display fields file path : '{0}' does not exists.", fieldsFilePath));
                }

                //read display fields from CSV file
                string content = File.ReadAllText(fieldsFilePath, Encoding.UTF8);
                string delimiter = ",";
                string defaultFieldNameColName = "FieldName";
                string captionLanguageKeyColName = "CaptionLanguageKey";
                string languageKeyPrefix = "AP_Comparison_Screen_";


                using (StringReader reader = new StringReader(content))
                {
                    //read the first line to get all columns names
                    string line = reader.ReadLine();
                    // An empty header means no columns are created. The table then has no rows,
                    // and ConvertUnifiedDashboard's loop over it does nothing.
                    if (string.IsNullOrWhiteSpace(line)) return;

                    string[] source = line.Split(new string[] { delimiter }, StringSplitOptions.None);
                    if (source.Length == 0) return;

                    //init ComparisonDisplayFields
                    foreach (string columnName in source)
                    {
                        ComparisonDisplayFields.Columns.Add(columnName);
                    }
                    // If the CSV header already has a CaptionLanguageKey column, this Add throws a
                    // duplicate-name exception, which is caught and logged, and no data rows are
                    // loaded.
                    ComparisonDisplayFields.Columns.Add(captionLanguageKeyColName);

                    //read records
                    while ((line = reader.ReadLine()) != null)
                    {
                        // Blank lines are skipped, so trailing newlines in the CSV don't produce
                        // empty rows.
                        if (string.IsNullOrWhiteSpace(line)) continue;

                        source = line.Split(new string[] { delimiter }, StringSplitOptions.None);
                        if (source.Length == 0) continue;

                        //first indicate that the source has double insert key... example: fieldName = HouseSensors_Temp_{202} -> HouseSensors_Temp_<insertToken:1:3>
                        bool sourceHasDoubleInsertKey = false;
                        int doubleInsertIndex = 0;
                        string defaultFieldNameByInsertToken = null;

                        //init data row
                        DataRow dataRow = ComparisonDisplayFields.NewRow();
                        // A record with more values than header columns has the extra values
                        // dropped. A record with fewer values leaves the remaining cells as
                        // DBNull.
                        for (int i = 0; i < source.Length; i++)
                        {
                            if (ComparisonDisplayFields.Columns.Count > i)
                            {
                                if (ComparisonDisplayFields.Columns[i].ColumnName == defaultFieldNameColName)
                                {
                                    // The caption key is the prefix plus the raw field name, so
                                    // "Temp" becomes "AP_Comparison_Screen_Temp". The expanded
                                    // rows below overwrite it.
                                    dataRow[captionLanguageKeyColName] = languageKeyPrefix + source[i];

                                    //try get last number between { }
                                    Match match = rgxDoubleInsertToKey.Match(source[i]);
                                    // Only a braced part that parses to a positive integer
                                    // triggers expansion. "{abc}" or "{0}" leaves the row as a
                                    // single row, with the braces kept in the field name.
                                    if (match.Success && int.TryParse(match.Groups[0].Value, out doubleInsertIndex) && doubleInsertIndex > 0)
                                    {
                                        defaultFieldNameByInsertToken = source[i];
                                        sourceHasDoubleInsertKey = true;
                                    }
                                }

                                dataRow[ComparisonDisplayFields.Columns[i].ColumnName] = source[i];
                            }
                        }

                        //populate all rows by double insert key
                        if (sourceHasDoubleInsertKey)
                        {
                            // The braced token is rebuilt from the parsed number so Replace can
                            // substitute it in both the field name and the caption key.
                            string doubleKey = "{" + doubleInsertIndex + "}";

                            for (int i = 1; i <= doubleInsertIndex; i++)
                            {
                                //set key example : fieldName: "House{0}_Temperature" key:{202}
                                string languageKey = languageKeyPrefix + defaultFieldNameByInsertToken.Replace(doubleKey, "X") + "||" + i;

                                dataRow[captionLanguageKeyColName] = languageKey;
                                dataRow[defaultFieldNameColName] = defaultFieldNameByInsertToken.Replace(doubleKey, i.ToString());
                                // Adding ItemArray creates a new row from copied values. That lets
                                // the same template row be changed and reused on every pass,
                                // because a DataRow object can be added to a table only once.
                                ComparisonDisplayFields.Rows.Add(dataRow.ItemArray);
                            }
                        }
                        else
                        {
                            // A row without a braced count is added as the row object itself,
                            // exactly once.
                            ComparisonDisplayFields.Rows.Add(dataRow);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // The exception is logged and not rethrown, so callers get whatever the table held
                // at that point.
                LogManagerObj.AddExceptionMessageToLog(exc, "LoadComparisonDisplayFields()");
            }
        }


        /// <summary>
        /// Builds a response for C_LorviNorMenuID whose DataSet holds a "Data" table with a
        /// MessageKey column. The caller can start the upgrade if it is a farm admin, or if the
        /// runtime is Gateway mode and no combox serial number was passed. The upgrade starts only
        /// when clsMngStat_LorviNor has no pending requests. The outcome is reported through
        /// MessageKey or the IsLorviNor flag, not through the API result code.
        /// </summary>
        public static T.clsResponseCommandData ExecuteLorviNor(clsFarmUser prmFarmUser, clsAvailableLorviNors prmAvailableLorviNors, string prmComboxSerialNumber = null)
        {
            T.clsResponseCommandData resultObj = new T.clsResponseCommandData(0, clsRNBLAPI.C_LorviNorMenuID, null, new DataSet());
            DataTable dtExtraData = new DataTable("Data");
            dtExtraData.Columns.Add("MessageKey");

            // The table is attached to the DataSet before any rows are added. Because the DataSet
            // holds the same table object, rows added later still reach the caller.
            SafeAddTableDataSet(resultObj.dsData, dtExtraData);
            // API_SUCCESS is added on every path, including refusals and failures. A client has to
            // read MessageKey to tell them apart.
            clsRNBLAPI.AddResultToDataSet(resultObj.dsData, eRNBLResult.API_SUCCESS);

            if ((prmFarmUser != null && prmFarmUser.IsFarmAdmin) || (T.clsMngStat_AppSettings.RuntimeMode == T.Enums.eRuntimeModes.Gateway && string.IsNullOrEmpty(prmComboxSerialNumber)))
            {
                if (clsMngStat_LorviNor.DicLorviNorRequests == null || clsMngStat_LorviNor.DicLorviNorRequests.Count == 0)
                {
                    try
                    {
                        clsMngStat_LorviNor.StartUpgradeApplication(prmAvailableLorviNors);

                        // The IsLorviNor column is created only after StartUpgradeApplication
                        // returns. A start that throws therefore produces a row with only
                        // MessageKey set.
                        dtExtraData.Columns.Add("IsLorviNor", typeof(bool));
                        dtExtraData.Rows.Add(new object[] { null, true });
                    }
                    catch (Exception exc)
                    {
                        dtExtraData.Rows.Add(new object[] { "AP_LorviNor_Fail_To_Start_LorviNor" });
                        LogManagerObj.AddExceptionMessageToLog(exc, "ExecuteLorviNor");
                    }
                }
                else
                    dtExtraData.Rows.Add(new object[] { "AP_LorviNor_Already_Running" });
            }
            else
            {
                dtExtraData.Rows.Add(new object[] { "AP_General_Not_Authorized" });
            }
            return resultObj;
        }


        /// <summary>
        /// Builds the GUI-ready form of a response in place. It does nothing when refDataObj is
        /// null. prmFarmUser is dereferenced for its language, so it can't be null. Only one screen
        /// builder runs: the main-table family by command id, switches and relays by id, and
        /// otherwise the ScreenTamplate value of the first MDT row, with only ST_MenuTable and
        /// ST_SetPointTable handled. Other templates get only translation, row numbers and row
        /// conditions.
        /// </summary>
        public void PrepareDataForGUI(int prmHouseNumber, int prmCommandID, bool prmIsSetPointCommand, ref T.clsResponseCommandData refDataObj, clsFarmUser prmFarmUser)
        {
            if (refDataObj != null)
            {
                //general data provided for all screen processors            
                T.clsMngIns_UnitConverterSettings currentUnitSettings = GetControllerUnitSettingsByHouseNumber(prmHouseNumber);
                // Translation runs before the builders, so the HeaderText, GroupName and
                // ListOfValues texts they copy into column definitions are already in the user's
                // language.
                SetLanguageValues(ref refDataObj, prmFarmUser.Language);
                // Row numbers are assigned before any slicing, filtering or paging, so each row
                // keeps its index in the full Data table. SecondaryMDT FromRow/ToRow ranges refer
                // to that same index.
                SetDataRowNumbers(ref refDataObj);

                //single specific processor by id
                if (clsRNBLAPI.C_MainTable == prmCommandID || clsRNBLAPI.C_FastMainTable == prmCommandID || clsRNBLAPI.C_MainTableForComparison == prmCommandID)
                {
                    PrepareMainTableForGUI(prmHouseNumber, prmCommandID, refDataObj, prmFarmUser, currentUnitSettings);
                }
                else if (clsRNBLAPI.C_SwitchesAndRelays == prmCommandID)
                {
                    PrepareSwitchesAndRelaysForGUI(prmCommandID, refDataObj, prmFarmUser);
                }
                else if (refDataObj != null && refDataObj.dsData.Tables.Contains("MDT") && refDataObj.dsData.Tables["MDT"].Rows.Count > 0)
                {
                    //since the transfered DataRow is set only after setting up refDataObj and mdt table
                    //we look for the value in the Row value of MDT.. should never change
                    switch (clsHelperMngStat_Convert.ChkNullStr(refDataObj.dsData.Tables["MDT"].Rows[0]["ScreenTamplate"]))
                    {
                        case "ST_MenuTable":
                            {
                                ResolveTableColumnsForKendoUI(prmHouseNumber, prmCommandID, prmIsSetPointCommand, refDataObj, prmFarmUser, currentUnitSettings);
                                break;
                            }
                        case "ST_SetPointTable":
                            {
                                //view templates that are tables as well
                                ResolveSettingsForView(prmHouseNumber, prmCommandID, prmIsSetPointCommand, refDataObj, prmFarmUser, currentUnitSettings);
                                break;
                            }
                    }
                }

                //after all the date is final we resolve rows conditions if required
                SetRowConditions(ref refDataObj);
            }
        }

        /// <summary>
        /// Reads SecondaryMDT rows with FromRow/ToRow ranges. It builds a readonly dictionary keyed
        /// "Column_RowIndex" → true and a format dictionary keyed "Column#RowIndex" → format, and
        /// adds each as a one-cell table. For example, ReadonlyColumnName "SetTemp" with FromRow 2
        /// and ToRow 4 yields SetTemp_2, SetTemp_3 and SetTemp_4. The new tables are added with
        /// Tables.Add, so the method can run only once per DataSet. A second call throws on the
        /// duplicate table name.
        /// </summary>
        public static void SetRowConditions(ref T.clsResponseCommandData refDataObj)
        {
            if (refDataObj.dsData.Tables.Contains("SecondaryMDT") && refDataObj.dsData.Tables["SecondaryMDT"].Rows.Count > 0)
            {
                DataTable dtSecondaryMdt = refDataObj.dsData.Tables["SecondaryMDT"];

                bool containsReadonlyColumnName = dtSecondaryMdt.Columns.Contains("ReadonlyColumnName");
                bool containsDisplayFormat = dtSecondaryMdt.Columns.Contains("DisplayFormatColumnName") && dtSecondaryMdt.Columns.Contains("DisplayFormat");
                // Returns without adding anything when neither readonly nor format columns exist.
                // FromRow and ToRow are indexed directly, so they have to exist whenever either
                // feature column does.
                if (containsReadonlyColumnName || containsDisplayFormat)
                {
                    Dictionary<string, bool> dicReadOnlyConditions = new Dictionary<string, bool>();
                    Dictionary<string, string> dicDisplayFormatConditions = new Dictionary<string, string>();

                    int fromRow = 0;
                    int toRow = 0;
                    foreach (DataRow dr in dtSecondaryMdt.Rows)
                    {
                        //setup the readonly table dictionary..
                        if ((containsReadonlyColumnName && !string.IsNullOrWhiteSpace(dr["ReadonlyColumnName"].ToString())) || (containsDisplayFormat && !string.IsNullOrWhiteSpace(dr["DisplayFormatColumnName"].ToString())))
                        {
                            // Both bounds have to parse and be non-negative, and the range
                            // includes both ends. If FromRow is greater than ToRow the loop
                            // doesn't run. Indexes beyond the Data row count still produce keys
                            // that match no row.
                            if (dr["FromRow"] != DBNull.Value && dr["ToRow"] != DBNull.Value && int.TryParse(dr["FromRow"].ToString(), out fromRow) && int.TryParse(dr["ToRow"].ToString(), out toRow) && fromRow >= 0 && toRow >= 0)
                            {
                                for (int i = fromRow; i <= toRow; i++)
                                {
                                    if (containsReadonlyColumnName && !string.IsNullOrWhiteSpace(dr["ReadonlyColumnName"].ToString()))
                                    {
                                        string readOnlyKey = string.Format("{0}_{1}", dr["ReadonlyColumnName"], i);
                                        if (!dicReadOnlyConditions.ContainsKey(readOnlyKey))
                                        {
                                            dicReadOnlyConditions.Add(readOnlyKey, true);
                                        }
                                    }

                                    // A format entry needs both the target column name and a
                                    // non-blank DisplayFormat. A row with a column name but no
                                    // format adds no format key.
                                    if (containsDisplayFormat && !string.IsNullOrWhiteSpace(dr["DisplayFormatColumnName"].ToString()) && !string.IsNullOrWhiteSpace(dr["DisplayFormat"].ToString()))
                                    {
                                        string displayFormatKey = string.Format("{0}#{1}", dr["DisplayFormatColumnName"], i);
                                        if (!dicDisplayFormatConditions.ContainsKey(displayFormatKey))
                                        {
                                            // When two SecondaryMDT rows cover the same column and
                                            // row, the first one read keeps its format and later
                                            // ones are ignored.
                                            dicDisplayFormatConditions.Add(displayFormatKey, dr["DisplayFormat"].ToString());
                                        }
                                    }
                                }
                            }
                        }
                    }

                    //add the readonly table
                    if (dicReadOnlyConditions.Count > 0)
                    {
                        DataTable dtReadOnlyConditions = new DataTable("ReadOnlyConditions");
                        // The whole dictionary is stored as the single cell of a one-row table, so
                        // the client receives the map as one serialized value.
                        dtReadOnlyConditions.Columns.Add("dicReadOnlyConditions", typeof(Dictionary<string, bool>));
                        dtReadOnlyConditions.Rows.Add(new object[] { dicReadOnlyConditions });
                        refDataObj.dsData.Tables.Add(dtReadOnlyConditions);
                    }

                    if (dicDisplayFormatConditions.Count > 0)
                    {
                        DataTable dtDisplayFormatConditions = new DataTable("DisplayFormatConditions");
                        dtDisplayFormatConditions.Columns.Add("dicDisplayFormatConditions", typeof(Dictionary<string, string>));
                        dtDisplayFormatConditions.Rows.Add(new object[] { dicDisplayFormatConditions });
                        refDataObj.dsData.Tables.Add(dtDisplayFormatConditions);
                    }
                }
            }
        }

        /// <summary>
        /// Adds an int RowNum column if it is missing and writes each row's 0-based position into
        /// it, overwriting values from earlier calls. An empty Data table gets the column and no
        /// values.
        /// </summary>
        public static void SetDataRowNumbers(ref T.clsResponseCommandData refDataObj)
        {
            if (refDataObj.dsData.Tables.Contains("Data"))
            {
                DataTable dtData = refDataObj.dsData.Tables["Data"];
                if (!dtData.Columns.Contains("RowNum"))
                {
                    dtData.Columns.Add("RowNum", typeof(int));
                }

                for (int i = 0; i < dtData.Rows.Count; i++)
                {
                    dtData.Rows[i]["RowNum"] = i;
                }
            }
        }

        /// <summary>
        /// Treats each text cell of MDT as a language key and replaces it with that key's value in
        /// prmLanguage. ListOfValues strings have the form "text:value;text:value", and only the
        /// text part of each item is translated. "AP_Off:0;AP_On:1" becomes "&lt;off
        /// text&gt;:0;&lt;on text&gt;:1". GroupName columns aren't part of the check below, so they
        /// are translated only when at least one of the other six text columns exists.
        /// </summary>
        public static void SetLanguageValues(ref T.clsResponseCommandData refDataObj, string prmLanguage)
        {
            if (refDataObj.dsData.Tables.Contains("MDT"))
            {
                DataTable dtMdt = refDataObj.dsData.Tables["MDT"];
                bool containsHeaderText = dtMdt.Columns.Contains("HeaderText");
                bool containsMobileHeaderText = dtMdt.Columns.Contains("MobileHeaderText");
                bool containsCaptionText = dtMdt.Columns.Contains("CaptionText");
                bool containsMobileCaptionText = dtMdt.Columns.Contains("MobileCaptionText");
                bool containsGroupName = dtMdt.Columns.Contains("GroupName");
                bool containsMobileGroupName = dtMdt.Columns.Contains("MobileGroupName");
                bool containsListOfValues = dtMdt.Columns.Contains("ListOfValues");
                bool containsMobileListOfValues = dtMdt.Columns.Contains("MobileListOfValues");

                if (containsHeaderText || containsMobileHeaderText || containsCaptionText || containsMobileCaptionText || containsListOfValues || containsMobileListOfValues)
                {
                    foreach (DataRow dr in dtMdt.Rows)
                    {
                        if (containsHeaderText)
                        {
                            dr["HeaderText"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["HeaderText"].ToString());
                        }

                        if (containsMobileHeaderText)
                        {
                            dr["MobileHeaderText"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["MobileHeaderText"].ToString());
                        }

                        if (containsCaptionText)
                        {
                            dr["CaptionText"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["CaptionText"].ToString());
                        }

                        if (containsMobileCaptionText)
                        {
                            dr["MobileCaptionText"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["MobileCaptionText"].ToString());
                        }

                        if (containsGroupName)
                        {
                            dr["GroupName"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["GroupName"].ToString());
                        }

                        if (containsMobileGroupName)
                        {
                            dr["MobileGroupName"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, dr["MobileGroupName"].ToString());
                        }

                        if (containsListOfValues)
                        {
                            string rowListOfValues = dr["ListOfValues"].ToString();
                            if (!string.IsNullOrWhiteSpace(rowListOfValues))
                            {
                                // RemoveEmptyEntries drops empty items, so "a:0;;b:1" is joined
                                // back as "a:0;b:1".
                                string[] lvArray = rowListOfValues.Split(new string[] { c_listOfValuesItemsDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                                for (int i = 0; i < lvArray.Length; i++)
                                {
                                    // Empty parts are dropped here as well. An item like ":5"
                                    // leaves only "5", which is then passed to the translator as
                                    // if it were the text.
                                    string[] lvItemArray = lvArray[i].Split(new string[] { c_listOfValuesTextValueDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                                    if (lvItemArray.Length == 0)
                                    {
                                        continue;
                                    }

                                    lvItemArray[0] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, lvItemArray[0]);
                                    // Items with more than two parts keep all of them. Only the
                                    // first part is replaced.
                                    lvArray[i] = string.Join(c_listOfValuesTextValueDelimiter, lvItemArray);
                                }

                                dr["ListOfValues"] = string.Join(c_listOfValuesItemsDelimiter, lvArray);
                            }
                        }

                        // Same item-by-item translation as ListOfValues, for the mobile list.
                        if (containsMobileListOfValues)
                        {
                            string mRowListOfValues = dr["MobileListOfValues"].ToString();
                            if (!string.IsNullOrWhiteSpace(mRowListOfValues))
                            {
                                string[] lvArray = mRowListOfValues.Split(new string[] { c_listOfValuesItemsDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                                for (int i = 0; i < lvArray.Length; i++)
                                {
                                    string[] lvItemArray = lvArray[i].Split(new string[] { c_listOfValuesTextValueDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                                    if (lvItemArray.Length == 0)
                                    {
                                        continue;
                                    }

                                    lvItemArray[0] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmLanguage, lvItemArray[0]);
                                    lvArray[i] = string.Join(c_listOfValuesTextValueDelimiter, lvItemArray);
                                }

                                dr["MobileListOfValues"] = string.Join(c_listOfValuesItemsDelimiter, lvArray);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes only HouseNumber, MenuID, RequestID and a DataSet.Copy to the new object. Tables
        /// and rows are duplicated, so removing or replacing tables in the copy leaves the original
        /// untouched. Other properties, such as PagingInfo, aren't handed over.
        /// </summary>
        public static T.clsResponseCommandData CopyCommandDataObject(T.clsResponseCommandData prmCommandData)
        {
            return new T.clsResponseCommandData(prmCommandData.HouseNumber, prmCommandData.MenuID, prmCommandData.RequestID, prmCommandData.dsData.Copy());
        }
        
        /// <summary>
        /// True only for an "IRRIGATION" controller type together with a command listed in
        /// IrrigationHistoryCommands.
        /// </summary>
        private bool isHistoryIrrigationTable(string controllerType,int commandId)
        {
            return (controllerType == "IRRIGATION" && IrrigationHistoryCommands.Contains(commandId));
        }

        /// <summary>
        /// Cuts the Data table down to one page when the screen qualifies. If prmCommandData is
        /// null, a copy of the cached response for this connection and command is used instead and
        /// returned through ref. Copying is needed because paging removes and replaces the Data
        /// table. Paging requires a page number of 0 or more, the ST_MenuTable template, and a Data
        /// row count that reaches the start threshold and is larger than the page size.
        /// </summary>
        public void SetTableDataPagingIfRequired(string prmConnectionId, int prmCommandID, int prmPageNumber, ref T.clsResponseCommandData prmCommandData)
        {
            // first to true if has to be check for irrigation house
            bool isIrrigationHouse = false;
            try
            {
                if (prmCommandData == null)
                {
                    T.clsCommandDataCache prmCommandDataCache = this.GetCommandDataFromCache(prmConnectionId, prmCommandID);
                    if (prmCommandDataCache != null && prmCommandDataCache.CommandData != null)
                    {
                        prmCommandData = CopyCommandDataObject(prmCommandDataCache.CommandData);
                    }
                }

                int houseNumber = prmCommandData.HouseNumber;
                // FirstOrDefault on a missing house returns a pair with a null Value, which throws
                // here. The empty catch turns that, and a null prmCommandData, into "not an
                // irrigation house".
                isIrrigationHouse = (DicHouseWorkSpaces.Where(house => { return house.Key == houseNumber; }).FirstOrDefault()).Value.HouseControllerTypeInfo.ControllerTypeStr == "IRRIGATION";
            }
            catch(Exception)
            {
                 
            }

            bool isCustomIrrigationPaginationData = false;


            // process table paging...
            // we decided that the min rows for paging should be same between tables => 30 rows
            bool isHouseWidthComplexDataGrid = HsScreensWithComplexGrid.Contains(prmCommandID);

            // Reduces to: every screen not listed in HsScreensWithComplexGrid, plus complex-grid
            // screens on irrigation houses.
            if ((!isHouseWidthComplexDataGrid) || (isHouseWidthComplexDataGrid && isIrrigationHouse))
            {

                // set custom pagination data for irrigation history and container screens
                if(isIrrigationHouse && IrrigationHistoryCommands.Contains(prmCommandID)) { isCustomIrrigationPaginationData = true; }
                PaginationData customPaginationData = this.getPaginationDataByControllerType(isCustomIrrigationPaginationData);

                if (prmPageNumber >= 0 && prmCommandData != null && prmCommandData.dsData != null && prmCommandData.dsData.Tables.Contains("MDT")
                    && prmCommandData.dsData.Tables["MDT"].Rows.Count > 0 && clsHelperMngStat_Convert.ChkNullStr(prmCommandData.dsData.Tables["MDT"].Rows[0]["ScreenTamplate"]) == "ST_MenuTable"
                    && prmCommandData.dsData.Tables.Contains("Data") && prmCommandData.dsData.Tables["Data"].Rows.Count >= customPaginationData.numOfRowsToStartTablePaging
                    && prmCommandData.dsData.Tables["Data"].Rows.Count > customPaginationData.TableDataPageSize)
                {
                    DataTable dtData = prmCommandData.dsData.Tables["Data"];
                    // Clone copies only the schema. The chosen rows are imported one by one below.
                    DataTable dtNewdDataTablePage = dtData.Clone();
                    dtNewdDataTablePage.TableName = "Data";

                    // A page number of 0 passes the check above and is treated as page 1.
                    if (prmPageNumber < 1) { prmPageNumber = 1; }

                    // With page size 30, 75 rows and page 3: beginFrom = 60 and endAt = 90, which
                    // is clamped to 75, so rows 60–74 are returned. A page past the end gives an
                    // empty table while TotalRows still reports 75.
                    int beginFrom = (prmPageNumber - 1) * customPaginationData.TableDataPageSize;
                    int endAt = (beginFrom + customPaginationData.TableDataPageSize);

                    if (endAt > dtData.Rows.Count) { endAt = dtData.Rows.Count; }

                    for (int i = beginFrom; i < endAt; i++)
                    {
                        dtNewdDataTablePage.ImportRow(dtData.Rows[i]);
                    }

                    // The original Data table is replaced. A response taken from the cache was
                    // copied first, so the cached version keeps all its rows.
                    prmCommandData.dsData.Tables.Remove("Data");
                    prmCommandData.dsData.Tables.Add(dtNewdDataTablePage);

                    prmCommandData.PagingInfo = new T.clsPagingInfo()
                    {
                        CurrentPageNumber = prmPageNumber,
                        PageSize = customPaginationData.TableDataPageSize,
                        TotalRows = dtData.Rows.Count
                    };
                }
            }
        }

        /// <summary>
        /// Starts from NumberOfRowsToStartTableDataPaging and TableDataPageSize in app settings.
        /// The custom case sets both the start threshold and the page size to 10.
        /// </summary>
        private PaginationData getPaginationDataByControllerType(bool isCustomPaginationData)
        {
            PaginationData result = new PaginationData();
            result.numOfRowsToStartTablePaging = T.clsMngStat_AppSettings.NumberOfRowsToStartTableDataPaging;
            result.TableDataPageSize = T.clsMngStat_AppSettings.TableDataPageSize;

            try {
                if (isCustomPaginationData)
                {
                    result.numOfRowsToStartTablePaging = 10;
                    result.TableDataPageSize = 10;
                }
                return result;
            }
            catch(Exception){

                return result;
            }


        }

        /// <summary>
        /// save the last returned command data on the server to quickly get it on consequent calls
        /// e.g.: call details screen will request the command data and the menu command data
        /// </summary>
        /// <param name="prmConnectionId">user connection id</param>
        /// <param name="prmCommndID">command data ID to save</param>
        /// <param name="prmCommandData">command data obj that was builded and returned to the user</param>
        /// <param name="prmIsSetPointCommand">indication that this was a set point command(multiple setpoints screens case)</param>
        public void SaveCommandDataToCache(string prmConnectionId, int prmCommndID, T.clsResponseCommandData prmCommandData, T.clsMngIns_UnitConverterSettings prmUserUnitSettings, bool prmIsSetPointCommand)
        {
            // In Controller runtime mode every caller shares the single "TouchControllerCache"
            // entry, which is created on demand. In other modes the connection has to be
            // registered already, or nothing is saved. A copy of the response is stored, so later
            // in-place changes by the caller don't reach the cache.
            if (prmCommandData != null)
            {
                if (T.clsMngStat_AppSettings.RuntimeMode == T.Enums.eRuntimeModes.Controller)
                {
                    prmConnectionId = "TouchControllerCache";
                    // TryAdd returns false if another thread added the entry first. Either way the
                    // entry exists for the lookup below.
                    if (!DicOnlineUserConnections_All.ContainsKey(prmConnectionId))
                    {
                        DicOnlineUserConnections_All.TryAdd(prmConnectionId, new clsUserConnection());
                    }
                }

                if (!string.IsNullOrWhiteSpace(prmConnectionId) && DicOnlineUserConnections_All.ContainsKey(prmConnectionId))
                {
                    clsUserConnection userConnection = DicOnlineUserConnections_All[prmConnectionId];

                    //clean the previous data set point screen if needed
                    bool isSettingCommand = false;
                    // The first MDT row's ScreenTamplate decides whether this is a settings
                    // screen. That flag controls which other entries are removed at the end.
                    if (prmCommandData.dsData.Tables.Contains("MDT") && prmCommandData.dsData.Tables["MDT"].Rows.Count > 0 && clsHelperMngStat_Convert.ChkNullStr(prmCommandData.dsData.Tables["MDT"].Rows[0]["ScreenTamplate"]) == "ST_SetPointTable")
                    {
                        isSettingCommand = true;
                    }

                    if (userConnection.DicCommandsDataCache == null)
                    {
                        userConnection.DicCommandsDataCache = new Dictionary<int, T.clsCommandDataCache>();
                    }

                    if (!userConnection.DicCommandsDataCache.ContainsKey(prmCommndID))
                    {
                        // Created once per command id. IsSettingCommand and IsSetPointCommand are
                        // fixed on the first save, and later saves of the same id don't change
                        // them.
                        userConnection.DicCommandsDataCache[prmCommndID] = new T.clsCommandDataCache()
                        {
                            CommandID = prmCommndID,
                            IsSettingCommand = isSettingCommand,
                            IsSetPointCommand = prmIsSetPointCommand,
                            CreatedDT = DateTime.Now,
                            DicFieldsUnitTypes = new Dictionary<string, T.Enums.eUnitType>()
                        };
                    }

                    T.clsCommandDataCache commandCacheObj = userConnection.DicCommandsDataCache[prmCommndID];

                    commandCacheObj.UpdatedDT = DateTime.Now;
                    commandCacheObj.CommandData = CopyCommandDataObject(prmCommandData);

                    //populate unit types info (only in the first time)
                    if (prmCommandData.dsData.Tables.Contains("MDT"))
                    {
                        foreach (DataRow mdtDr in prmCommandData.dsData.Tables["MDT"].Rows)
                        {
                            string fieldName = mdtDr["FieldName"].ToString();
                            string unitType = mdtDr["UnitType"].ToString();
                            // FieldName and UnitType are read directly, so MDT needs both columns.
                            // Only unit types that are keys of DicUintsConvesionFieldTypes are
                            // recorded, and a field already recorded keeps its first type.
                            if (!commandCacheObj.DicFieldsUnitTypes.ContainsKey(fieldName) && DicUintsConvesionFieldTypes.ContainsKey(unitType))
                            {
                                commandCacheObj.DicFieldsUnitTypes.Add(fieldName, DicUintsConvesionFieldTypes[unitType]);
                            }
                        }
                    }

                    //remove setting command if needed
                    foreach (KeyValuePair<int, T.clsCommandDataCache> cachedCommand in userConnection.DicCommandsDataCache.Where(item => item.Key != prmCommndID && item.Value.IsSettingCommand == isSettingCommand).ToList())
                    {
                        userConnection.DicCommandsDataCache.Remove(cachedCommand.Key);
                    }
                }
            }
        }

        /// <summary>
        /// gets the cached data for a client request.
        /// if not exists will return null.
        /// * if Gateway setting : there is no saparation between users.
        /// </summary>
        /// <param name="prmConnectionId">user connection id</param>
        /// <param name="prmCommndID">command data ID to get</param>
        /// <returns></returns>
        public T.clsCommandDataCache GetCommandDataFromCache(string prmConnectionId, int prmCommndID)
        {
            // Returns the cached object itself, not a copy. A caller that changes its tables
            // changes the cache, which is why SetTableDataPagingIfRequired copies it first. In
            // Controller mode the shared "TouchControllerCache" key replaces the connection id,
            // matching SaveCommandDataToCache.
            T.clsCommandDataCache result = null;

            if (T.clsMngStat_AppSettings.RuntimeMode == T.Enums.eRuntimeModes.Controller)
            {
                prmConnectionId = "TouchControllerCache";
            }

            if (!string.IsNullOrWhiteSpace(prmConnectionId) && DicOnlineUserConnections_All.ContainsKey(prmConnectionId)
                && DicOnlineUserConnections_All[prmConnectionId].DicCommandsDataCache.ContainsKey(prmCommndID))
            {
                result = DicOnlineUserConnections_All[prmConnectionId].DicCommandsDataCache[prmCommndID];
            }

            return result;
        }

        /// <summary>
        /// resolves some specific cases where the values in the data table need to be parsed or converted - due to datatable columns being all string.
        /// in this situation, this function will resolve :
        /// 1) any column that is a value and need to change it's type to double.
        /// 2) any column that is a category and the text need to be translated.
        /// 3) any column that is a date and the text should be parsed for current culture conversion.
        /// 4) any column that is a value with unit conversion and need to be converted.
        /// </summary>
        /// <param name="prmCommandID"></param>
        /// <param name="prmDataTable"></param>
        /// <param name="prmMdtTable"></param>
        /// <returns></returns>
        public static DataTable ResolveDataTableFieldTypesAndUnitTypes(int prmCommandID, DataTable prmDataTable, DataTable prmMdtTable, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings, bool prmIsHistoryTable)
        {
            // Sorts MDT fields into numeric (UT_Number, UT_Float or any convertible unit type),
            // UT_Date, and text categories that get translated. Convertible fields also go into a
            // conversion map when the user's units differ from the controller's. When nothing
            // applies, the input table is returned unchanged. Otherwise translations, reformatted
            // dates and ignored-value markers are first written into the input rows themselves,
            // then copied into a clone whose numeric columns are typed double and which is named
            // "Data".
            DataTable result = null;

            #region init temp fields

            List<string> lstNumberFieldNames = new List<string>();
            List<string> lstDateFieldNames = new List<string>();
            List<string> lstCategoryFieldNames = new List<string>();
            Dictionary<string, T.Enums.eUnitType> dicUnitConvFieldTypes = new Dictionary<string, T.Enums.eUnitType>();
            #endregion init temp fields

            // These two columns identify the tunnel row on the ExhaustAndTunnelFans screen. Its
            // LevelDiffTemperature is re-converted after the main pass.
            string rainedRowKey = "LevelCompleteInfo_LevelDiffTemperature";
            string isTunnelRowKey = "LevelCompleteInfo_IsTunnelLevel";
            int tunnelRainedRowIndex = -1;
            string tunnelRainedValue = null;
            string hourColName = null;
            // For non-history tables, a first column whose name contains "day" becomes the row
            // marker. Rows with "0" in it keep their numbers but skip unit conversion.
            if (!prmIsHistoryTable && prmDataTable != null && prmDataTable.Columns.Count > 0 && prmDataTable.Columns[0].ColumnName.ToLower().Contains("day"))
            {
                hourColName = prmDataTable.Columns[0].ColumnName;
            }
            if (prmCommandID == clsRNBLAPI.C_ExhaustAndTunnelFansMenuID && prmDataTable != null && prmDataTable.Columns.Contains(rainedRowKey) && prmDataTable.Columns.Contains(isTunnelRowKey))
            {
                //find tunnel settings row..
                for (int i = 0; i < prmDataTable.Rows.Count; i++)
                {
                    // Only the first row flagged "1" is used. Its raw text is saved here, before
                    // the main pass changes the row.
                    if (clsHelperMngStat_Convert.ChkNullStr(prmDataTable.Rows[i][isTunnelRowKey]) == "1")
                    {
                        tunnelRainedValue = prmDataTable.Rows[i][rainedRowKey].ToString();
                        tunnelRainedRowIndex = i;
                        break;
                    }
                }

            }

            double tmpDoubleValue;

            #region go over MDT and assign resolve temp category lists


            // MDT rows naming a column that isn't in the data table are ignored. A field can land
            // in both the numeric list and the conversion map, which is why the conversion loop
            // below doesn't need to parse again to set the column type.
            foreach (DataRow mdtDr in prmMdtTable.Rows)
            {
                string columnName = mdtDr["FieldName"].ToString();

                if (prmDataTable.Columns.Contains(columnName))
                {
                    //number or unit conversion fields
                    string unitType = mdtDr["UnitType"].ToString();
                    if (unitType == "UT_Number" || unitType == "UT_Float" || DicUintsConvesionFieldTypes.ContainsKey(unitType))
                    {
                        lstNumberFieldNames.Add(columnName);
                    }
                    //date fields
                    else if (unitType == "UT_Date")
                    {
                        lstDateFieldNames.Add(columnName);
                    }
                    //category fields (text)
                    else
                    {
                        // Without an IsIgnored column, every non-numeric, non-date field is
                        // translated. With it, only rows not marked "true" are translated.
                        if (!prmMdtTable.Columns.Contains("IsIgnored") || mdtDr["IsIgnored"].ToString().ToLower().Trim() != "true")
                        {
                            lstCategoryFieldNames.Add(columnName);
                        }
                    }

                    //if required unit conversion
                    if (prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null
                        && DicUintsConvesionFieldTypes.ContainsKey(unitType) && T.clsMngStat_UnitsConverter.IsConversionRequired(DicUintsConvesionFieldTypes[unitType], prmFarmUser.UnitConverterSettings, prmControllerUnitSettings)
                        && !dicUnitConvFieldTypes.ContainsKey(columnName))
                    {
                        dicUnitConvFieldTypes.Add(columnName, DicUintsConvesionFieldTypes[unitType]);
                    }
                }
            }
            #endregion go over MDT and assign resolve temp category lists

            //check if data table need to be converted..
            if (lstNumberFieldNames.Count > 0 || lstDateFieldNames.Count > 0 || lstCategoryFieldNames.Count > 0 || dicUnitConvFieldTypes.Count > 0)
            {

                bool rowIgnored = false;
                //create a new result table
                result = prmDataTable.Clone();

                //update the result table column definitions
                foreach (string colName in lstNumberFieldNames)
                {
                    // The clone has no rows, so changing DataType is allowed here. On the original
                    // table it would fail once rows exist.
                    result.Columns[colName].DataType = typeof(double);
                }

                //load all the data with ignored values check
                foreach (DataRow dataDr in prmDataTable.Rows)
                {
                    rowIgnored = false;
                    //update language values
                    foreach (string colName in lstCategoryFieldNames)
                    {
                        // The translated text is written into the source row, so the caller's
                        // table changes too, not only the returned clone.
                        dataDr[colName] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, dataDr[colName].ToString());
                    }

                    //parse dates
                    DateTime tmpDateTime;
                    foreach (string colName in lstDateFieldNames)
                    {
                        // Dates are parsed with the invariant culture and rewritten as
                        // day-month-year with dashes. Unparseable values stay as they are.
                        if (DateTime.TryParse(dataDr[colName].ToString(), CultureInfo.InvariantCulture, DateTimeStyles.None, out tmpDateTime))
                        {
                            dataDr[colName] = tmpDateTime.ToString("dd-MM-yyyy");
                        }
                    }

                    //parse numeric, to double . if not possible, set ignored value
                    foreach (string colName in lstNumberFieldNames)
                    {
                        // Parsing uses the current culture. Empty, non-numeric or already-ignored
                        // values are set to C_IgnoredValue, so every numeric cell can go into the
                        // double column when the row is copied.
                        if (!double.TryParse(dataDr[colName].ToString(), out tmpDoubleValue) || tmpDoubleValue == T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        {
                            dataDr[colName] = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                        }
                    }


                    if (hourColName != null && dataDr[hourColName].ToString() == "0")
                    {
                        rowIgnored = true;
                    }
                    //parse numeric unit conversion fields, to double . if not possible, set ignored value
                    foreach (string colName in dicUnitConvFieldTypes.Keys)
                    {
                        // Conversion fields are also in the numeric list. This loop only adds the
                        // controller-to-user conversion, and skips it for rows marked by the day
                        // column.
                        if (!double.TryParse(dataDr[colName].ToString(), out tmpDoubleValue) || tmpDoubleValue == T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        {
                            dataDr[colName] = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                        }
                        else
                        {
                            if (!rowIgnored)
                            {
                                T.Enums.eUnitType currentUnitConversion = dicUnitConvFieldTypes[colName];
                                dataDr[colName] = T.clsMngStat_UnitsConverter.ConvertUnitValue(dataDr[colName].ToString(), currentUnitConversion, T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                            }
                            //if unit convertion resulted in empty string, set null
                            if (dataDr[colName].ToString() == string.Empty)
                            {
                                // An empty string can't be stored in a double column, so an empty
                                // conversion result becomes DBNull before the row is copied.
                                dataDr[colName] = DBNull.Value;
                            }
                        }
                    }

                    try
                    {
                        // Assigning ItemArray converts each value to the clone's column types. A
                        // value that still can't be read as a double throws, and the catch
                        // rethrows it.
                        DataRow newCopyRow = result.NewRow();
                        newCopyRow.ItemArray = dataDr.ItemArray;
                        result.Rows.Add(newCopyRow);
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
                result.TableName = "Data";
            }
            else
            {
                result = prmDataTable;
            }

            // Runs after the main pass and overwrites whatever that pass wrote. The value is
            // converted from its saved raw text as an absolute Temperture, whatever its MDT unit
            // type. The row index holds in the result because rows are copied in their original
            // order.
            if (prmCommandID == clsRNBLAPI.C_ExhaustAndTunnelFansMenuID && tunnelRainedRowIndex > -1)
            {
                DataRow trDr = result.Rows[tunnelRainedRowIndex];

                if (!double.TryParse(tunnelRainedValue, out tmpDoubleValue) ||  tmpDoubleValue == T.clsMngStat_UnitsConverter.C_IgnoredValue)
                {
                    trDr[rainedRowKey] = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                }
                else
                {
                    trDr[rainedRowKey] = T.clsMngStat_UnitsConverter.ConvertUnitValue(tunnelRainedValue, T.Enums.eUnitType.Temperture, T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);

                    //if unit convertion resulted in empty string, set null
                    if (trDr[rainedRowKey].ToString() == string.Empty)
                    {
                        trDr[rainedRowKey] = DBNull.Value;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Builds the view model for settings screens. Data holds key/text pairs and is transposed
        /// into the one-row "Data_View". A copy of MDT gets an HTML input template and a parsed
        /// list of values per field. Child fields are moved under their parent's ChildFields table,
        /// the result is grouped by ContainerID into "DicMDTByGroup", and Min/Max values are
        /// converted to the user's units.
        /// </summary>
        public void ResolveSettingsForView(int prmHouseNumber, int prmCommandID, bool prmIsSetPointCommand, T.clsResponseCommandData currDataObj, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            if (currDataObj.dsData.Tables.Contains("Data"))
            {
                AddTransposedTable(currDataObj.dsData, "Data", "key", "text", null, prmFarmUser, prmControllerUnitSettings);

                if (prmCommandID == clsRNBLAPI.C_HouseDimentionsMenuID && currDataObj.dsData.Tables.Contains("Data_View"))
                {
                    DataTable dtView = currDataObj.dsData.Tables["Data_View"];
                    if (dtView != null && dtView.Rows.Count > 0 && dtView.Columns.Contains("HouseDimensions_Width") && dtView.Columns.Contains("HouseDimensions_Height") && dtView.Columns.Contains("HouseDimensions_WallHeight") && dtView.Columns.Contains("HouseDimensions_TotalArea"))
                    {
                        DataRow dr = dtView.Rows[0];
                        double width;
                        double height;
                        double wallHeight;
                        if (double.TryParse(dr["HouseDimensions_Width"].ToString(), out width) && double.TryParse(dr["HouseDimensions_Height"].ToString(), out height) && double.TryParse(dr["HouseDimensions_WallHeight"].ToString(), out wallHeight))
                        {
                            // Rectangle below the wall height plus a triangle above it. Width 12,
                            // height 6 and wall height 4 give 12×4 + (6−4)×12/2 = 48 + 12 = 60.
                            double area = (wallHeight * width) + ((height - wallHeight) * width / 2);
                            dr["HouseDimensions_TotalArea"] = area.ToString();
                        }
                    }
                }
            }

            if (currDataObj.dsData.Tables.Contains("MDT"))
            {
                // Working on a copy keeps the original MDT free of the added columns and of the
                // child-row removals below.
                DataTable dtFinalMdt = currDataObj.dsData.Tables["MDT"].Copy();
                //add additional columns to the table for later data
                dtFinalMdt.Columns.Add("SettingsHtmlTemplateStr");
                dtFinalMdt.Columns.Add("ListOfValues_Arr", typeof(DataTable));
                dtFinalMdt.Columns.Add("ChildFields", typeof(DataTable));

                Dictionary<string, DataRow> dicFinalMdtFieldsDr = new Dictionary<string, DataRow>();
                Dictionary<string, List<DataRow>> dicFinalMdtParentChildrens = new Dictionary<string, List<DataRow>>();
                // Parent/child nesting runs only when MDT has a ParentField column. Otherwise both
                // dictionaries stay empty and every field stays top-level.
                bool mdtContainsParentField = dtFinalMdt.Columns.Contains("ParentField");

                foreach (DataRow drRow in dtFinalMdt.Rows)
                {
                    //Populate collections for later logic
                    if (mdtContainsParentField)
                    {
                        string fieldName = drRow["FieldName"].ToString();
                        if (!dicFinalMdtFieldsDr.ContainsKey(fieldName))
                        {
                            dicFinalMdtFieldsDr.Add(fieldName, drRow);
                        }
                        string parentField = drRow["ParentField"].ToString();
                        if (!string.IsNullOrWhiteSpace(parentField))
                        {
                            if (!dicFinalMdtParentChildrens.ContainsKey(parentField))
                            {
                                dicFinalMdtParentChildrens.Add(parentField, new List<DataRow>());
                            }
                            dicFinalMdtParentChildrens[parentField].Add(drRow);
                        }
                    }

                    // Names the client-side model object the generated input binds to. Set-point
                    // commands bind to setPointData_View, all others to settingsData.
                    string settingsDataValue = "settingsData";
                    if (prmIsSetPointCommand)
                    {
                        settingsDataValue = "setPointData_View";
                    }

                    string falseText = "Off";
                    string trueText = "On";

                    //process LOV and resolve settings html template
                    DataTable dtListOfValues = GetListOfValuesAsDataTable(drRow["ListOfValues"].ToString());
                    drRow["ListOfValues_Arr"] = dtListOfValues;
                    if (drRow["FieldType"].ToString().Trim() == "FT_CheckboxSlider" && dtListOfValues != null)
                    {
                        // Value "0" supplies the off label and "1" the on label. ToDictionary
                        // throws if two list items share the same Value.
                        Dictionary<string, string> dicTexts = dtListOfValues.AsEnumerable().ToDictionary(row => row["Value"].ToString(), row => row["Text"].ToString());
                        if (dicTexts.ContainsKey("0")) { falseText = dicTexts["0"]; }
                        if (dicTexts.ContainsKey("1")) { trueText = dicTexts["1"]; }
                    }
                    // Placeholders: {0} field type, {1} field name, {2} readonly flag, {3} model
                    // object, {4} on text, {5} off text. The binding path is model.field, for
                    // example settingsData.FanSpeed.
                    drRow["SettingsHtmlTemplateStr"] = string.Format("<settings-row-input data-input-type='{0}'  data-model-obj='{3}' data-field-name='{1}' data-set-ng-model='{3}.{1}' data-list-of-values='dicListOfValues.{1}'  data-on-text='{4}' data-off-text='{5}' data-true-value='true' data-false-value='false' data-placeholder-text='--select--' data-is-readonly='{2}'></settings-row-input>", drRow["FieldType"].ToString(), drRow["FieldName"].ToString(), drRow["IsReadOnly"].ToString(), settingsDataValue, trueText, falseText);
                }


                if (dicFinalMdtParentChildrens.Count > 0)
                {
                    foreach (string parentField in dicFinalMdtParentChildrens.Keys)
                    {
                        if (dicFinalMdtFieldsDr.ContainsKey(parentField))
                        {
                            DataRow parentMdtDr = dicFinalMdtFieldsDr[parentField];
                            DataTable mdtChildFields;
                            // The first child of a parent gets a schema clone of the working MDT.
                            // Later children reuse the same table.
                            if (parentMdtDr["ChildFields"] == DBNull.Value)
                            {
                                mdtChildFields = dtFinalMdt.Clone();
                                parentMdtDr["ChildFields"] = mdtChildFields;
                            }
                            else
                            {
                                mdtChildFields = parentMdtDr["ChildFields"] as DataTable;
                            }

                            foreach (DataRow childMdtDr in dicFinalMdtParentChildrens[parentField])
                            {
                                // The child is copied into its parent's table and then removed
                                // from the top level, so it appears only nested. Children whose
                                // parent field isn't in MDT stay top-level.
                                mdtChildFields.ImportRow(childMdtDr);
                                dtFinalMdt.Rows.Remove(childMdtDr);
                            }
                        }
                    }
                }

                // Groups the working MDT into a table named "DicMDTByGroup", grouped by
                // ContainerID and sorted by ContainerID then VisibleIndex. The loop below reads
                // each group's rows from its "Data" cell.
                DataTable dtSectionsMDT = clsHelperMngStat_AdoDataSet.ConvertTableToTableDictionary(dtFinalMdt, "DicMDTByGroup", "ContainerID", "ContainerID,VisibleIndex");

                foreach (DataRow drGroupItem in dtSectionsMDT.Rows)
                {
                    DataTable dtGroupMDT = drGroupItem["Data"] as DataTable;

                    if(dtGroupMDT != null) {

                        // for each row in the group
                        foreach (DataRow drRow in dtGroupMDT.Rows) {
                            double minValue = 0, maxValue = 0;
                            // A bound of -1 on either side, or a bound that doesn't parse, skips
                            // conversion for both. Conversion also needs both the user's and the
                            // controller's unit settings.
                            if (double.TryParse(drRow["MinValue"].ToString(), out minValue) && double.TryParse(drRow["MaxValue"].ToString(), out maxValue) && minValue != -1 && maxValue != -1 && prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null)
                            {
                                string unitType = drRow["UnitType"].ToString();
                                if (DicUintsConvesionFieldTypes.ContainsKey(unitType) && T.clsMngStat_UnitsConverter.IsConversionRequired(DicUintsConvesionFieldTypes[unitType], prmFarmUser.UnitConverterSettings, prmControllerUnitSettings, true))
                                {
                                    drRow["MinValue"] = T.clsMngStat_UnitsConverter.ConvertUnitValue(minValue, DicUintsConvesionFieldTypes[unitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                                    drRow["MaxValue"] = T.clsMngStat_UnitsConverter.ConvertUnitValue(maxValue, DicUintsConvesionFieldTypes[unitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                                }
                            }
                        }
                    }
                }
                // Replaces any "DicMDTByGroup" table already in the DataSet.
                SafeAddTableDataSet(currDataObj.dsData, dtSectionsMDT);
            }
        }

        /// <summary>
        /// Parses "text:value;text:value" into rows with Value and Text columns. Null, empty or "0"
        /// returns null, and callers treat that as "no list". Items that don't split into exactly
        /// two parts, such as "a" or "a:b:c", are dropped. Regex.Split is used with ";" and ":",
        /// which have no special regex meaning.
        /// </summary>
        public static DataTable GetListOfValuesAsDataTable(string prmListOfValuesStr)
        {
            DataTable result = null;
            if (prmListOfValuesStr != null && !string.IsNullOrEmpty(prmListOfValuesStr) && prmListOfValuesStr.ToString() != "0")
            {
                result = new DataTable("ListOfValues_Arr");
                result.Columns.Add("Value");
                result.Columns.Add("Text");

                foreach (string lvItemStr in Regex.Split(prmListOfValuesStr, c_listOfValuesItemsDelimiter))
                {
                    string[] lvItemArr = Regex.Split(lvItemStr, c_listOfValuesTextValueDelimiter);
                    // make sure that received 2 items to not prevent failer in onnection between conrot and mobile database.
                    if (lvItemArr.Length == 2)
                    {
                        DataRow drNewRow = result.NewRow();
                        drNewRow["Text"] = lvItemArr[0];
                        drNewRow["Value"] = lvItemArr[1];
                        result.Rows.Add(drNewRow);
                    }

                }
            }
            return result;
        }

        /// <summary>
        /// Removes any table with the same name as prmDataTable, and also a table named
        /// prmTableName if one is given, then adds prmDataTable. This lets a rebuilt table replace
        /// an older one. Both removals happen before the add, so passing a table that is itself in
        /// the DataSet under that name removes it and adds it back.
        /// </summary>
        public static void SafeAddTableDataSet(DataSet prmDataSet, DataTable prmDataTable, string prmTableName = null)
        {
            if (prmDataSet != null && prmDataTable != null)
            {
                if (prmDataSet.Tables.Contains(prmDataTable.TableName))
                {
                    prmDataSet.Tables.Remove(prmDataTable.TableName);
                }

                if (!string.IsNullOrWhiteSpace(prmTableName) && prmDataSet.Tables.Contains(prmTableName))
                {
                    prmDataSet.Tables.Remove(prmTableName);
                }
                prmDataSet.Tables.Add(prmDataTable);
            }

        }

        /// <summary>
        /// Builds two container tables, "GridTables" and "ExtraTables". Each row describes one
        /// grid: container id, column model, column definitions, data and flags. Complex-grid
        /// screens slice Data into per-container tables by SecondaryMDT row ranges. Otherwise one
        /// container is found from the page's tab mapping or its table element, and the whole Data
        /// table goes to it. The main-table commands are excluded because PrepareMainTableForGUI
        /// handles them.
        /// </summary>
        public void ResolveTableColumnsForKendoUI(int prmHouseNumber, int prmCommandID, bool prmIsSetPointCommand, T.clsResponseCommandData currDataObj, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            if (clsRNBLAPI.C_MainTable != prmCommandID && clsRNBLAPI.C_FastMainTable != prmCommandID && clsRNBLAPI.C_MainTableForComparison != prmCommandID && currDataObj != null && currDataObj.dsData != null && currDataObj.dsData.Tables != null && currDataObj.dsData.Tables.Contains("MDT"))
            {
                Dictionary<string, DataTable> dicColumnsDefinitionTables;
                DataTable dtMDT = currDataObj.dsData.Tables["MDT"];
                //create new table to hold all data for UI (all rows for all containers)
                DataTable dtDataTables = CreateKendoDefinitionsTable();
                dtDataTables.TableName = "GridTables";
                DataTable dtDataExtraTables = CreateKendoDefinitionsTable();
                dtDataExtraTables.TableName = "ExtraTables";

                DataRow currDrColumnsTableContainer = null;
                DataRow currDrExtraTablesContainer = null;
                T.clsMenuItemForLayout currMenuItemObj = null;

                //get selected menu object to be used to filter columns and change columns settings
                bool isHistoryTable = false;

                // currMenuItemObj stays null when the house or the command has no layout entry.
                // Every container property is then null, which the flags below turn into false.
                if (DicHouseWorkSpaces != null && DicHouseWorkSpaces.ContainsKey(prmHouseNumber))
                {
                    Dictionary<int, T.clsMenuItemForLayout> dicMenuItemsForLayout = DicHouseWorkSpaces[prmHouseNumber].DicMenuItemsForLayout;
                    if (dicMenuItemsForLayout != null && dicMenuItemsForLayout.ContainsKey(prmCommandID))
                    {
                        currMenuItemObj = dicMenuItemsForLayout[prmCommandID];
                        if (currMenuItemObj.PageObj != null)
                        {
                            isHistoryTable = currMenuItemObj.PageObj.IsHistoryTable;
                        }
                    }
                }


                // handle two grids deffinition
                if (HsScreensWithComplexGrid.Contains(prmCommandID) && currDataObj.dsData.Tables.Contains("SecondaryMDT") &&
                    currDataObj.dsData.Tables["SecondaryMDT"].Rows.Count > 0)
                {
                    DataTable dtSecondaryMdt = currDataObj.dsData.Tables["SecondaryMDT"];
                    DataTable dtData = currDataObj.dsData.Tables.Contains("Data") ? currDataObj.dsData.Tables["Data"].Copy() : null;
                    DataTable dtSliced = null;
                    int fromRow = 0;
                    int toRow = 0;

                    // One pass per SecondaryMDT row. Rows carrying a ReadonlyColumnName only
                    // define readonly conditions for SetRowConditions and produce no grid.
                    foreach (DataRow drVisible in dtSecondaryMdt.Rows)
                    {
                        // there is no point to create empty tables
                        if (dtSecondaryMdt.Columns.Contains("ReadonlyColumnName") && !string.IsNullOrWhiteSpace(drVisible["ReadonlyColumnName"].ToString()))
                        {
                            continue;
                        }

                        // The filter limits the MDT view to this container's fields, for both the
                        // type resolution and the column definitions. It stays on the view after
                        // the loop, so later code that reads dtMDT.DefaultView sees the last
                        // container's filter.
                        dtMDT.DefaultView.RowFilter = string.Format("ContainerID = '{0}'", drVisible["ContainerID"]);

                        // Rows are picked by index from a copy of Data, both ends included.
                        // FromRow 0 and ToRow 4 take the first five rows. Invalid bounds leave the
                        // container with a null Data cell.
                        if (dtData != null && drVisible["FromRow"] != null && drVisible["ToRow"] != null && int.TryParse(drVisible["FromRow"].ToString(), out fromRow) && int.TryParse(drVisible["ToRow"].ToString(), out toRow) && fromRow >= 0 && toRow >= 0)
                        {
                            DataRow[] slicedRows = dtData.AsEnumerable().Where((row, index) => index >= fromRow && index <= toRow).ToArray();
                            // CopyToDataTable throws on an empty sequence, so an empty slice
                            // becomes an empty schema clone instead.
                            dtSliced = slicedRows.Length > 0 ? slicedRows.CopyToDataTable() : dtData.Clone();
                            dtSliced = ResolveDataTableFieldTypesAndUnitTypes(prmCommandID, dtSliced, dtMDT.DefaultView.ToTable(), prmFarmUser, prmControllerUnitSettings, isHistoryTable);
                        }
                        else
                        {
                            dtSliced = null;
                        }

                        //process extra tables : like - weather, alarm, timer page containers...
                        object oIsExtraTable = GetContainerProperty(currMenuItemObj, drVisible["ContainerID"].ToString(),
                            "IsExtraTable");
                        object oColumnsIsReadOnly = GetContainerProperty(currMenuItemObj, drVisible["ContainerID"].ToString(),
                            "IsReadOnly");
                        object oEmptyCellsAreEditable = GetContainerProperty(currMenuItemObj, drVisible["ContainerID"].ToString(), "IsEmptyCellsEditable");
                        object oIsScrollDown = GetContainerProperty(currMenuItemObj, drVisible["ContainerID"].ToString(), "IsScrollDown");
                        // Extra tables, such as weather, alarm or timer containers, carry only
                        // data and flags, with no column definitions.
                        if (clsHelperMngStat_Convert.ChkNullBool(oIsExtraTable))
                        {
                            currDrExtraTablesContainer = dtDataExtraTables.NewRow();
                            currDrExtraTablesContainer["ContainerID"] = drVisible["ContainerID"];
                            currDrExtraTablesContainer["Data"] = dtSliced;

                            currDrExtraTablesContainer["IsReadOnly"] = clsHelperMngStat_Convert.ChkNullBool(oColumnsIsReadOnly);
                            currDrExtraTablesContainer["IsEmptyCellsEditable"] = clsHelperMngStat_Convert.ChkNullBool(oEmptyCellsAreEditable);
                            currDrExtraTablesContainer["IsScrollDown"] = clsHelperMngStat_Convert.ChkNullBool(oIsScrollDown);
                            dtDataExtraTables.Rows.Add(currDrExtraTablesContainer);
                            continue;
                        }
                        else
                        {
                            object oColumnsIsHeaderHidden = GetContainerProperty(currMenuItemObj, drVisible["ContainerID"].ToString(), "IsHeaderHidden");
                            dicColumnsDefinitionTables = CreateColumnsDefinitionObjects(prmCommandID, prmIsSetPointCommand, dtMDT.DefaultView, currMenuItemObj, prmFarmUser, prmControllerUnitSettings);
                            currDrColumnsTableContainer = dtDataTables.NewRow();
                            currDrColumnsTableContainer["ContainerID"] = drVisible["ContainerID"];
                            currDrColumnsTableContainer["ColumnsModel"] = dicColumnsDefinitionTables["ColumnsModel"];
                            currDrColumnsTableContainer["ColumnsDefinitions"] = dicColumnsDefinitionTables["ColumnsDefinitions"];
                            currDrColumnsTableContainer["Data"] = dtSliced;
                            currDrColumnsTableContainer["IsHeaderHidden"] = clsHelperMngStat_Convert.ChkNullBool(oColumnsIsHeaderHidden);
                            currDrColumnsTableContainer["IsReadOnly"] = clsHelperMngStat_Convert.ChkNullBool(oColumnsIsReadOnly);
                            currDrColumnsTableContainer["IsEmptyCellsEditable"] = clsHelperMngStat_Convert.ChkNullBool(oEmptyCellsAreEditable);
                            currDrColumnsTableContainer["IsScrollDown"] = clsHelperMngStat_Convert.ChkNullBool(oIsScrollDown);

                            dtDataTables.Rows.Add(currDrColumnsTableContainer);
                        }
                    }

                    // Once any container was built, the full Data table is removed so the client
                    // reads only the per-container slices.
                    if (dtDataTables.Rows.Count > 0 || dtDataExtraTables.Rows.Count > 0)
                    {
                        if (currDataObj.dsData.Tables.Contains("Data"))
                        {
                            currDataObj.dsData.Tables.Remove("Data");
                        }
                    }
                }

                // Reached for screens that aren't complex grids, and for complex grids whose
                // SecondaryMDT produced no container.
                if (dtDataTables.Rows.Count == 0 && dtDataExtraTables.Rows.Count == 0)
                {

                    string screenContainerID = null;
                    object oColumnsIsReadOnly = null;
                    object oEmptyCellsAreEditable = null;
                    object oIsScrollDown = null;

                    // build screen container id, container is defined by tab
                    //try to look for selected tab
                    clsPageContentItem tabItem = currMenuItemObj?.PageObj?.lsElement.Find(item => item.Type == eContentType.Tab && item.Param.ContainsKey("TabsCommands") && item.Param.ContainsKey("TabsContainers"));
                    if (tabItem != null)
                    {
                        string[] tabCommandsLsStr = tabItem.Param["TabsCommands"].ToString().Split('#');
                        string[] tabContainersLsStr = tabItem.Param["TabsContainers"].ToString().Split('#');

                        for (int i = 0; i < tabCommandsLsStr.Length; i++)
                        {
                            if (tabCommandsLsStr[i].Trim() == prmCommandID.ToString() && i < tabContainersLsStr.Length)
                            {
                                screenContainerID = tabContainersLsStr[i];
                                break;
                            }
                        }
                    }
                    //no tabs.. try to look for selected table
                    else
                    {
                        // Without tabs, the first Table or Table_History element's ID is used.
                        // GetPageContainersByPageObj gives table elements without an ID the ID
                        // "Data", so the lookup finds one whenever the layout was built by
                        // CreateDicMenuItemsForLayout.
                        screenContainerID = currMenuItemObj?.PageObj?.lsElement
                            .Where(item => item.Type == eContentType.Table || item.Type == eContentType.Table_History)
                            .Select(item => item.Param["ID"].ToString())

                            //should only have one since only one table per
                            .FirstOrDefault();
                    }

                    //get definitions for found table (if exists)
                    if (!string.IsNullOrEmpty(screenContainerID))
                    {
                        //process extra tables : like - weather, alarm, timer page containers...
                        object oIsExtraTable = GetContainerProperty(currMenuItemObj, screenContainerID,
                            "IsExtraTable");
                        oColumnsIsReadOnly = GetContainerProperty(currMenuItemObj, screenContainerID,
                            "IsReadOnly");
                        oEmptyCellsAreEditable = GetContainerProperty(currMenuItemObj, screenContainerID, "IsEmptyCellsEditable");
                        oIsScrollDown = GetContainerProperty(currMenuItemObj, screenContainerID, "IsScrollDown");
                    }

                    // handle case of second references if page contain complex table and not definetion in field level
                    if (currMenuItemObj?.PageObj != null && currMenuItemObj.PageObj.lsElement.Any(item => item.Type == eContentType.Table_History) && currDataObj.dsData.Tables.Contains("SecondaryMDT") &&
                        currDataObj.dsData.Tables["SecondaryMDT"].Rows.Count > 0 && currDataObj.dsData.Tables.Contains("Data")) 
                    {
                        // handle readonly - If the screen is a complex table screen, all rows a grouped by secondary MDT definition
                        DataTable dtSecondaryMdt = currDataObj.dsData.Tables["SecondaryMDT"];
                        DataTable dtData = currDataObj.dsData.Tables["Data"];
                        dtData.Columns.Add("GroupName");
                        dtData.Columns.Add("IsGroupReadonly", typeof(bool));

                        // for each row with valid data rows range the MAIN DT data will be modified/populated
                        string groupName;
                        Dictionary<string, string> dicGroupsLastValue = new Dictionary<string, string>();
                        int fromRow = 0;
                        int toRow = 0;
                        // handle if readonly is defined
                        bool isReadonlyDefined = dtSecondaryMdt.Columns.Contains("IsGroupReadonly");
                        foreach (DataRow drVisible in dtSecondaryMdt.Rows)
                        {
                            // contains valid definiation
                            if (drVisible["FromRow"] != null && drVisible["ToRow"] != null && int.TryParse(drVisible["FromRow"].ToString(), out fromRow) && int.TryParse(drVisible["ToRow"].ToString(), out toRow) && fromRow >= 0 && toRow >= 0)
                            {
                                // if there is no valid relation to the test table
                                if (dtSecondaryMdt.Columns.Contains("ReadonlyColumnName") && !string.IsNullOrWhiteSpace(drVisible["ReadonlyColumnName"].ToString()))
                                {
                                    continue;
                                }

                                // Also stops at the last Data row, so ranges past the end are cut
                                // short instead of throwing.
                                for (int rowIndex = fromRow; rowIndex <= toRow && rowIndex < dtData.Rows.Count; rowIndex++)
                                {
                                    groupName = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, drVisible["GroupName"].ToString());

                                    // each group keeps the index of its first row to keep the sort by rows index
                                    if (!dicGroupsLastValue.ContainsKey(groupName))
                                    {
                                        // The group name is prefixed with the zero-padded index of
                                        // its first row. "Valves" first seen at row 7 becomes
                                        // "007@@Valves", so sorting by group name keeps the row
                                        // order for indexes up to 999.
                                        dicGroupsLastValue.Add(groupName, rowIndex.ToString().PadLeft(3, '0') + "@@" + groupName);
                                    }

                                    groupName = dicGroupsLastValue[groupName];
                                    dtData.Rows[rowIndex]["GroupName"] = groupName;
                                    // A DataRow's bool value gives "True" through ToString, so
                                    // either a bool column or the literal text "True" counts as
                                    // readonly.
                                    dtData.Rows[rowIndex]["IsGroupReadonly"] = isReadonlyDefined && drVisible["IsGroupReadonly"].ToString() == "True";
                                }
                            }
                        }

                    }

                    //regular tables (not extra tables like weather, alarm, timer..) 
                    {
                        DataTable dtData = currDataObj.dsData.Tables["Data"];
                        if (currMenuItemObj != null && currMenuItemObj.PageObj != null && !string.IsNullOrWhiteSpace(currMenuItemObj.PageObj.RowsFilter))
                        {
                            try
                            {
                                // RowsFilter is a DataView filter expression taken from the page.
                                // An invalid expression is logged and the unfiltered table is
                                // used.
                                dtData.DefaultView.RowFilter = currMenuItemObj.PageObj.RowsFilter;
                                dtData = dtData.DefaultView.ToTable();
                            }
                            catch (Exception filterExc)
                            {
                                LogManagerObj.AddExceptionMessageToLog(filterExc, "RowsFilter Error");
                            }
                        }
                        // Uses the current MDT view, which is still filtered if the complex-grid
                        // branch ran.
                        dtData = ResolveDataTableFieldTypesAndUnitTypes(prmCommandID, dtData, dtMDT.DefaultView.ToTable(), prmFarmUser, prmControllerUnitSettings, isHistoryTable);

                        dicColumnsDefinitionTables = CreateColumnsDefinitionObjects(prmCommandID, prmIsSetPointCommand, dtMDT.DefaultView, currMenuItemObj, prmFarmUser, prmControllerUnitSettings);

                        // The column tables are added at the top level of the DataSet as well as
                        // referenced from the GridTables row.
                        SafeAddTableDataSet(currDataObj.dsData, dicColumnsDefinitionTables["ColumnsModel"]);
                        SafeAddTableDataSet(currDataObj.dsData, dicColumnsDefinitionTables["ColumnsDefinitions"]);

                        currDrColumnsTableContainer = dtDataTables.NewRow();
                        // May be null when neither a tab mapping nor a table element was found.
                        currDrColumnsTableContainer["ContainerID"] = screenContainerID;
                        currDrColumnsTableContainer["ColumnsModel"] = dicColumnsDefinitionTables["ColumnsModel"];
                        currDrColumnsTableContainer["ColumnsDefinitions"] = dicColumnsDefinitionTables["ColumnsDefinitions"];
                        currDrColumnsTableContainer["Data"] = dtData;
                        currDrColumnsTableContainer["IsHeaderHidden"] = false;
                        currDrColumnsTableContainer["IsReadOnly"] = clsHelperMngStat_Convert.ChkNullBool(oColumnsIsReadOnly);
                        currDrColumnsTableContainer["IsEmptyCellsEditable"] = clsHelperMngStat_Convert.ChkNullBool(oEmptyCellsAreEditable);
                        currDrColumnsTableContainer["IsScrollDown"] = clsHelperMngStat_Convert.ChkNullBool(oIsScrollDown);

                        dtDataTables.Rows.Add(currDrColumnsTableContainer);
                        // Replaces the old "Data" table with the converted one. When the converted
                        // table is the same object, it is removed and added back.
                        SafeAddTableDataSet(currDataObj.dsData, dtData, "Data");
                    }
                }
                // Both container tables are added even when empty, so the client can always look
                // them up by name.
                SafeAddTableDataSet(currDataObj.dsData, dtDataTables);
                SafeAddTableDataSet(currDataObj.dsData, dtDataExtraTables);
            }
        }

        /// <summary>
        /// Looks up a property in the page container parameters keyed by container id. Returns null
        /// when the menu item, its containers, the container or the property is missing.
        /// </summary>
        public static object GetContainerProperty(T.clsMenuItemForLayout prmMenuItem, string prmContainerID, string prmPropertyName)
        {
            object result = null;
            if (prmMenuItem != null && prmMenuItem.PageContainers != null && prmMenuItem.PageContainers.ContainsKey(prmContainerID) && prmMenuItem.PageContainers[prmContainerID].ContainsKey(prmPropertyName))
            {
                result = prmMenuItem.PageContainers[prmContainerID][prmPropertyName];
            }
            return result;
        }

        /// <summary>
        /// Walks the MDT view in view order and builds one Kendo column definition per field,
        /// nested under group header rows when GroupName changes. It also fills a field →
        /// {"editable": false} map for non-editable fields. MDT has to include ContainerID,
        /// FieldName, HeaderText, FieldType, IsReadOnly, IsIgnored, ListOfValues, DisplayFormat,
        /// CellCss, ColWidth, EditFormat, MinValue, MaxValue, DefaultValue, DataType, UnitType,
        /// KeyPadType, KeyPadTitle and GroupName, because they are indexed directly. Returns
        /// "ColumnsModel" (table ColumnsModelFields) and "ColumnsDefinitions".
        /// </summary>
        public static Dictionary<string, DataTable> CreateColumnsDefinitionObjects(int prmCommandID, bool prmIsSetPointCommand, DataView prmDvMDT, T.clsMenuItemForLayout prmMenuItemForLayout, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            Dictionary<string, DataTable> result = new Dictionary<string, DataTable>();
            Dictionary<string, Dictionary<string, bool>> dicColumnsModelFields = new Dictionary<string, Dictionary<string, bool>>();

            DataTable dtColumnsModelFields = new DataTable();
            dtColumnsModelFields.TableName = "ColumnsModelFields";
            dtColumnsModelFields.Columns.Add("ModelFieldsData", typeof(Dictionary<string, Dictionary<string, bool>>));
            DataRow drColumnsModelFields = dtColumnsModelFields.NewRow();
            // The cell holds the dictionary object, so entries HandleModelIsEditable adds later in
            // the loop are visible through this row.
            drColumnsModelFields["ModelFieldsData"] = dicColumnsModelFields;
            dtColumnsModelFields.Rows.Add(drColumnsModelFields);


            DataTable dtColumnsDefinitions = CreateColumnsDefinitionsTable();
            int colCounter = 1;
            string lastGroupName = "";
            // Points to the top-level table or to the nested "columns" table of the current group.
            // HandleGroupColumns switches it through ref.
            DataTable currDtColumnsDefinitions = dtColumnsDefinitions;
            foreach (DataRowView currDrvMDT in prmDvMDT)
            {
                bool containerIsReadOnly = clsHelperMngStat_Convert.ChkNullBool(GetContainerProperty(prmMenuItemForLayout, currDrvMDT["ContainerID"].ToString(),
                    "IsReadOnly"));

                //***************************************
                //**  handle group columns
                HandleGroupColumns(dtColumnsDefinitions, ref lastGroupName, ref currDtColumnsDefinitions, currDrvMDT.Row);

                //***************************************
                //**  handle column models
                HandleModelIsEditable(dicColumnsModelFields, currDrvMDT.Row);

                //***************************************
                //**  handle column definition
                DataRow currDrColumnDefinition = currDtColumnsDefinitions.NewRow();
                currDrColumnDefinition["field"] = currDrvMDT["FieldName"];
                currDrColumnDefinition["title"] = currDrvMDT["HeaderText"];

                //process mobile title if exists
                if (currDrvMDT.DataView.Table.Columns.Contains("MobileHeaderText"))
                {
                    currDrColumnDefinition["mobileTitle"] = currDrvMDT["MobileHeaderText"];
                }

                currDrColumnDefinition["FieldType"] = currDrvMDT["FieldType"];

                //IsReadOnly container Property overrides
                if (containerIsReadOnly)
                {
                    currDrColumnDefinition["IsReadOnly"] = containerIsReadOnly;
                }
                else
                {
                    currDrColumnDefinition["IsReadOnly"] = currDrvMDT["IsReadOnly"];
                }

                // Ignored fields still get a definition but are hidden, so their values stay in
                // the grid's data.
                if (currDrvMDT["IsIgnored"].ToString().ToLower().Trim() == "true")
                {
                    currDrColumnDefinition["hidden"] = true;
                }
                else
                {
                    currDrColumnDefinition["hidden"] = false;
                }

                currDrColumnDefinition["ContainerID"] = currDrvMDT["ContainerID"];

                //***************************************
                //**  process display template(for UI Kendo Grid display)
                if (!HsIgnoredFieldTypesForUITemplate.Contains(currDrvMDT["FieldType"].ToString().ToLower()))
                {
                    string falseText = "Off";
                    string trueText = "On";
                    string fieldType = currDrvMDT["FieldType"].ToString().Trim().ToLower();
                    // Dynamic lists keep the raw list string for the client. Every other type gets
                    // it parsed into a ListOfValues_Arr table.
                    if (fieldType == "ft_dynamiclist")
                    {
                        currDrColumnDefinition["ListOfValues"] = currDrvMDT["ListOfValues"];

                    }
                    else
                    {
                        DataTable dtListOfValues = GetListOfValuesAsDataTable(currDrvMDT["ListOfValues"].ToString());
                        currDrColumnDefinition["ListOfValues_Arr"] = dtListOfValues;
                        // For toggle-style types, list value "0" supplies the off label and "1"
                        // the on label. Without a list they stay "Off"/"On".
                        if (new List<string>() {  "ft_togglebtn", "ft_onofftogglebtn" ,
                            "ft_checkboxslider" , "ft_booleanstring" }.Any(ft => ft == fieldType) && dtListOfValues != null)
                        {
                            Dictionary<string, string> dicTexts = dtListOfValues.AsEnumerable().ToDictionary(row => row["Value"].ToString(), row => row["Text"].ToString());
                            if (dicTexts.ContainsKey("0"))
                            {
                                falseText = dicTexts["0"];
                            }
                            if (dicTexts.ContainsKey("1"))
                            {
                                trueText = dicTexts["1"];
                            }
                        }
                    }

                    currDrColumnDefinition["template"] = GetKendoGridTemplateByFieldType(currDrvMDT["FieldName"].ToString().Trim(), fieldType, currDrvMDT["ContainerID"].ToString(), falseText, trueText);
                }
                else
                {
                    currDrColumnDefinition["template"] = string.Format("#: kendoUtils.setCellValue(data.{0}, '{1}') #", currDrvMDT["FieldName"].ToString().Trim(), currDrvMDT["DisplayFormat"].ToString().Trim());
                }

                // CellCss becomes the cell's "class" attribute. An empty CssCss value leaves the
                // attribute dictionary empty.
                Dictionary<string, string> dicCellAttributes = new Dictionary<string, string>();
                string currentCellCssValue = clsHelperMngStat_Convert.ChkNullStr(currDrvMDT["CellCss"]);
                if (!string.IsNullOrWhiteSpace(currentCellCssValue))
                {
                    dicCellAttributes.Add("class", currentCellCssValue);
                }
                currDrColumnDefinition["attributes"] = dicCellAttributes;

                // A width of "0" leaves the width unset, so the grid sizes the column itself.
                if (currDrvMDT["ColWidth"] != null && currDrvMDT["ColWidth"].ToString().Trim() != "0")
                {
                    currDrColumnDefinition["width"] = currDrvMDT["ColWidth"];
                }

                if (currDrvMDT.DataView.Table.Columns.Contains("MobileColWidth") && currDrvMDT["MobileColWidth"] != null && currDrvMDT["MobileColWidth"].ToString().Trim() != "0")
                {
                    currDrColumnDefinition["mobileWidth"] = currDrvMDT["MobileColWidth"];
                }

                currDrColumnDefinition["EditFormat"] = currDrvMDT["EditFormat"];
                currDrColumnDefinition["DisplayFormat"] = currDrvMDT["DisplayFormat"];
                currDrColumnDefinition["MinValue"] = currDrvMDT["MinValue"];
                currDrColumnDefinition["MaxValue"] = currDrvMDT["MaxValue"];
                double minValue = 0, maxValue = 0;
                // The same Min/Max conversion as ResolveSettingsForView. A bound of -1 or a
                // missing unit setting keeps the raw MDT values already copied above.
                if (double.TryParse(currDrvMDT["MinValue"].ToString(), out minValue) && double.TryParse(currDrvMDT["MaxValue"].ToString(), out maxValue) && minValue != -1 && maxValue != -1 && prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null)
                {
                    string unitType = currDrvMDT["UnitType"].ToString();
                    if (DicUintsConvesionFieldTypes.ContainsKey(unitType) && T.clsMngStat_UnitsConverter.IsConversionRequired(DicUintsConvesionFieldTypes[unitType], prmFarmUser.UnitConverterSettings, prmControllerUnitSettings, true))
                    {
                        currDrColumnDefinition["MinValue"] = T.clsMngStat_UnitsConverter.ConvertUnitValue(minValue, DicUintsConvesionFieldTypes[unitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                        currDrColumnDefinition["MaxValue"] = T.clsMngStat_UnitsConverter.ConvertUnitValue(maxValue, DicUintsConvesionFieldTypes[unitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                    }
                }
                currDrColumnDefinition["DefaultValue"] = currDrvMDT["DefaultValue"];
                currDrColumnDefinition["DataType"] = currDrvMDT["DataType"];
                currDrColumnDefinition["UnitType"] = currDrvMDT["UnitType"];
                currDrColumnDefinition["KeyPadType"] = currDrvMDT["KeyPadType"];
                currDrColumnDefinition["KeyPadTitle"] = currDrvMDT["KeyPadTitle"];

                if (currDrvMDT.DataView.Table.Columns.Contains("ParentField"))
                {
                    currDrColumnDefinition["ParentField"] = currDrvMDT["ParentField"];
                }

                if (currDrvMDT.DataView.Table.Columns.Contains("ReadOnlyCondition"))
                {
                    currDrColumnDefinition["ReadOnlyCondition"] = currDrvMDT["ReadOnlyCondition"];
                }

                currDtColumnsDefinitions.Rows.Add(currDrColumnDefinition);
                colCounter++;
            }

            result.Add("ColumnsModel", dtColumnsModelFields);
            result.Add("ColumnsDefinitions", dtColumnsDefinitions);
            return result;
        }

        /// <summary>
        /// Returns a Kendo template string for a lower-cased field type, or null for types with no
        /// case. In the format strings, doubled braces become literal braces in the output, so "{{
        /// # checked # }}" is emitted as "{ # checked # }". "#: … #" outputs an HTML-encoded value
        /// and "#= … #" inserts raw markup.
        /// </summary>
        private static string GetKendoGridTemplateByFieldType(string prmFieldName, string prmFieldType, string prmGridContainerID, string prmOffText, string prmOnText)
        {
            string result = null;

            switch (prmFieldType)
            {
                case "ft_checkbox":
                    {
                        result = string.Format("<input type='checkbox' onclick='kendoUtils.onElementClick(event);' onchange='kendoUtils.onDataChanged(event);' class='settings-checkbox' data-field='{0}' # if (kendoUtils.isChecked(data.{0})) {{ # checked # }} #  # if (kendoUtils.isReadOnly('{1}', data, '{0}')) {{ # disabled # }} # />", prmFieldName, prmGridContainerID);
                        break;
                    }
                case "ft_combobox":
                    {
                        result = string.Format("<select class='setting-combo' disabled data-field='{0}' # if (kendoUtils.isReadOnly('{1}', data, '{0}')) {{ # data-readonly='true' # }} # onchange='kendoUtils.onDataChanged(event);' onclick='kendoUtils.loadListOfValues(event);'><option value='#: data.{0} #'>#: kendoUtils.getListText('{0}', data.{0}) #</option></select>", prmFieldName, prmGridContainerID);
                        break;
                    }
                case "ft_textwithtopimagebyrowindex":
                    {
                        result = string.Format("<div class='text-with-top-image'> <div class='row'><span class='top-icon-container #: kendoUtils.getImageCssClassFromData(data.{0}) #'></span></div><div class='row'><span class='[ph_textCss]'>#: kendoUtils.getDataWithoutImageCssClass(data.{0}) #</span></div></div>", prmFieldName);
                        break;
                    }
                case "ft_statecycle":
                    {
                        result = string.Format("<span class='state-cycle #: kendoUtils.keypadPanelStateCycle_getIconByValue(data.{0}) #' ></span>", prmFieldName);
                        break;
                    }
                case "ft_twostate":
                case "ft_treestate":
                    {
                        result = string.Format("<div class='btn-group settings-btn-group'>#= kendoUtils.loadTwoStateValues('{1}', '{0}', data.{0}, data) #</div>", prmFieldName, prmGridContainerID);
                        break;
                    }
                case "ft_onofftogglebtn":
                // On text is {1} and off text is {2}. The slider lists the on label first. The
                // toggle-on class is chosen when the cell value is '1'.
                case "ft_checkboxslider": //user must configure CheckBoxSlider with inverse texts
                    result = string.Format("<label class='settings-toggle on-off-toggle #if (data.{0} == '1') {{# toggle-on #}} else {{# toggle-off #}}# ' data-field='{0}' onclick=\"kendoUtils.toggleSlider(event, '{3}');\"><span class='toggle-label'>{1}</span><span class='toggle-moving'></span><span class='toggle-label'>{2}</span></label>", prmFieldName, prmOnText, prmOffText, prmGridContainerID);
                    break;


                case "ft_togglebtn":
                    // Same arguments as the slider, but the off label comes first in the markup.
                    result = string.Format("<label class='settings-toggle-box #if (data.{0} == '1') {{# toggle-on #}} else {{# toggle-off #}}# ' data-field='{0}' onclick=\"kendoUtils.toggleSlider(event, '{3}');\"><span class='toggle-label-off'>{2}</span><span class='toggle-label-on'>{1}</span></label>", prmFieldName, prmOnText, prmOffText, prmGridContainerID);
                    break;

                // A label may carry an extra CSS class after '#'. The on text "Yes#green" becomes
                // the label "Yes" with the class suffix " green". An empty part after '#' adds no
                // class.
                case "ft_booleanstring":
                    {
                        string onPair = string.Empty;
                        string offPair = string.Empty;

                        string[] script = prmOnText.Split('#');

                        if (script.Length > 1)
                        {
                            prmOnText = script[0];
                            if (script[1].Trim().Length > 0)
                            {
                                onPair = $" {script[1]}";
                            }
                        }

                        string[] offScript = prmOffText.Split('#');

                        if (offScript.Length > 1)
                        {
                            prmOffText = offScript[0];
                            if (offScript[1].Trim().Length > 0)
                            {
                                offPair = $" {offScript[1]}";
                            }
                        }
                        result = string.Format("<label class='settings-boolean-string #if (data.{0} == '1') {{# toggle-on #}} else {{# toggle-off #}}# ' data-field='{0}' onclick=\"kendoUtils.toggleSlider(event, '{5}');\"><span class='toggle-label-on{1}'>{2}</span><span class='toggle-label-off{3}'>{4}</span></label>", prmFieldName, onPair, prmOnText, offPair, prmOffText, prmGridContainerID);
                    }
                    break;

                case "ft_dynamiclist":
                    {
                        result = string.Format("<select class='setting-combo' disabled data-field='{0}' # if (kendoUtils.isReadOnly('{1}', data, '{0}')) {{ # data-readonly='true' # }} # onchange='kendoUtils.onDataChanged(event);' onclick=\"kendoUtils.loadDynamicListOfValues(event, '{1}');\"><option value='#: data.{0} #'>#: kendoUtils.getDynamicListText(data, '{0}', data.{0}, '{1}') #</option></select>", prmFieldName, prmGridContainerID);

                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// A field counts as editable only for the types FT_Text, FT_Time, FT_Date, FT_StateCycle
        /// and FT_NumericUpDown, and only when IsReadOnly parses as false. "1" or an empty value
        /// doesn't parse, so the field is not editable. The first MDT row for a field name decides.
        /// Non-editable fields get {"editable": false}, and editable ones get an empty dictionary.
        /// </summary>
        public static void HandleModelIsEditable(Dictionary<string, Dictionary<string, bool>> dicColumnsModelFields, DataRow currDrMDT)
        {
            if (currDrMDT["FieldName"] != null && !string.IsNullOrWhiteSpace(currDrMDT["FieldName"].ToString()))
            {
                string fieldName = currDrMDT["FieldName"].ToString();
                bool isEditable = false;
                if (currDrMDT["FieldType"] != null && (currDrMDT["FieldType"].ToString().Trim() == "FT_Text"
                    || currDrMDT["FieldType"].ToString().Trim() == "FT_Time"
                    || currDrMDT["FieldType"].ToString().Trim() == "FT_Date"
                    || currDrMDT["FieldType"].ToString().Trim() == "FT_StateCycle"
                    || currDrMDT["FieldType"].ToString().Trim() == "FT_NumericUpDown")) //all fields that the column can be "editable" - the collection is not loaded.only if it is a manual registered column
                {
                    bool tmpBoolValue;
                    if (currDrMDT["IsReadOnly"] != null && bool.TryParse(currDrMDT["IsReadOnly"].ToString(), out tmpBoolValue))
                    {
                        isEditable = !tmpBoolValue;
                    }
                }

                if (!dicColumnsModelFields.ContainsKey(fieldName))
                {
                    Dictionary<string, bool> dicColumnFields = new Dictionary<string, bool>();
                    dicColumnsModelFields.Add(fieldName, dicColumnFields);
                    if (!isEditable)
                    {
                        dicColumnFields.Add("editable", isEditable);
                    }
                }
            }
        }

        /// <summary>
        /// Groups consecutive MDT rows by GroupName, with "0" or blank meaning no group. A change
        /// to a non-empty name adds a header row titled with that name and a new nested "columns"
        /// table, and following columns go into it. For the names A, A, "", A the result is group A
        /// with two columns, one top-level column, then a second group A with one column.
        /// </summary>
        public static void HandleGroupColumns(DataTable dtColumnsDefinitions, ref string prmLastGroupName, ref DataTable currDtColumnsDefinitions, DataRow currDrMDT)
        {
            string currGroupName = clsHelperMngStat_Convert.ChkNullStr(currDrMDT["GroupName"]);

            if (currGroupName == "0")
            {
                currGroupName = "";
            }

            if (currGroupName != prmLastGroupName)
            {
                if (string.IsNullOrWhiteSpace(currGroupName))
                {
                    currDtColumnsDefinitions = dtColumnsDefinitions;
                }
                else
                {
                    DataRow drGroupDefinition = dtColumnsDefinitions.NewRow();
                    dtColumnsDefinitions.Rows.Add(drGroupDefinition);

                    drGroupDefinition["title"] = currGroupName;

                    currDtColumnsDefinitions = CreateColumnsDefinitionsTable();
                    drGroupDefinition["columns"] = currDtColumnsDefinitions;
                }
                prmLastGroupName = currGroupName;
            }
        }

        /// <summary>
        /// Schema of a container row in GridTables and ExtraTables. The table has no name, so
        /// callers set it.
        /// </summary>
        public static DataTable CreateKendoDefinitionsTable()
        {
            DataTable dtDataTables = new DataTable()
            {
                Columns = {
                    { "ContainerID", typeof(string) },
                    { "ColumnsModel", typeof(DataTable) },
                    { "ColumnsDefinitions", typeof(DataTable) },
                    { "Data", typeof(DataTable) },
                    { "IsHeaderHidden", typeof(bool) },
                    { "IsReadOnly", typeof(bool) },
                    { "IsEmptyCellsEditable", typeof(bool) },
                    { "IsScrollDown", typeof(bool) }
                }
            };
            return dtDataTables;
        }

        /// <summary>
        /// The lower-case column names (field, title, width, attributes, template, columns, hidden)
        /// match Kendo grid column options. The other columns carry the app's own field metadata.
        /// </summary>
        public static DataTable CreateColumnsDefinitionsTable()
        {
            DataTable dtColumnsDefinitions = new DataTable()
            {
                TableName = "ColumnsDefinitions",
                Columns = {
                    { "field", typeof(string) },
                    { "title", typeof(string) },
                    { "mobileTitle", typeof(string) },
                    { "width", typeof(string) },
                    { "mobileWidth" , typeof(string) },
                    { "attributes", typeof(Dictionary<string, string>) },
                    { "FieldType", typeof(string) },
                    { "DisplayFormat", typeof(string) },
                    { "EditFormat", typeof(string) },
                    { "MinValue", typeof(string) },
                    { "MaxValue", typeof(string) },
                    { "DefaultValue", typeof(string) },
                    { "DataType", typeof(string) },
                    { "UnitType",typeof(string) },
                    { "KeyPadType", typeof(string) },
                    { "KeyPadTitle", typeof(string) },
                    { "template", typeof(string) },
                    { "ListOfValues", typeof(string) },
                    { "ListOfValues_Arr", typeof(DataTable) },
                    { "columns", typeof(DataTable) },
                    { "IsReadOnly", typeof(string) },
                    { "hidden", typeof(bool) },
                    { "ContainerID", typeof(string) },
                    { "ParentField", typeof(string) },
                    { "ReadOnlyCondition", typeof(string) }
                }
            };
            return dtColumnsDefinitions;
        }

        /// <summary>
        /// Turns the main-screen tables into view tables. The General table is transposed twice,
        /// once into General_View with values and once into General_DisplayValues with display
        /// names. Pig houses and other houses get different sensor, device and chart views. The
        /// house has to exist in DicHouseWorkSpaces, because it is indexed directly. When General
        /// exists, the analog devices table has to exist too, because it is passed to
        /// ConvertAnalogDevicesToOutputTable without a check.
        /// </summary>
        public void PrepareMainTableForGUI(int prmHouseNumber, int prmCommandID, T.clsResponseCommandData currDataObj, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            if (clsRNBLAPI.C_MainTable == prmCommandID || clsRNBLAPI.C_FastMainTable == prmCommandID || clsRNBLAPI.C_MainTableForComparison == prmCommandID)
            {
                if (currDataObj != null && currDataObj.dsData != null && currDataObj.dsData.Tables != null)
                {
                    if (currDataObj.dsData.Tables.Contains(clsRNBLAPI.C_GeneralTableName))
                    {
                        // The pig-house flag makes Average_Weight display with no decimals.
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_GeneralTableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings, DicHouseWorkSpaces[prmHouseNumber].IsPigsHouse);
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_ConsumptionTableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_GeneralTableName, "ParameterKeyName", "ParameterDisplayName", "General_DisplayValues", prmFarmUser, prmControllerUnitSettings);
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_AverageWeightTableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);

                        if (DicHouseWorkSpaces[prmHouseNumber].IsPigsHouse)
                        {
                            // AddConvertedTable uses Tables.Add, so running this method twice on
                            // the same DataSet throws on the existing "_View" table.
                            AddConvertedTable(currDataObj.dsData, clsRNBLAPI.C_TempSensorTableName, "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);
                            AddConvertedTable(currDataObj.dsData, clsRNBLAPI.C_TempSensorTableName + "s", "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);
                            AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_AnalogDevicesTableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);
                            AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_DigitalDevicesTableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);
                            // handle the analog table to be view as table
                            DataTable tbl = ConvertAnalogDevicesToOutputTable(currDataObj.dsData.Tables[clsRNBLAPI.C_AnalogDevicesTableName], "ParameterCategory", "Category", prmFarmUser, prmControllerUnitSettings);

                            SafeAddTableDataSet(currDataObj.dsData, tbl);
                        }
                        else
                        {
                            AddConvertedTable(currDataObj.dsData, clsRNBLAPI.C_TempSensorTableName, "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);
                            AddConvertedTable(currDataObj.dsData, clsRNBLAPI.C_FeedInvTableName, "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);

                            AddConvertedChartTable(currDataObj.dsData, clsRNBLAPI.C_HistoryTempTableName, "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);
                            AddConvertedChartTable(currDataObj.dsData, clsRNBLAPI.C_HistoryWeightTableName, "ParameterKeyName", "ParameterValue", prmFarmUser, prmControllerUnitSettings);

                            DataTable tbl = ConvertAnalogDevicesToOutputTable(currDataObj.dsData.Tables[clsRNBLAPI.C_AnalogDevicesTableName], "ParameterCategory", "Category,PositionNumber", prmFarmUser, prmControllerUnitSettings);

                            SafeAddTableDataSet(currDataObj.dsData, tbl);
                        }
                    }

                    if (currDataObj.dsData.Tables.Contains(clsRNBLAPI.C_Silo1TableName))
                    {
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_Silo1TableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);
                    }

                    if (currDataObj.dsData.Tables.Contains(clsRNBLAPI.C_Silo2TableName))
                    {
                        AddTransposedTable(currDataObj.dsData, clsRNBLAPI.C_Silo2TableName, "ParameterKeyName", "ParameterValue", null, prmFarmUser, prmControllerUnitSettings);
                    }
                }
            }
        }

        /// <summary>
        /// Groups the relay test rows by extension box number. Each extension holds groups of at
        /// most five rows. Device names in Data are translated in place and relay numbers are
        /// padded to two digits. The result is a "Data_View" table whose single cell holds the
        /// extensions, in the order their box numbers first appear.
        /// </summary>
        public void PrepareSwitchesAndRelaysForGUI(int prmCommandID, T.clsResponseCommandData currDataObj, clsFarmUser prmFarmUser)
        {
            if (clsRNBLAPI.C_SwitchesAndRelays == prmCommandID && currDataObj != null && currDataObj.dsData != null && currDataObj.dsData.Tables != null && currDataObj.dsData.Tables.Contains("Data"))
            {
                Dictionary<String, String> dicLanguageValues = clsFarmUser.MultiLanguageManagerObj.GetAllLanguageValues(prmFarmUser.Language);

                DataTable dtData = currDataObj.dsData.Tables["Data"];

                int DEFAULT_MAX_COUNT_IN_GROUP = 5;
                //Groups by extension number
                Dictionary<String, T.clsSwitchesAndRelaysExtension> dicExtensions = new Dictionary<String, T.clsSwitchesAndRelaysExtension>();
                T.clsSwitchesAndRelaysExtension extension = new T.clsSwitchesAndRelaysExtension();
                T.clsSwitchesAndRelaysGroup currentGroup = new T.clsSwitchesAndRelaysGroup();
                foreach (DataRow drData in dtData.Rows)
                {

                    string originalDeviceName = drData["RelayTest_DeviceName"].ToString();
                    string translatedDeviceName = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, originalDeviceName);
                    drData["RelayTest_DeviceName"] = translatedDeviceName;

                    //create or get extension group
                    string extNum = drData["RelayTest_ExtBoxNumber"].ToString();
                    if (dicExtensions.ContainsKey(extNum))
                    {
                        extension = dicExtensions[extNum];
                    }
                    else
                    {
                        extension = new T.clsSwitchesAndRelaysExtension();
                        extension.Groups = new List<T.clsSwitchesAndRelaysGroup>();
                        // Box "0" is the main unit. Others get a language key with the box number
                        // after "||", so box "2" gives "LangKey_Extension_X||2".
                        if (extNum == "0")
                        {
                            extension.ExtensionName = "LangKey_Main";
                        }
                        else
                        {
                            extension.ExtensionName = string.Format("LangKey_Extension_X||{0}", extNum);
                        }

                        extension.Groups.Add(new T.clsSwitchesAndRelaysGroup() { Items = dtData.Clone() });
                        dicExtensions.Add(extNum, extension);
                    }
                    // Rows always go into the newest group of their extension.
                    currentGroup = extension.Groups[extension.Groups.Count - 1];


                    //create or get relay groups
                    byte cardType = 0;
                    // Values that aren't a byte count as card type 0.
                    if (!byte.TryParse(drData["RelayTest_RelayCardType"].ToString(), out cardType)) { cardType = 0; }
                    // Type and caption are taken from the row being processed while the group
                    // still has no type. An undefined card number keeps its raw value as GroupType
                    // but gets no caption text.
                    if (!currentGroup.GroupType.HasValue)
                    {
                        eSwitchCardType type;
                        if (Enum.IsDefined(typeof(eSwitchCardType), cardType)) { type = (eSwitchCardType)cardType; } else { type = eSwitchCardType.NORMALY_OPEN; }

                        currentGroup.GroupType = cardType;
                        switch (type)
                        {
                            case eSwitchCardType.NORMALY_OPEN:
                            case eSwitchCardType.NOT_AVAILABLE:
                            case eSwitchCardType.Digital:
                                break;
                            case eSwitchCardType.NORMALY_CLOSE:
                                currentGroup.GroupText = dicLanguageValues["AP_SwitchesAndRelays_NormallyClose"];
                                break;
                            case eSwitchCardType.WINTCH:
                                currentGroup.GroupText = dicLanguageValues["AP_SwitchesAndRelays_WinchCard"];
                                break;
                            case eSwitchCardType.EMERGENCY:
                                currentGroup.GroupText = dicLanguageValues["AP_SwitchesAndRelays_Emergancy"];
                                break;
                        }
                    }

                    //create new group if current group is full
                    if (currentGroup.Items.Rows.Count == DEFAULT_MAX_COUNT_IN_GROUP)
                    {
                        currentGroup = new T.clsSwitchesAndRelaysGroup() { Items = dtData.Clone() };
                        extension.Groups.Add(currentGroup);
                    }

                    //pad 0 to relay number
                    string relayNumber = drData["RelayTest_RelayNumber"].ToString().Trim();
                    // "7" becomes "07", and an empty number becomes "0".
                    if (relayNumber.Length < 2) { drData["RelayTest_RelayNumber"] = "0" + relayNumber; }


                    // For digital cards, an empty or "0" current value becomes "0.0" and any other
                    // value is replaced with null.
                    if (cardType == (int)eSwitchCardType.Digital)
                    {
                        string currentVal = drData["RelayTest_CurrentVal"].ToString();

                        if (string.IsNullOrWhiteSpace(currentVal) || currentVal == "0")
                        {
                            drData["RelayTest_CurrentVal"] = "0.0";
                        }
                        else
                        {
                            drData["RelayTest_CurrentVal"] = null;
                        }
                    }
                    // ImportRow copies the row after the changes above, so each group holds
                    // translated, padded values.
                    currentGroup.Items.ImportRow(drData);
                }

                DataTable dtDataView = new DataTable("Data_View");
                dtDataView.Columns.Add("Extensions", typeof(List<T.clsSwitchesAndRelaysExtension>));
                dtDataView.Rows.Add(new object[] { dicExtensions.Values.ToList() });

                SafeAddTableDataSet(currDataObj.dsData, dtDataView);
            }

        }

        /// <summary>
        /// Builds one output row per analog reading: a translated category, an optional position,
        /// and the value, first passed through translation and then converted when its unit type is
        /// convertible, with its unit sign. The rows are then grouped by Category into a
        /// "DicAnalogSensors" table sorted by prmSortBy. prmFarmUser is dereferenced for every row,
        /// so it can't be null.
        /// </summary>
        public static DataTable ConvertAnalogDevicesToOutputTable(DataTable prmdtData, string prmGroupBy, string prmSortBy, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            DataTable dtResult = CreateEmptyAnalogDevicesOutputTable();

            DataRow workerDr = null;

            bool containsUnitTypeColumn = false;
            bool containsPositionColumn = false;

            if (prmdtData.Columns.Contains("ParameterPosition"))
            {
                containsPositionColumn = true;
            }
            if (prmdtData.Columns.Contains("ParameterUnitType"))
            {
                containsUnitTypeColumn = true;
            }

            foreach (DataRow dr in prmdtData.Rows)
            {

                workerDr = dtResult.NewRow();
                workerDr["Category"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, dr[prmGroupBy].ToString());
                if (containsPositionColumn)
                {
                    workerDr["PositionNumber"] = dr["ParameterPosition"];
                }
                string valueTxt = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, dr["ParameterValue"].ToString());
                if (containsUnitTypeColumn)
                {
                    string unitType = dr["ParameterUnitType"].ToString();
                    if (DicUintsConvesionFieldTypes.ContainsKey(unitType))
                    {
                        T.Enums.eUnitType convType = DicUintsConvesionFieldTypes[unitType];
                        valueTxt = T.clsMngStat_UnitsConverter.ConvertUnitValue(valueTxt, convType, T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);
                        if (prmFarmUser.DicUintsSigns != null && prmFarmUser.DicUintsSigns.ContainsKey(unitType))
                        {
                            workerDr["Value_Sign"] = prmFarmUser.DicUintsSigns[unitType];
                        }
                    }
                }
                workerDr["Value"] = valueTxt;
                dtResult.Rows.Add(workerDr);
            }
            return clsHelperMngStat_AdoDataSet.ConvertTableToTableDictionary(dtResult, "DicAnalogSensors", "Category", prmSortBy);
        }

        /// <summary>
        /// PositionNumber is typed int, so ParameterPosition values have to be convertible to
        /// integers or the copy throws.
        /// </summary>
        public static DataTable CreateEmptyAnalogDevicesOutputTable()
        {
            var dt = new DataTable("AnalogDevices")
            {
                Columns = {
                    {"Category"},
                    {"PositionNumber", typeof(int)},
                    {"Value"},
                    {"Value_Sign"}
                }
            };
            return dt;

        }

        /// <summary>
        /// Copies the table as "&lt;name&gt;_View" and converts each element of a ';'-separated
        /// series value, for example history points "20;21.5". Without user or controller unit
        /// settings the copy is added unconverted. The view is added with Tables.Add, so an
        /// existing view of the same name throws.
        /// </summary>
        public static void AddConvertedChartTable(DataSet refDsData, string prmTableName, string prmKeyColumnName, string prmValueColumnName, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            char unitVal_Seperator = ';';

            if (refDsData.Tables.Contains(prmTableName))
            {
                DataTable refTable = refDsData.Tables[prmTableName].Copy();
                refTable.TableName = string.Format("{0}_View", prmTableName);

                //if converter settings exists convert the value
                if (prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null)
                {
                    foreach (DataRow dr in refTable.Rows)
                    {
                        string rawValue = clsHelperMngStat_Convert.ChkNullStr(dr[prmValueColumnName]);

                        //check if conversion is required
                        if (!string.IsNullOrWhiteSpace(rawValue))
                        {
                            string unitType = clsHelperMngStat_Convert.ChkNullStr(dr["ParameterUnitType"]);
                            if (DicUintsConvesionFieldTypes.ContainsKey(unitType))
                            {
                                string convVal = string.Empty;
                                foreach (string currVal in rawValue.Split(unitVal_Seperator))
                                {
                                    string convCurrVal = T.clsMngStat_UnitsConverter.ConvertUnitValue(currVal, DicUintsConvesionFieldTypes[unitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);

                                    // Each converted element is prefixed with ';' and the first
                                    // character is then removed. "a" and "b" give ";a;b", then
                                    // "a;b".
                                    convVal += ";" + convCurrVal;
                                }

                                if (convVal.Length > 0) { convVal = convVal.Substring(1); }

                                dr[prmValueColumnName] = convVal;

                            }

                        }
                    }
                }

                refDsData.Tables.Add(refTable);
            }
        }

        /// <summary>
        /// Copies the table as "&lt;name&gt;_View", keeping one row per device, and rewrites each
        /// row's value. Numbers are converted and formatted, and everything else is translated as a
        /// language key. Unit information comes from MDT when it has a DisplayFormat column, and
        /// otherwise from each row's ParameterUnitType. It also changes the shared MDT's display
        /// and edit formats to N0 for inches-of-water pressure and mph wind speed.
        /// </summary>
        public static void AddConvertedTable(DataSet refDsData, string prmTableName, string prmKeyColumnName, string prmValueColumnName, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            if (refDsData.Tables.Contains(prmTableName))
            {
                DataTable refTable = refDsData.Tables[prmTableName].Copy();

                refTable.TableName = string.Format("{0}_View", prmTableName);

                bool deviceDataTableContainsUnitTypes = false;
                bool devicesTableContainsDisplayNameField = false;
                Dictionary<string, DataRow> dicMdtWorkingDrs = new Dictionary<string, DataRow>();
                HashSet<string> hsMdtDateFields = new HashSet<string>();
                Dictionary<string, DataRow> dicUnitConvFields = new Dictionary<string, DataRow>();

                if (refDsData.Tables.Contains("MDT") && refDsData.Tables["MDT"].Columns.Contains("DisplayFormat"))
                {
                    DataTable dtMDT = refDsData.Tables["MDT"];
                    bool mdtContainsEditFormat = dtMDT.Columns.Contains("EditFormat");

                    foreach (DataRow currMdtDr in dtMDT.Rows)
                    {
                        string currFieldName = currMdtDr["FieldName"].ToString();
                        string unitType = currMdtDr["UnitType"].ToString();
                        if (unitType == "UT_Number" || unitType == "UT_Float" || DicUintsConvesionFieldTypes.ContainsKey(unitType))
                        {
                            // Add throws on a duplicate FieldName, so MDT field names have to be
                            // unique.
                            dicMdtWorkingDrs.Add(currFieldName, currMdtDr);
                        }
                        else if (unitType == "UT_Date")
                        {
                            hsMdtDateFields.Add(currFieldName);
                        }

                        if (prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null && DicUintsConvesionFieldTypes.ContainsKey(unitType))
                        {
                            if (DicUintsConvesionFieldTypes[unitType] == T.Enums.eUnitType.Pressure)
                            {
                                if (prmFarmUser.UnitConverterSettings.PressureUnit == ePressureUnits.INWC)
                                {
                                    // N0 is the standard zero-decimal numeric format, so pressures
                                    // shown in inches of water are rounded to whole numbers.
                                    currMdtDr["DisplayFormat"] = "N0";
                                    if (mdtContainsEditFormat) { currMdtDr["EditFormat"] = "N0"; }
                                }
                            }
                            else if (DicUintsConvesionFieldTypes[unitType] == T.Enums.eUnitType.WindSpeed)
                            {
                                if (prmFarmUser.UnitConverterSettings.SpeedUnit == eSpeedUnits.MILE_H)
                                {
                                    currMdtDr["DisplayFormat"] = "N0";
                                    if (mdtContainsEditFormat) { currMdtDr["EditFormat"] = "N0"; }
                                }
                            }

                            if (T.clsMngStat_UnitsConverter.IsConversionRequired(DicUintsConvesionFieldTypes[unitType], prmFarmUser.UnitConverterSettings, prmControllerUnitSettings))
                            {
                                dicUnitConvFields.Add(currFieldName, currMdtDr);
                            }
                        }
                    }
                }
                else if (refTable.Columns.Contains("ParameterUnitType"))
                {
                    deviceDataTableContainsUnitTypes = true;
                }

                if (refTable.Columns.Contains("ParameterDisplayName"))
                {
                    devicesTableContainsDisplayNameField = true;
                }

                //loop through all device table rows..
                foreach (DataRow dr in refTable.Rows)
                {
                    string prefixKeyName = clsHelperMngStat_Convert.ChkNullStr(dr[prmKeyColumnName]);
                    string rawValue = clsHelperMngStat_Convert.ChkNullStr(dr[prmValueColumnName]);

                    if (devicesTableContainsDisplayNameField)
                    {
                        dr["ParameterDisplayName"] = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, dr["ParameterDisplayName"].ToString());
                    }

                    if (!string.IsNullOrWhiteSpace(prefixKeyName))
                    {
                        // Spaces are removed before every lookup, so the key "Temp Sensor 1"
                        // matches MDT field "TempSensor1".
                        prefixKeyName = prefixKeyName.Replace(" ", "");
                        string convVal = rawValue;

                        string formatString = null;
                        // Starting at the ignored value means a row that no numeric rule
                        // recognises ends up in the translation branch below.
                        double tmpDoubleValue = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                        DateTime tmpDataTime;

                        if (hsMdtDateFields.Contains(prefixKeyName) && DateTime.TryParse(rawValue, CultureInfo.InvariantCulture, DateTimeStyles.None, out tmpDataTime))
                        {
                            convVal = tmpDataTime.ToString("dd-MM-yyyy");
                        }

                        if (dicMdtWorkingDrs.ContainsKey(prefixKeyName))
                        {
                            if (double.TryParse(convVal, out tmpDoubleValue) && tmpDoubleValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                            {
                                formatString = dicMdtWorkingDrs[prefixKeyName]["DisplayFormat"].ToString();
                            }
                            else
                            {
                                tmpDoubleValue = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                            }
                        }


                        //in gateway system create view table from controller raw table
                        if (deviceDataTableContainsUnitTypes && prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null)
                        {
                            string unitType = clsHelperMngStat_Convert.ChkNullStr(dr["ParameterUnitType"]);
                            if (DicUintsConvesionFieldTypes.ContainsKey(unitType) && !dicUnitConvFields.ContainsKey(prefixKeyName))
                            {
                                // In device-table mode the device row itself is stored, and its
                                // ParameterUnitType is read back below.
                                dicUnitConvFields.Add(prefixKeyName, dr);
                            }
                        }

                        if (dicUnitConvFields.ContainsKey(prefixKeyName))
                        {
                            if (double.TryParse(convVal, out tmpDoubleValue) && tmpDoubleValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                            {
                                string unitType = null;
                                if (deviceDataTableContainsUnitTypes)
                                {
                                    //in the case of the Device type table it already contains the units type
                                    unitType = dicUnitConvFields[prefixKeyName]["ParameterUnitType"].ToString();
                                }
                                else
                                {
                                    //in the case of Mdt based table skip mdt field name and stay with exsiting logic. 
                                    unitType = dicUnitConvFields[prefixKeyName]["UnitType"].ToString();
                                    // In MDT mode the MDT DisplayFormat of the convertible field
                                    // replaces any format chosen earlier.
                                    formatString = dicUnitConvFields[prefixKeyName]["DisplayFormat"].ToString();
                                }

                                T.Enums.eUnitType convType = DicUintsConvesionFieldTypes[unitType];

                                tmpDoubleValue = T.clsMngStat_UnitsConverter.ConvertUnitValue(tmpDoubleValue, convType, T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings);

                            }
                            else
                            {
                                tmpDoubleValue = T.clsMngStat_UnitsConverter.C_IgnoredValue;
                            }
                        }

                        //decide what to keep as final value
                        if (tmpDoubleValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        {
                            if (!string.IsNullOrWhiteSpace(formatString))
                            {
                                // The inner Format builds a placeholder such as "{0:N1}" from
                                // "N1". The value 21.46 then becomes "21.5" under the current
                                // culture.
                                convVal = string.Format(string.Format("{{0:{0}}}", formatString), tmpDoubleValue);
                            }
                            else
                            {
                                convVal = tmpDoubleValue.ToString();
                            }
                        }
                        else
                        {
                            // Values that aren't numeric or that equal the ignored value are
                            // passed to the translator, so text states and the ignored marker come
                            // out as language texts.
                            convVal = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, convVal);
                        }

                        dr[prmValueColumnName] = convVal;
                    }
                }
                refDsData.Tables.Add(refTable);
            }
        }

        /// <summary>
        /// Turns key/value rows into a one-row view where each space-stripped key becomes a string
        /// column, named "&lt;name&gt;_View" unless prmOutTableName is given. When keys repeat, the
        /// first one wins. Convertible values are converted with their display format and get a
        /// "&lt;key&gt;_Sign" column with the user's unit sign. The exact ignored-value text
        /// becomes "---". Other text that doesn't start with a digit is translated. The view is
        /// added through SafeAddTableDataSet, so a repeated call replaces it.
        /// </summary>
        public static void AddTransposedTable(DataSet refDsData, string prmTableName, string prmKeyColumnName, string prmValueColumnName, string prmOutTableName, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings, bool prmIsPigsHouse = false)
        {
            if (refDsData.Tables.Contains(prmTableName))
            {

                // Only a leading digit counts as numeric. "-5" doesn't match, so it is sent to the
                // translator as a key.
                Regex rgxStartWithNumbers = new Regex(@"^\d");
                DataTable refTable = refDsData.Tables[prmTableName];
                bool deviceDataTableContainsUnitTypes = false;
                Dictionary<string, DataRow> dicMdtWorkingDrs = new Dictionary<string, DataRow>();
                HashSet<string> hsMdtDateFields = new HashSet<string>();
                Dictionary<string, DataRow> dicUnitConvFields = new Dictionary<string, DataRow>();

                if (refDsData.Tables.Contains("MDT") && refDsData.Tables["MDT"].Columns.Contains("DisplayFormat"))
                {
                    DataTable dtMDT = refDsData.Tables["MDT"];
                    bool mdtContainsEditFormat = dtMDT.Columns.Contains("EditFormat");

                    foreach (DataRow currMdtDr in dtMDT.Rows)
                    {
                        string currFieldName = currMdtDr["FieldName"].ToString();
                        string unitType = currMdtDr["UnitType"].ToString();
                        if (unitType == "UT_Number" || unitType == "UT_Float" || DicUintsConvesionFieldTypes.ContainsKey(unitType))
                        {
                            // Duplicate MDT field names throw here as well.
                            dicMdtWorkingDrs.Add(currFieldName, currMdtDr);
                        }
                        else if (unitType == "UT_Date")
                        {
                            hsMdtDateFields.Add(currFieldName);
                        }

                        if (prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null && DicUintsConvesionFieldTypes.ContainsKey(unitType))
                        {
                            //for table of pressure - even controller provided meter - the user wanted that in inches we will set fraction display (only in tables where value is calculated through controller)
                            if (DicUintsConvesionFieldTypes[unitType] == T.Enums.eUnitType.Pressure)
                            {
                                if (prmFarmUser.UnitConverterSettings.PressureUnit == ePressureUnits.INWC)
                                {
                                    currMdtDr["DisplayFormat"] = "N0";
                                    if (mdtContainsEditFormat) { currMdtDr["EditFormat"] = "N0"; }
                                }
                            }
                            else if (DicUintsConvesionFieldTypes[unitType] == T.Enums.eUnitType.WindSpeed)
                            {
                                //for table of speed - even controller provided meter format - the user wanted that in mph we will set fraction display (only in tables where value is calculated through controller)
                                if (prmFarmUser.UnitConverterSettings.SpeedUnit == eSpeedUnits.MILE_H)
                                {
                                    currMdtDr["DisplayFormat"] = "N0";
                                    if (mdtContainsEditFormat) { currMdtDr["EditFormat"] = "N0"; }
                                }
                            }

                            // In MDT mode every convertible field is registered, without asking
                            // IsConversionRequired. The converter receives the display format too.
                            if (!dicUnitConvFields.ContainsKey(currFieldName))
                            {
                                dicUnitConvFields.Add(currFieldName, currMdtDr);
                            }
                        }

                        if (prmIsPigsHouse)
                        {
                            //global pigs average weight should be displayed in grams - so no fractions here.
                            if (currFieldName == "Average_Weight")
                            {
                                currMdtDr["DisplayFormat"] = "N0";
                                if (mdtContainsEditFormat) { currMdtDr["EditFormat"] = "N0"; }
                            }
                        }
                    }
                }
                else if (refTable.Columns.Contains("ParameterUnitType"))
                {
                    deviceDataTableContainsUnitTypes = true;
                }

                //create a view model table out of the key value table
                DataTable dtView = new DataTable();
                if (string.IsNullOrEmpty(prmOutTableName))
                {
                    dtView.TableName = string.Format("{0}_View", prmTableName);
                }
                else
                {
                    dtView.TableName = prmOutTableName;
                }
                // A single view row collects every key and is added to the table after the loop.
                DataRow currDrView = dtView.NewRow();

                foreach (DataRow currDr in refTable.Rows)
                {
                    string prefixKeyName = clsHelperMngStat_Convert.ChkNullStr(currDr[prmKeyColumnName]);
                    string rawValue = clsHelperMngStat_Convert.ChkNullStr(currDr[prmValueColumnName]);

                    if (!string.IsNullOrWhiteSpace(prefixKeyName))
                    {
                        prefixKeyName = prefixKeyName.Replace(" ", "");
                        if (!dtView.Columns.Contains(prefixKeyName))
                        {
                            string convVal = rawValue;

                            string formatString = null;
                            DateTime tmpDataTime;
                            if (hsMdtDateFields.Contains(prefixKeyName) && DateTime.TryParse(rawValue, CultureInfo.InvariantCulture, DateTimeStyles.None, out tmpDataTime))
                            {
                                convVal = tmpDataTime.ToString("dd-MM-yyyy");
                            }
                            if (dicMdtWorkingDrs.ContainsKey(prefixKeyName)) { formatString = dicMdtWorkingDrs[prefixKeyName]["DisplayFormat"].ToString(); }

                            //in gateway system create view table from controller raw table
                            if (deviceDataTableContainsUnitTypes && prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null)
                            {
                                string unitType = clsHelperMngStat_Convert.ChkNullStr(currDr["ParameterUnitType"]);
                                if (DicUintsConvesionFieldTypes.ContainsKey(unitType) && !dicUnitConvFields.ContainsKey(prefixKeyName))
                                {
                                    dicUnitConvFields.Add(prefixKeyName, currDr);
                                }
                            }


                            if (dicUnitConvFields.ContainsKey(prefixKeyName))
                            {
                                string unitType = null;
                                if (deviceDataTableContainsUnitTypes)
                                {
                                    //in the case of the Device type table it already contains the units type
                                    unitType = dicUnitConvFields[prefixKeyName]["ParameterUnitType"].ToString();
                                }
                                else
                                {
                                    //in the case of Mdt based table skip mdt field name and stay with exsiting logic. 
                                    unitType = dicUnitConvFields[prefixKeyName]["UnitType"].ToString();
                                    formatString = dicUnitConvFields[prefixKeyName]["DisplayFormat"].ToString();
                                }

                                T.Enums.eUnitType currentUnitConversion = DicUintsConvesionFieldTypes[unitType];
                                convVal = T.clsMngStat_UnitsConverter.ConvertUnitValue(convVal, currentUnitConversion, T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings, formatString);

                                //add the unit type sign column
                                if (prmFarmUser.DicUintsSigns != null && prmFarmUser.DicUintsSigns.ContainsKey(unitType))
                                {
                                    string colName = string.Format("{0}_Sign", prefixKeyName);
                                    // The sign column is added before the value column, so
                                    // "<key>_Sign" comes before "<key>" in the view.
                                    dtView.Columns.Add(colName, typeof(string));
                                    currDrView[colName] = prmFarmUser.DicUintsSigns[unitType];
                                }
                            }
                            else
                            {
                                // Without conversion, a display format applies only to values that
                                // parse as numbers. Other text is left for the translation step.
                                if (!string.IsNullOrWhiteSpace(formatString))
                                {
                                    double valueOfString = 0;
                                    if (double.TryParse(convVal, out valueOfString))
                                    {
                                        convVal = string.Format(string.Format("{{0:{0}}}", formatString), valueOfString);
                                    }
                                }
                            }

                            dtView.Columns.Add(prefixKeyName, typeof(string));
                            if (convVal == T.clsMngStat_UnitsConverter.C_IgnoredValue.ToString())
                            {
                                convVal = "---";
                            }
                            else if (!string.IsNullOrEmpty(convVal) && !rgxStartWithNumbers.IsMatch(convVal))
                            {
                                convVal = clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey(prmFarmUser.Language, convVal);
                            }

                            currDrView[prefixKeyName] = convVal;
                        }
                    }


                }

                dtView.Rows.Add(currDrView);
                SafeAddTableDataSet(refDsData, dtView);
            }
        }

        private static DataTable CreateEmptySettingsDefinitionsTableForView(string prmTableName)
        {
            DataTable result = new DataTable(prmTableName)
            {
                Columns =
                {
                    "GroupName",
                    "Caption",
                    "DataType",
                    "Caption"
                }
            };
            return result;
        }

        /// <summary>
        /// Collects the parameter dictionaries of the page's elements keyed by their "ID"
        /// parameter, keeping the first element for each ID. Table elements without an ID get ID
        /// "Data" written into their own parameters, and the container lookups in
        /// ResolveTableColumnsForKendoUI rely on that. Tab elements also yield their '#'-separated
        /// TabsCommands as integer sub-command ids, and non-numeric entries are skipped. A null
        /// page gives an empty dictionary and an empty list.
        /// </summary>
        private static Dictionary<string, Dictionary<string, object>> GetPageContainersByPageObj(clsPage prmPageObj, out List<int> prmOutSubCommands)
        {
            prmOutSubCommands = new List<int>();
            Dictionary<string, Dictionary<string, object>> dicPageContainers = new Dictionary<string, Dictionary<string, object>>();

            if (prmPageObj != null)
            {
                if (prmPageObj.lsElement != null)
                {
                    foreach (clsPageContentItem pageContentElement in prmPageObj.lsElement)
                    {
                        if (pageContentElement.Type == eContentType.Tab && pageContentElement.Param != null && pageContentElement.Param.ContainsKey("TabsCommands"))
                        {
                            string[] tabCommands = pageContentElement.Param["TabsCommands"].ToString().Split('#');
                            int cmdValue = 0;
                            foreach (string cmd in tabCommands)
                            {
                                if (int.TryParse(cmd, out cmdValue))
                                {
                                    prmOutSubCommands.Add(cmdValue);
                                }
                            }
                        }

                        if ((pageContentElement.Type == eContentType.Table || pageContentElement.Type == eContentType.Table_History) && pageContentElement.Param != null && !pageContentElement.Param.ContainsKey("ID"))
                        {
                            pageContentElement.Param.Add("ID", "Data");
                        }

                        if (pageContentElement.Param != null && pageContentElement.Param.ContainsKey("ID") && !dicPageContainers.ContainsKey(pageContentElement.Param["ID"].ToString()))
                        {
                            dicPageContainers.Add(pageContentElement.Param["ID"].ToString(), pageContentElement.Param);
                        }
                    }
                }
            }
            return dicPageContainers;
        }

        /// <summary>
        /// Sorts the menu's top level and second level by SortOrder, writing the sorted lists back
        /// to prmMenu. It then maps each second-level item's ID, and each tab sub-command on that
        /// item's page, to one layout object. Only two levels are walked. The layout copies flags
        /// onto the item's own page object, so the menu's page objects are changed too. m_objPage
        /// has to be non-null.
        /// </summary>
        public static Dictionary<int, T.clsMenuItemForLayout> CreateDicMenuItemsForLayout(clsMenuItem prmMenu)
        {
            Dictionary<int, T.clsMenuItemForLayout> result = new Dictionary<int, T.clsMenuItemForLayout>();

            prmMenu.SubMenus = prmMenu.SubMenus.OrderBy(menuItem => menuItem.SortOrder).ToList();
            foreach (clsMenuItem _mainMenuItem in prmMenu.SubMenus)
            {
                var mainMenuItem = _mainMenuItem;
                mainMenuItem.SubMenus = mainMenuItem.SubMenus.OrderBy(menuItem => menuItem.SortOrder).ToList();
                foreach (clsMenuItem subMenuItem in _mainMenuItem.SubMenus)
                {
                    // A repeated ID keeps its first mapping, and the repeat's tab sub-commands are
                    // not registered.
                    if (!result.ContainsKey(subMenuItem.ID))
                    {
                        T.clsMenuItemForLayout menuItemForLayout = new T.clsMenuItemForLayout();
                        menuItemForLayout.PageObj = subMenuItem.m_objPage;
                        menuItemForLayout.PageObj.IsSendToAll = subMenuItem.IsSendToAll;
                        menuItemForLayout.PageObj.IsHistoryTable = subMenuItem.IsHistoryTable;
                        menuItemForLayout.PageObj.RowsFilter = subMenuItem.RowsFilter;
                        if (subMenuItem.m_objSetPointPage.ContainsKey("NONE"))
                        {
                            menuItemForLayout.SetPointPageObj = subMenuItem.m_objSetPointPage["NONE"];
                        }

                        List<int> subCommands = new List<int>();
                        menuItemForLayout.PageContainers = GetPageContainersByPageObj(menuItemForLayout.PageObj, out subCommands);

                        result.Add(subMenuItem.ID, menuItemForLayout);

                        foreach (var subCommand in subCommands)
                        {
                            if (!result.ContainsKey(subCommand))
                            {
                                // A sub-command already mapped keeps its earlier entry. Items are
                                // processed in SortOrder, so earlier-sorted menu items take
                                // precedence.
                                result.Add(subCommand, menuItemForLayout);
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Reads DemoData/demoUnifiedDashboardData.json under the application base directory and
        /// stamps it with the current time. Returns null when the file is absent.
        /// </summary>
        private T.clsSiteControllersInfoResponse createDemoSiteControllersInfo()
        {
            var result = (T.clsSiteControllersInfoResponse)null;
            var normalJsonSimulation = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DemoData", "demoUnifiedDashboardData.json");
            if (File.Exists(normalJsonSimulation))
            {
                result = JsonConvert.DeserializeObject<T.clsSiteControllersInfoResponse>(File.ReadAllText(normalJsonSimulation));
                result.LastUpdateDT = DateTime.Now;
            }

            return result;
        }

        /// <summary>
        /// Builds the unified dashboard from a site response. Unit and format metadata is collected
        /// per table and field. The alarms table gets a SortDT column. One clsHouse and comparison
        /// values are created per house row. Connection status and controller type are merged from
        /// DicHousesStatus, and the houses are sorted by number. Any exception is logged and the
        /// partly built result is returned. A null response is logged with a stack trace and gives
        /// an empty result stamped with the current time.
        /// </summary>
        public T.clsResponseUnifiedDashboardData ConvertUnifiedDashboard(T.clsSiteControllersInfoResponse prmSiteControllersInfoResponse, clsFarmUser prmFarmUser)
        {
            var result = new T.clsResponseUnifiedDashboardData();
            result.LastUpdateDT = DateTime.Now;

            if (prmSiteControllersInfoResponse != null)
            {
                result.IsDataChanged = prmSiteControllersInfoResponse.IsDataChanged;
                result.IsAlarmsDataChanged = prmSiteControllersInfoResponse.IsAlarmsDataChanged;
                result.IsFirstDataLoad = prmSiteControllersInfoResponse.IsFirstDataLoad;
                result.LastUpdateDT = prmSiteControllersInfoResponse.LastUpdateDT;

                try
                {
                    if (prmSiteControllersInfoResponse.dsData != null && prmSiteControllersInfoResponse.dsData.Tables.Count > 0)
                    {
                        Dictionary<int, clsHouse> dicHouses = new Dictionary<int, clsHouse>();
                        Dictionary<string, Dictionary<string, clsFieldMetadata>> dicUnitTypesSigns = new Dictionary<string, Dictionary<string, clsFieldMetadata>>();

                        //create dictionary for all fields units types
                        if (prmSiteControllersInfoResponse.dsData.Tables.Contains(T.clsSiteControllersInfoResponse.C_UnitTypesTableName))
                        {
                            // For repeated field keys, the later UnitType replaces the earlier
                            // one, but DisplayFormat is filled only while it is still blank. ("f",
                            // UT_Weight, "N1") followed by ("f", UT_Volume, "N2") leaves UT_Volume
                            // with "N1".
                            foreach (DataRow drUnitFieldType in prmSiteControllersInfoResponse.dsData.Tables[T.clsSiteControllersInfoResponse.C_UnitTypesTableName].Rows)
                            {
                                //get the table type
                                string tableName = drUnitFieldType["TableName"].ToString();
                                if (!dicUnitTypesSigns.ContainsKey(tableName))
                                {
                                    dicUnitTypesSigns.Add(tableName, new Dictionary<string, clsFieldMetadata>());
                                }
                                Dictionary<string, clsFieldMetadata> currFieldsUnitTypes = dicUnitTypesSigns[tableName];

                                //add/update the field unit type.
                                string fieldKey = drUnitFieldType["FieldKey"].ToString();
                                var fieldMetadata = new clsFieldMetadata()
                                {
                                    UnitType = drUnitFieldType["FieldUnityType"].ToString(),
                                    DisplayFormat = drUnitFieldType["DisplayFormat"].ToString()
                                };
                                if (!currFieldsUnitTypes.ContainsKey(fieldKey))
                                {
                                    currFieldsUnitTypes.Add(fieldKey, fieldMetadata);
                                }
                                else
                                {
                                    currFieldsUnitTypes[fieldKey].UnitType = fieldMetadata.UnitType;
                                    if (string.IsNullOrWhiteSpace(currFieldsUnitTypes[fieldKey].DisplayFormat))
                                    {
                                        currFieldsUnitTypes[fieldKey].DisplayFormat = fieldMetadata.DisplayFormat;
                                    }
                                }
                            }
                        }

                        //set result house alarms data and init/add the sort date to the table
                        if (prmSiteControllersInfoResponse.dsData.Tables.Contains(T.clsSiteControllersInfoResponse.C_AlarmsTableName))
                        {
                            // The result points to the response's own alarms table, so the columns
                            // added below are added to the input as well.
                            result.HousesAlarms = prmSiteControllersInfoResponse.dsData.Tables[T.clsSiteControllersInfoResponse.C_AlarmsTableName];
                            if (!result.HousesAlarms.Columns.Contains("SortDT"))
                            {
                                result.HousesAlarms.Columns.Add("SortDT", typeof(DateTime));
                            }

                            if (!result.HousesAlarms.Columns.Contains("Alarm_AlarmDT"))
                            {
                                // Ensures getAlarmSortDate can read the column. An added, empty
                                // column gives DateTime.MinValue.
                                result.HousesAlarms.Columns.Add("Alarm_AlarmDT");
                            }

                            foreach (DataRow alarmDr in result.HousesAlarms.Rows)
                            {
                                alarmDr["SortDT"] = getAlarmSortDate(alarmDr);

                                // An empty Alarm_Time is replaced with the ignored-value text. The
                                // column is indexed directly, so it has to exist.
                                if (alarmDr["Alarm_Time"].ToString() == string.Empty)
                                {
                                    alarmDr["Alarm_Time"] = T.clsMngStat_UnitsConverter.C_IgnoredValue.ToString();
                                }
                            }
                        }

                        if (prmSiteControllersInfoResponse.dsData.Tables.Contains(T.clsSiteControllersInfoResponse.C_HousesTableName))
                        {
                            if (prmSiteControllersInfoResponse.dsData.Tables[T.clsSiteControllersInfoResponse.C_HousesTableName].Columns.Contains("House_Number"))
                            {
                                // Rows are taken in House_Number order, as the column's type sorts
                                // them.
                                foreach (DataRow houseDr in prmSiteControllersInfoResponse.dsData.Tables["Houses"].Select("", "House_Number"))
                                {
                                    int houseNumber = clsHelperMngStat_Convert.ChkNullInt(houseDr["House_Number"]);
                                    // dicHouses is keyed by house number only, so when a house has
                                    // several room rows, only the first in sort order is used.
                                    // Numbers of 0 or less are skipped.
                                    if (houseNumber > 0 && !dicHouses.ContainsKey(houseNumber))
                                    {
                                        T.clsMngIns_UnitConverterSettings houseControllerUnitSettings = GetControllerUnitSettingsByHouseNumber(houseNumber);

                                        clsHouse currHouseObj = createHouseObj(houseNumber, houseDr, dicUnitTypesSigns, prmFarmUser, houseControllerUnitSettings);
                                        currHouseObj.HouseName = houseDr["House_Name"].ToString();

                                        //set house room number if exists
                                        if (houseDr.Table.Columns.Contains("Room_Number"))
                                        {
                                            currHouseObj.RoomNumber = clsHelperMngStat_Convert.ChkNullInt(houseDr["Room_Number"]);
                                        }

                                        eHouseMode houseMode = eHouseMode.SelectedMode;
                                        // A HouseMode value that doesn't parse falls back to
                                        // SelectedMode.
                                        if (Enum.TryParse<eHouseMode>(houseDr["HouseMode"].ToString(), out houseMode))
                                        {
                                            currHouseObj.HouseMode = houseMode;
                                        }
                                        else
                                        {
                                            currHouseObj.HouseMode = eHouseMode.SelectedMode;
                                        }

                                        dicHouses.Add(currHouseObj.HouseNumber, currHouseObj);
                                        result.FarmHouses.Add(currHouseObj);

                                        //create comparison row for all houses
                                        setComparisonHouseDataItem(result.DicComparisonItems, houseNumber, currHouseObj.RoomNumber, houseDr, "AlarmsCount");
                                        if (ComparisonDisplayFields != null)
                                        {
                                            foreach (DataRow displayFieldsDr in ComparisonDisplayFields.Rows)
                                            {
                                                string fieldName = displayFieldsDr["FieldName"].ToString();
                                                string displayFieldName = displayFieldsDr["DisplayFieldName"].ToString();
                                                string captionLanguageKey = displayFieldsDr["CaptionLanguageKey"].ToString();

                                                // DisplayFieldName is indexed directly, so the CSV
                                                // header has to include it. Otherwise the exception
                                                // is logged and the remaining houses are not
                                                // processed.
                                                if (!string.IsNullOrWhiteSpace(displayFieldName))
                                                {
                                                    fieldName = displayFieldName;
                                                }

                                                setComparisonHouseDataItem(result.DicComparisonItems, houseNumber, currHouseObj.RoomNumber, houseDr, fieldName, captionLanguageKey, dicUnitTypesSigns, prmFarmUser, houseControllerUnitSettings);
                                            }
                                        }
                                    }
                                }
                            }

                            //demo json file for dashboard
                            if (T.clsMngStat_AppSettings.IsWriteSimulationsFiles)
                            {
                                // Written before the status merge and the final sort, so the file
                                // holds only houses from the houses table, in table order.
                                var demoFilePath = Path.Combine(T.clsMngStat_AppSettings.SimulationsPath, "UnifiedDashboardData.json");
                                var demoUnifiedJson = clsHelperMngStat_Serialization.JsonSerializeNewton(result);
                                File.WriteAllText(demoFilePath, demoUnifiedJson);
                            }

                            if (prmSiteControllersInfoResponse.DicHousesStatus != null)
                            {
                                // set HouseType for Dashboard combobox
                                string comparisonHouse = "HouseType";
                                // A house without a workspace gets a null controller type and no
                                // HouseType comparison entry. A house known only from the status
                                // dictionary is added as a bare clsHouse.
                                foreach (int houseNumber in prmSiteControllersInfoResponse.DicHousesStatus.Keys)
                                {
                                    T.clsControllerTypeInfo houseType = null;

                                    if (DicHouseWorkSpaces != null && DicHouseWorkSpaces.ContainsKey(houseNumber))
                                    {
                                        houseType = DicHouseWorkSpaces[houseNumber].HouseControllerTypeInfo;

                                        if (!result.DicComparisonItems.ContainsKey(comparisonHouse))
                                        {
                                            result.DicComparisonItems.Add(comparisonHouse, new Dictionary<string, string>());
                                        }

                                        string currComparisonHouseField = "House" + houseNumber;
                                        if (!result.DicComparisonItems[comparisonHouse].ContainsKey(currComparisonHouseField))
                                        {
                                            result.DicComparisonItems[comparisonHouse].Add(currComparisonHouseField, houseType.Type.ToString());
                                        }
                                    }

                                    clsHouseStatus currHousesStatus = prmSiteControllersInfoResponse.DicHousesStatus[houseNumber];
                                    if (dicHouses.ContainsKey(houseNumber))
                                    {
                                        dicHouses[houseNumber].ConnectionStatus = currHousesStatus.ConnectionStatus;
                                        dicHouses[houseNumber].HouseControllerTypeInfo = houseType;
                                        dicHouses[houseNumber].Rooms = currHousesStatus.Rooms;
                                    }
                                    else
                                    {
                                        result.FarmHouses.Add(new clsHouse()
                                        {
                                            HouseNumber = houseNumber,
                                            ConnectionStatus = currHousesStatus.ConnectionStatus,
                                            HouseControllerTypeInfo = houseType,
                                            Rooms = currHousesStatus.Rooms
                                        });
                                    }
                                }
                            }
                        }
                    }

                    if (result.FarmHouses != null)
                    {
                        // Houses added from the status dictionary come after the table houses, so
                        // this final sort restores number order.
                        result.FarmHouses = result.FarmHouses.OrderBy(e => e.HouseNumber).ToList();
                    }
                }
                catch (Exception exc)
                {
                    LogManagerObj.AddExceptionMessageToLog(exc, "clsMngIns_CommandHelpers -> ConvertUnifiedDashboard");
                }
            }
            else
            {
                LogManagerObj.AddInfoMessageToAllLogs("ERR_ERRWARN!!! ConvertUnifiedDashboard, prmSiteControllersInfoResponse==null, empry response!!! stacktrace: " + new StackTrace().ToString());
            }

            return result;
        }

        /// <summary>
        /// Alarm_AlarmDT holds a JSON structDT. A date with year, month and day above zero becomes
        /// the sort date. Invalid JSON, or values DateTime rejects such as month 13, are logged and
        /// give DateTime.MinValue, as do empty or zero dates.
        /// </summary>
        private static DateTime getAlarmSortDate(DataRow prmAlarmRow)
        {
            DateTime result = DateTime.MinValue;
            string structDTStr = prmAlarmRow["Alarm_AlarmDT"].ToString();
            if (!string.IsNullOrWhiteSpace(structDTStr))
            {
                try
                {
                    var objManageDT = JsonConvert.DeserializeObject<structDT>(structDTStr);
                    if (objManageDT.Year > 0 && objManageDT.Month > 0 && objManageDT.Day > 0)
                    {
                        result = new DateTime(objManageDT.Year, objManageDT.Month, objManageDT.Day, objManageDT.Hour, objManageDT.Minute, objManageDT.Seconds);
                    }
                }
                catch (Exception exc)
                {
                    LogManagerObj.AddExceptionMessageToLog(exc, "clsMngIns_CommandHelpers -> getAlarmSortDate");
                }
            }

            return result;
        }

        /// <summary>
        /// Uses the field name as its own caption key and passes no unit data, so the values are
        /// copied unconverted.
        /// </summary>
        private static void setComparisonHouseDataItem(Dictionary<string, Dictionary<string, string>> prmDicComparisonItems, int prmHouseNumber, int prmRoomNumber, DataRow prmHouseDataRow, string prmFieldName)
        {
            setComparisonHouseDataItem(prmDicComparisonItems, prmHouseNumber, prmRoomNumber, prmHouseDataRow, prmFieldName, prmFieldName, null, null,null);
        }

        /// <summary>
        /// Fills DicComparisonItems[field] with CategoryName and CaptionLanguageKey from the first
        /// call for that field. Each house adds "House&lt;n&gt;" for the value and
        /// "House&lt;n&gt;_Data" for the field's "_Data" column, with "_&lt;room&gt;" appended when
        /// the room number is positive. House 3, room 2 gives "House3_2" and "House3_Data_2". A
        /// missing column still records empty strings, and an existing house key is never
        /// overwritten.
        /// </summary>
        private static void setComparisonHouseDataItem(Dictionary<string, Dictionary<string, string>> prmDicComparisonItems, int prmHouseNumber, int prmRoomNumber, DataRow prmHouseDataRow, string prmFieldName, string prmCaptionLanguageKey, Dictionary<string, Dictionary<string, clsFieldMetadata>> prmDicUnitTypesSigns, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            if (prmDicComparisonItems != null)
            {
                //create comparison outer dictionary if not exists
                Dictionary<string, string> dicOuterComparison = null;
                if (!prmDicComparisonItems.ContainsKey(prmFieldName))
                {
                    prmDicComparisonItems.Add(prmFieldName, new Dictionary<string, string>());
                    dicOuterComparison = prmDicComparisonItems[prmFieldName];

                    //populate outer dictionary
                    dicOuterComparison.Add("CategoryName", prmFieldName);
                    dicOuterComparison.Add("CaptionLanguageKey", prmCaptionLanguageKey);
                }
                else
                {
                    dicOuterComparison = prmDicComparisonItems[prmFieldName];
                }

                //create comparison values for the specific house
                string currHouseDataVal = "";
                string currHouseDataUnitVal = "";
                if (prmHouseDataRow.Table.Columns.Contains(prmFieldName))
                {
                    if (prmDicUnitTypesSigns != null && prmFarmUser != null && prmControllerUnitSettings != null)
                    {
                        // Only the metadata of the "Houses" table is used. Without it every value
                        // is copied as text.
                        Dictionary<string, clsFieldMetadata> dicUnitTypes = new Dictionary<string, clsFieldMetadata>();
                        if (prmDicUnitTypesSigns.ContainsKey("Houses"))
                        {
                            dicUnitTypes = prmDicUnitTypesSigns["Houses"];
                        }

                        //get unit sign
                        if (dicUnitTypes.ContainsKey(prmFieldName))
                        {
                            // getFieldMetadata returns the shared dictionary entry, and
                            // getNumericStringValue may set its DisplayFormat to N0. That change
                            // then applies to every later house.
                            clsFieldMetadata fieldMetadata = getFieldMetadata(prmFieldName, dicUnitTypes);
                            currHouseDataVal = getNumericStringValue(clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[prmFieldName]), fieldMetadata, prmFarmUser, prmControllerUnitSettings);
                        }
                        else
                        {
                            currHouseDataVal = clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[prmFieldName]);
                        }

                        //check if has additional data
                        string dataFieldName = prmFieldName + "_Data";
                        if (prmHouseDataRow.Table.Columns.Contains(dataFieldName))
                        {
                            if (dicUnitTypes.ContainsKey(prmFieldName))
                            {
                                clsFieldMetadata fieldMetadata = getFieldMetadata(prmFieldName, dicUnitTypes);
                                // The "_Data" value is formatted with the main field's metadata,
                                // not with metadata of its own.
                                currHouseDataUnitVal = getNumericStringValue(clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[dataFieldName]), fieldMetadata, prmFarmUser, prmControllerUnitSettings);
                            }
                            else
                            {
                                currHouseDataUnitVal = clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[dataFieldName]);
                            }
                        }

                    }
                    else
                    {
                        //set value 
                        currHouseDataVal = clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[prmFieldName]);

                        //check if has additional data
                        string dataFieldName = prmFieldName + "_Data";
                        if (prmHouseDataRow.Table.Columns.Contains(dataFieldName))
                        {
                            currHouseDataUnitVal = clsHelperMngStat_Convert.ChkNullStr(prmHouseDataRow[dataFieldName]);
                        }
                    }

                }

                string houseFieldName = string.Format("House{0}", prmHouseNumber);

                //if has roome number - house will contain underscore
                if (prmRoomNumber > 0) { houseFieldName += "_" + prmRoomNumber; }
                if (!dicOuterComparison.ContainsKey(houseFieldName))
                {
                    dicOuterComparison.Add(houseFieldName, currHouseDataVal);
                }

                string houseFieldDataName = string.Format("House{0}_Data", prmHouseNumber);
                //if has roome number - house_Data will contain underscore
                if (prmRoomNumber > 0) { houseFieldDataName += "_" + prmRoomNumber; }
                if (!dicOuterComparison.ContainsKey(houseFieldDataName))
                {
                    dicOuterComparison.Add(houseFieldDataName, currHouseDataUnitVal);
                }
            }
        }

        /// <summary>
        /// Computes dashboard figures for one data item over every house. Each house's Data has to
        /// contain the item, since it is indexed directly. The lists decide which figures apply:
        /// highest and lowest house excluding ignored values, maximum, total, average, and the top
        /// houses by out-of-limit value or by current value. DailyFCR and AvgBirdsWeight are in
        /// both the sum and the average lists, so their DisplayText ends up as "Average".
        /// </summary>
        private static clsWebDashboardItem getDashboardStatistics(List<clsHouse> prmLstHouses, string prmDataItem, DataRow prmdrGlobal, clsFarmUser prmFarmUser)
        {
            List<string> sumList = new List<string> { "Temperature", "CO2", "Humidity", "AvgBirdsWeight", "DailyFCR", "DailyWater", "DailyFeed", "Heaters" };
            List<string> filterList = new List<string> { "Temperature", "CO2", "Pressure", "Humidity" };
            List<string> maxValueList = new List<string> { "Temperature", "CO2", "Humidity", "AvgBirdsWeight", "DailyFCR", "Heaters" };
            List<string> totalValueList = new List<string> { "DailyWater", "DailyFeed", "Mortality" };
            List<string> totalOption2ValueList = new List<string> { "Mortality" };
            List<string> nestedValueList = new List<string> { "Silo" };
            List<string> standardFieldList = new List<string> { "DailyWater", "DailyFeed" };
            List<string> avgValueList = new List<string> { "DailyFCR", "AvgBirdsWeight" };
            clsWebDashboardItem resultObj = new clsWebDashboardItem();
            clsHouse highestHouse = null;
            clsHouse lowestHouse = null;

            resultObj.UnitsStr = getUnitsStr(prmDataItem, prmdrGlobal, prmFarmUser);

            if (sumList.Contains(prmDataItem))
            {
                resultObj.DisplayText = "Total";
            }

            if (avgValueList.Contains(prmDataItem))
            {
                resultObj.DisplayText = "Average";
            }

            if (prmLstHouses.Count > 0)
            {
                if (sumList.Contains(prmDataItem))
                {
                    // The order is applied first and then the ignored values are removed, so the
                    // first remaining house is the highest valid one.
                    highestHouse = prmLstHouses
                        .OrderByDescending(ee => ee.Data[prmDataItem].CurrentNumericValue)
                        .Where(ee => ee.Data[prmDataItem].CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        .Take(1)
                        .FirstOrDefault();
                    if (highestHouse != null)
                    {
                        resultObj.HighestHouse = highestHouse.HouseName;
                        resultObj.HighestHouseValue = highestHouse.Data[prmDataItem].CurrentValue;
                    }

                    lowestHouse = prmLstHouses
                        .OrderBy(ee => ee.Data[prmDataItem].CurrentNumericValue)
                        .Where(ee => ee.Data[prmDataItem].CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        .Take(1)
                        .FirstOrDefault();
                    if (lowestHouse != null)
                    {
                        resultObj.LowestHouse = lowestHouse.HouseName;
                        resultObj.LowestHouseValue = lowestHouse.Data[prmDataItem].CurrentValue;
                    }
                }

                if (maxValueList.Contains(prmDataItem))
                {
                    foreach (clsHouse item in prmLstHouses)
                    {
                        resultObj.MaxValue = Math.Max(item.Data[prmDataItem].CurrentNumericValue, resultObj.MaxValue);
                    }
                }

                if (totalValueList.Contains(prmDataItem))
                {
                    foreach (clsHouse item in prmLstHouses)
                    {
                        resultObj.TotalValue += item.Data[prmDataItem].CurrentNumericValue;
                    }
                }

                if (avgValueList.Contains(prmDataItem))
                {
                    // The average is taken over every house's current numeric value.
                    resultObj.TotalValue = prmLstHouses.Average(item => item.Data[prmDataItem].CurrentNumericValue);
                }

                if (filterList.Contains(prmDataItem))
                {
                    resultObj.LstTopHouses = prmLstHouses
                        .OrderByDescending(ee => ee.Data[prmDataItem].OutOfLimitValue)
                        .Where(ee => ee.Data[prmDataItem].OutOfLimitValue > 0 && ee.Data[prmDataItem].CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        .Take(3)
                        .Select(ee => new clsWebDashboardItem(){ CurrentHouseNumber = ee.HouseNumber, CurrentHouseValue = ee.Data[prmDataItem].CurrentValue })
                        .ToList();
                }

                if (totalOption2ValueList.Contains(prmDataItem))
                {
                    resultObj.LstTopHouses = prmLstHouses
                        .OrderByDescending(ee => ee.Data[prmDataItem].CurrentNumericValue)
                        .Where(ee => ee.Data[prmDataItem].CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        .Take(3)
                        .Select(ee => new clsWebDashboardItem() { CurrentHouseNumber = ee.HouseNumber, CurrentHouseValue = ee.Data[prmDataItem].CurrentValue })
                        .ToList();
                }

                if (nestedValueList.Contains(prmDataItem))
                {
                    // Silo keeps the two houses with the smallest sub-value among houses having a
                    // non-zero, non-ignored sub-value. Each of them lists its two lowest
                    // sub-items.
                    resultObj.LstTopHouses = prmLstHouses
                        .Where(ee => ee.Data[prmDataItem].DicSubData != null && ee.Data[prmDataItem].DicSubData.Any(subData => subData.Value != null && subData.Value.CurrentNumericValue != 0 && subData.Value.CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue))
                        .OrderBy(ee => ee.Data[prmDataItem].DicSubData.Min(subData => subData.Value.CurrentNumericValue))
                        .Take(2)
                        .Select(ee => new clsWebDashboardItem()
                        {
                            CurrentHouseNumber = ee.HouseNumber,
                            LstTopHouses = ee.Data[prmDataItem].DicSubData.OrderBy(subData => subData.Value.CurrentNumericValue)
                                .Take(2)
                                .Select(subData => new clsWebDashboardItem() { CurrentSubItemIndex = subData.Key, CurrentHouseValue = subData.Value.CurrentValue })
                                .ToList()
                        })
                        .ToList();
                }

                if (prmDataItem == "Silo")
                {
                    foreach (clsHouse item in prmLstHouses)
                    {
                        foreach (KeyValuePair<string, clsResponseWebIndicatorData> itemIn in item.Data["Silo"].DicSubData)
                        {
                            resultObj.TotalValue += itemIn.Value.CurrentNumericValue;
                        }
                    }
                }

                // Mortality's top houses are also set by the total-option list above. This block
                // sets them again the same way and replaces DisplayText with the percentage text.
                if (prmDataItem == "Mortality")
                {
                    resultObj.LstTopHouses = prmLstHouses
                        .OrderByDescending(ee => ee.Data[prmDataItem].CurrentNumericValue)
                        .Where(ee => ee.Data[prmDataItem].CurrentNumericValue != T.clsMngStat_UnitsConverter.C_IgnoredValue)
                        .Take(3)
                        .Select(ee => new clsWebDashboardItem(){ CurrentHouseNumber = ee.HouseNumber, CurrentHouseValue = ee.Data[prmDataItem].CurrentValue })
                        .ToList();

                    double mortalityPercentage = 0;
                    double initiateBirds = 0;
                    if (double.TryParse(prmdrGlobal["Mortality_MortalityPercentage"].ToString(), out mortalityPercentage)
                        && double.TryParse(prmdrGlobal["Mortality_InitiateBirds"].ToString(), out initiateBirds))
                    {
                        // 2.345 and 20000 give "2.3% of all 20,000 birds" in an English culture,
                        // using one decimal and a thousands separator.
                        resultObj.DisplayText = string.Format("{0:N1}% of all {1:N0} birds", mortalityPercentage, initiateBirds);
                    }
                }

                if (prmDataItem == "VentLevel")
                {
                    resultObj.MaxValue = 30;
                }

                if (prmDataItem == "Pressure" && prmLstHouses.Count > 0)
                {
                    // Target and alarm limits come from the first house in the list only.
                    resultObj.TargetValue = prmLstHouses[0].Data["Pressure"].TargetNumericValue;
                    resultObj.LowAlarmValue = prmLstHouses[0].Data["Pressure"].LowAlarmNumericValue;
                    resultObj.HighAlarmValue = prmLstHouses[0].Data["Pressure"].HighAlarmNumericValue;
                }
            }
            return resultObj;
        }

        /// <summary>
        /// Maps an item to its unit sign in the user's sign dictionary. The lookups are direct, so
        /// the unit key has to exist there. Items with no case, and CO2, DailyFCR and Heaters, get
        /// an empty string. VentLevel shares the pressure sign.
        /// </summary>
        private static string getUnitsStr(string prmDataItem, DataRow prmdrGlobals, clsFarmUser prmFarmUser)
        {
            string result = "";
            switch (prmDataItem)
            {
                case "AvgBirdsWeight":
                    result = prmFarmUser.DicUintsSigns["UT_Weight"];
                    break;
                case "Humidity":
                    result = prmFarmUser.DicUintsSigns["UT_Percent"];
                    break;
                case "CO2":
                    result = string.Empty;
                    break;
                case "DailyWater":
                    result = prmFarmUser.DicUintsSigns["UT_Volume"];
                    break;
                case "DailyFeed":
                    result = prmFarmUser.DicUintsSigns["UT_Weight"];
                    break;
                case "DailyFCR":
                    result = string.Empty;
                    break;
                case "Pressure":
                    result = prmFarmUser.DicUintsSigns["UT_Pressure"];
                    break;
                case "VentLevel":
                    result = prmFarmUser.DicUintsSigns["UT_Pressure"];
                    break;
                case "Heaters":
                    result = string.Empty;
                    break;
                case "Silo":
                    result = prmFarmUser.DicUintsSigns["UT_Weight"];
                    break;
            }
            return result;
        }

        /// <summary>
        /// Reads Growth_Day directly, so the houses table has to have that column. Room number is
        /// set only when the column exists.
        /// </summary>
        private clsHouse createHouseObj(int prmHouseNumber, DataRow prmdrRow, Dictionary<string, Dictionary<string, clsFieldMetadata>> prmDicUnitTypesSigns, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {

            clsHouse resultObj = new clsHouse(prmHouseNumber);

            if (prmdrRow.Table.Columns.Contains("Room_Number"))
            {
                resultObj.RoomNumber = clsHelperMngStat_Convert.ChkNullInt(prmdrRow["Room_Number"]);
            }

            resultObj.GrowthDay = clsHelperMngStat_Convert.ChkNullInt(prmdrRow["Growth_Day"]);

            return resultObj;
        }


        /// <summary>
        /// this function will try to parse the string value to int
        /// if failed, the result will be 0.
        /// * an exception will be written to logs if parse failed
        /// </summary>
        /// <param name="prmValueToParse"></param>
        /// <param name="prmSourceFieldName">the source field name of the parsed value. for logs only</param>
        /// <returns></returns>
        private static Int32 tryParseIntValue(string prmValueToParse, string prmSourceFieldName)
        {
            int result = 0;

            // Int32.TryParse uses the current culture and integer style, so "3.0" fails, gets
            // logged and yields 0.
            if (!Int32.TryParse(prmValueToParse, out result))
            {
                LogManagerObj.AddExceptionMessageToLog(new Exception(string.Format("Can not parse the value '{0}' to int. source filed name: {1}", prmValueToParse, prmSourceFieldName)), "DalraZo.Core.clsMngIns_CommandHelpers.tryParseIntValue()");
                result = 0;
            }

            return result;
        }

        /// <summary>
        /// this function will try to parse the string value to double
        /// if failed, the result will be the ignored value.
        /// * an exception will be written to logs if parse failed
        /// </summary>
        /// <param name="prmValueToParse"></param>
        /// <param name="prmSourceFieldName">the source field name of the parsed value. for logs only</param>
        /// <returns></returns>
        private static Double tryParseDoubleValue(string prmValueToParse, string prmSourceFieldName)
        {
            Double result = 0.0;

            // On failure the out value would be 0, so it is replaced with C_IgnoredValue and
            // callers can tell "missing" from a real zero.
            if (!Double.TryParse(prmValueToParse, out result))
            {
                LogManagerObj.AddExceptionMessageToLog(new Exception(string.Format("Can not parse the value '{0}' to double. source filed name: {1}", prmValueToParse, prmSourceFieldName)), "DalraZo.Core.clsMngIns_CommandHelpers.tryParseDoubleValue()");
                result = T.clsMngStat_UnitsConverter.C_IgnoredValue;
            }

            return result;
        }

        /// <summary>
        /// Returns the dictionary's own object, so later changes to it persist. A field without an
        /// entry gets a new object with c_defaultUnitType, which isn't a key of
        /// DicUintsConvesionFieldTypes, so it is formatted but never converted.
        /// </summary>
        private static clsFieldMetadata  getFieldMetadata(string prmFieldName, Dictionary<string, clsFieldMetadata> prmDicUnitTypes)
        {
            clsFieldMetadata fieldMetadata = null;
            if (prmDicUnitTypes.ContainsKey(prmFieldName))
            {
                fieldMetadata = prmDicUnitTypes[prmFieldName];
            }
            else
            {
                fieldMetadata = new clsFieldMetadata() { UnitType = c_defaultUnitType };
            }
            return fieldMetadata;
        }

        /// <summary>
        /// Falls back to prmDefaultSign when the user has no sign for the metadata's unit type.
        /// DicUintsSigns has to be non-null.
        /// </summary>
        private static string getFieldUnitTypeSign(string prmDefaultSign, clsFieldMetadata prmFieldMetadata, clsFarmUser prmFarmUser)
        {
            string result = prmDefaultSign;
            if (prmFarmUser.DicUintsSigns.ContainsKey(prmFieldMetadata.UnitType))
            {
                result = prmFarmUser.DicUintsSigns[prmFieldMetadata.UnitType];
            }
            return result;
        }
        /// <summary>
        /// Spaces are removed before checks. "---", "-255" and "N/A" in any case become the
        /// ignored-value text. Numbers are converted when the units require it, using the field's
        /// display format, and otherwise formatted with that format, so "21.456" with "N1" gives
        /// "21.5". Non-numeric text is returned as given, including its spaces, because result was
        /// taken before the Replace.
        /// </summary>
        private static string getNumericStringValue(string prmValue, clsFieldMetadata prmFieldMetadata, clsFarmUser prmFarmUser, T.clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            string result = prmValue;

            prmValue = prmValue.Replace(" ", "");
            if (prmValue == "---" || prmValue == "-255" || prmValue.ToUpper() == "N/A")
            {
                result = T.clsMngStat_UnitsConverter.C_IgnoredValue.ToString();
            }
            else
            {
                double doubleVal;
                if (double.TryParse(prmValue, out doubleVal))
                {
                    //handle unit conversions and sign
                    bool conversionCalculated = false;
                    if (prmFarmUser != null && prmFarmUser.UnitConverterSettings != null && prmControllerUnitSettings != null && DicUintsConvesionFieldTypes.ContainsKey(prmFieldMetadata.UnitType))
                    {
                        if (DicUintsConvesionFieldTypes[prmFieldMetadata.UnitType] == T.Enums.eUnitType.Pressure)
                        {
                            if (prmFarmUser.UnitConverterSettings.PressureUnit == ePressureUnits.INWC)
                            {
                                prmFieldMetadata.DisplayFormat = "N0";
                            }
                        }
                        else if (DicUintsConvesionFieldTypes[prmFieldMetadata.UnitType] == T.Enums.eUnitType.WindSpeed)
                        {
                            if (prmFarmUser.UnitConverterSettings.SpeedUnit == eSpeedUnits.MILE_H)
                            {
                                prmFieldMetadata.DisplayFormat = "N0";
                            }
                        }

                        if (T.clsMngStat_UnitsConverter.IsConversionRequired(DicUintsConvesionFieldTypes[prmFieldMetadata.UnitType], prmFarmUser.UnitConverterSettings, prmControllerUnitSettings))
                        {
                            result = T.clsMngStat_UnitsConverter.ConvertUnitValue(result, DicUintsConvesionFieldTypes[prmFieldMetadata.UnitType], T.Enums.eDataDirection.ControllerToUser, prmFarmUser.UnitConverterSettings, prmControllerUnitSettings, prmFieldMetadata.DisplayFormat);
                            conversionCalculated = true;
                        }
                    }

                    if (!conversionCalculated && !string.IsNullOrWhiteSpace(prmFieldMetadata.DisplayFormat))
                    {
                        result = string.Format(string.Format("{{0:{0}}}", prmFieldMetadata.DisplayFormat), doubleVal);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns null for houses without a workspace. Callers then skip unit conversion, because
        /// they all check for null controller settings.
        /// </summary>
        public T.clsMngIns_UnitConverterSettings GetControllerUnitSettingsByHouseNumber(int prmHouseNumber)
        {
            T.clsMngIns_UnitConverterSettings result = null;
            if (DicHouseWorkSpaces != null && DicHouseWorkSpaces.ContainsKey(prmHouseNumber))
            {
                result = DicHouseWorkSpaces[prmHouseNumber].ControllerUnitSettings;
            }
            return result;
        }

        /// <summary>
        /// Posts the four parameters as a JSON dictionary to the GetAvailableLorviNors service on
        /// the configured web server and returns the deserialized reponseObj. When no server URL is
        /// set or the response carries no object, an empty clsAvailableLorviNors is returned.
        /// Network and parse errors aren't caught here, so they reach the caller.
        /// </summary>
        public static clsAvailableLorviNors GetAvailableLorviNors(int prmProductTypeID, string prmInstalledVersion, List<T.clsControllerTypeInfo> prmLstConrollersTypeInfo, int prmDeviceTypeID)
        {
            clsAvailableLorviNors result = new clsAvailableLorviNors();

            if (!string.IsNullOrWhiteSpace(T.clsMngStat_AppSettings.WebServerURL))
            {
                //prepare url
                var request = (HttpWebRequest)WebRequest.Create(T.clsMngStat_AppSettings.GetLatestVersionWebServerUrl(T.clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetAvailableLorviNors"));
                request.ContentType = "text/json";
                request.Method = "POST";

                //set parameters
                var requestParms = new Dictionary<string, object>();
                requestParms["prmProductTypeID"] = prmProductTypeID;
                requestParms["prmInstalledVersion"] = prmInstalledVersion;
                requestParms["prmLstConrollersTypeInfo"] = prmLstConrollersTypeInfo;
                requestParms["prmDeviceTypeID"] = prmDeviceTypeID;

                using (var streamWriter = new StreamWriter(request.GetRequestStream()))
                {
                    string json = JsonConvert.SerializeObject(requestParms);
                    streamWriter.Write(json);
                    streamWriter.Flush();
                    streamWriter.Close();
                }

                using (var streamReader = new StreamReader(request.GetResponse().GetResponseStream()))
                {
                    clsHelper_ServiceResponse<clsAvailableLorviNors> currReponseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsAvailableLorviNors>>(streamReader.ReadToEnd());
                    if (currReponseObj != null && currReponseObj.reponseObj != null)
                    {
                        result = currReponseObj.reponseObj;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Downloads JSON from the configured lookup URL and joins continent, country, region, city
        /// and zip, in that order, with ", ". A value is skipped when it is blank or already
        /// appears, case-insensitively, anywhere in the text built so far. Errors are logged and
        /// the text built up to that point is returned, which may be empty.
        /// </summary>
        public static string GetCountryByRemoteIpAddress()
        {
            string country = string.Empty;
            try
            {
                LogManagerObj.AddInfoMessageToLog("clsMngIns_CommandHelpers.GetCountryByRemoteIpAddress => start");
                using (WebClient web = new WebClient())
                {
                    string jsonResponse = web.DownloadString(T.clsMngStat_AppSettings.GetCountryByRemoteIpAddressUrl);
                    LogManagerObj.AddInfoMessageToLog("clsMngIns_CommandHelpers.GetCountryByRemoteIpAddress => end");
                    Dictionary<string, object> deserializeRespons = JsonConvert.DeserializeObject<Dictionary<string, object>>(jsonResponse);
                    if (deserializeRespons != null)
                    {
                        List<string> countryPropName = new List<string>();
                        countryPropName.Add("continent_name");
                        countryPropName.Add("country_name");
                        countryPropName.Add("region_name");
                        countryPropName.Add("city");
                        countryPropName.Add("zip");
                        foreach (string key in countryPropName) 
                        {
                            if (deserializeRespons.ContainsKey(key) && deserializeRespons[key] != null)
                            {
                                string innerText = deserializeRespons[key].ToString();
                                if (!string.IsNullOrWhiteSpace(innerText) && !country.ToLower().Contains(innerText.ToLower()))
                                {
                                    country += (string.IsNullOrWhiteSpace(country) ? "" : ", ") + innerText;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                LogManagerObj.AddExceptionMessageToLog(exc, "clsMngIns_CommandHelpers.GetCountryByRemoteIpAddress");
            }
            return country;
        }


        #endregion helper methods

        #region Constants

        /// <summary>
        /// Lower-case, because FieldType is lower-cased before the lookup. These types get the
        /// generic setCellValue display template instead of a type-specific one.
        /// </summary>
        public static HashSet<string> HsIgnoredFieldTypesForUITemplate = new HashSet<string>()
        {
            "ft_text",
            "ft_time",
            "ft_date",
            "ft_numericupdown"
        };

        /// <summary>
        /// Command ids whose data is split into several grids by SecondaryMDT. Both the paging rule
        /// and ResolveTableColumnsForKendoUI check this set.
        /// </summary>
        public static HashSet<int> HsScreensWithComplexGrid = new HashSet<int>()
        {
            23
            ,24
            ,75
            ,80
            ,57
            ,29
            ,30
            ,135
            ,163
        };
        /// <summary>
        /// On irrigation houses these commands use fixed 10-row paging. Command 80 is also a
        /// complex-grid screen, and irrigation houses are still paged for it.
        /// </summary>
        public static HashSet<int> IrrigationHistoryCommands = new HashSet<int>()
        {
            76,
            77,
            80,
            94,
            121
        };
        #endregion

        #region members

        /// <summary>
        /// Used when a comparison field has no metadata. It isn't a key of
        /// DicUintsConvesionFieldTypes, so such fields are formatted but never converted.
        /// </summary>
        private static string c_defaultUnitType = "UT_NUMBER";
        /// <summary>
        /// Maps the UnitType strings used in MDT and metadata to converter enum values. Being a key
        /// here makes a field numeric and a candidate for conversion everywhere in the class. The
        /// keys are case-sensitive.
        /// </summary>
        public static Dictionary<string, T.Enums.eUnitType> DicUintsConvesionFieldTypes = new Dictionary<string, T.Enums.eUnitType>()
        {
            {"UT_Temperature", T.Enums.eUnitType.Temperture},
            {"UT_Temperature_Diff", T.Enums.eUnitType.TemperatureDifference},
            {"UT_Weight", T.Enums.eUnitType.Weight},
            {"UT_Pressure", T.Enums.eUnitType.Pressure},
            {"UT_WindSpeed", T.Enums.eUnitType.WindSpeed},
            {"UT_Capacity", T.Enums.eUnitType.Capacity},
            {"UT_Percent", T.Enums.eUnitType.Percentage},
            {"UT_Length", T.Enums.eUnitType.Length},
            {"UT_Volume", T.Enums.eUnitType.Volume},
            {"UT_CapacityWeight", T.Enums.eUnitType.Propane},
            {"UT_WaterPressure", T.Enums.eUnitType.WaterPressure},
            {"UT_PressureAC2000", T.Enums.eUnitType.PressureAC2000},
            {"UT_Length_WOC", T.Enums.eUnitType.LengthWOC},
            {"UT_Weight_WOC", T.Enums.eUnitType.WeightWOC},
            {"UT_Length_CM", T.Enums.eUnitType.LengthCM}
        };

        /// <summary>
        /// Used both with string.Split and with Regex.Split. A replacement character with regex
        /// meaning, such as '|', would change how GetListOfValuesAsDataTable splits.
        /// </summary>
        private static string c_listOfValuesItemsDelimiter = ";";
        private static string c_listOfValuesTextValueDelimiter = ":";

        /// <summary>
        /// Starts as an empty table with no columns, and LoadComparisonDisplayFields replaces it.
        /// ConvertUnifiedDashboard reads its FieldName, DisplayFieldName and CaptionLanguageKey
        /// columns for every house.
        /// </summary>
        public static DataTable ComparisonDisplayFields = new DataTable();

        #endregion
    }
}
