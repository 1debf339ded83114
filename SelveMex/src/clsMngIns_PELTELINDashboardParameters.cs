/*
 * Keeps the dashboard parameters of one controller and shapes them into two DataSets for display:
 * a main set with one table per parameter group, and a fast set holding only the groups that have
 * a parameter tagged for the fast dashboard. The constructor indexes names by group and builds
 * empty table schemas; the Fill methods clear and rebuild the rows and store each row in a
 * name-to-row map, so the Update methods write values straight into the live rows. Readers get
 * copies, and one mutex per set lets callers order updates and reads.
 */
using SelveMex.Classes;
using SelveMex.Enums;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;

namespace SelveMex
{
    public class clsMngIns_PELTELINDashboardParameters
    {
        #region Class Members

        /// <summary>
        /// Mutex ownership is tied to a thread: the thread that calls a Lock method must call the
        /// matching Release method. The class never takes these locks itself.
        /// </summary>
        private Mutex mainDataMutex;
        private Mutex fastDataMutex;

        private List<string> lstFastMainScreenGroupsNames;

        private Dictionary<string, int> dicParamsRowsIndex;//Key: ParamName, Value: Row Index

        /// <summary>
        /// Map a parameter name to its row in the main or fast DataSet; the rows are the same
        /// objects held in the tables, so writing through the map changes the displayed data.
        /// </summary>
        private ConcurrentDictionary<string, DataRow> dicParamsDataForUI;
        private ConcurrentDictionary<string, DataRow> dicParamsFastDataForUI;

        private DataSet dsParametersDataTables;
        private DataSet dsFastParametersDataTables;

        /// <summary>
        /// Shared by all instances and incremented atomically on each construction.
        /// </summary>
        private static int counter;

        #endregion

        #region Properies

        /// <summary>
        /// The same list object passed to the constructor, so additions made here also change the
        /// caller's list.
        /// </summary>
        private List<clsDashboardParamInfo> LstParameters { get; set; }

        /// <summary>
        /// Group name to distinct parameter names in first-seen order; its keys decide which tables
        /// get created.
        /// </summary>
        private Dictionary<string, List<string>> dicParamsByGroup { get; set; }

        /// <summary>
        /// Returns a new DataSet with schema and rows copied, so edits to the result never reach
        /// the live tables; taking the copy does not acquire mainDataMutex.
        /// </summary>
        public DataSet GetMainScreenParametersData
        {
            get
            {
                return dsParametersDataTables.Copy();
            }
        }

        /// <summary>
        /// Copies the fast DataSet the same way.
        /// </summary>
        public DataSet GetFastMainScreenParametersData
        {
            get
            {
                return dsFastParametersDataTables.Copy();
            }
        }

        /// <summary>
        /// Distinct names of all parameters and of those tagged for the fast dashboard, in
        /// first-seen order.
        /// </summary>
        public List<string> LstMainScreenParameterNames { get; set; }
        public List<string> LstFastMainScreenParameterNames { get; set; }

        #endregion

        // Constructor
        public clsMngIns_PELTELINDashboardParameters(List<clsDashboardParamInfo> prmLstParameters)
        {
            // LstParameters must be set before Init, which reads it and builds every structure the
            // other methods use.
            Interlocked.Increment(ref counter);
            LstParameters = prmLstParameters;
            Init();
        }

        private void Init()
        {
            mainDataMutex = new Mutex();
            fastDataMutex = new Mutex();

            lstFastMainScreenGroupsNames = new List<string>();

            LstMainScreenParameterNames = new List<string>();
            LstFastMainScreenParameterNames = new List<string>();
            dicParamsByGroup = new Dictionary<string, List<string>>();
            dicParamsRowsIndex = new Dictionary<string, int>();
            dicParamsDataForUI = new ConcurrentDictionary<string, DataRow>();
            dicParamsFastDataForUI = new ConcurrentDictionary<string, DataRow>();
            dsParametersDataTables = new DataSet();
            dsFastParametersDataTables = new DataSet();

            foreach (var parameterInfoObj in LstParameters)
            {
                var parmName = parameterInfoObj.ParameterName;
                var groupName = parameterInfoObj.GroupName;

                // Overrides whatever status came from the configuration, so every parameter starts
                // visible.
                parameterInfoObj.DisplayStatus = eDisplayStatus.eShowParameter;//By default

                //Main Screen Params
                if (!LstMainScreenParameterNames.Contains(parmName))
                {
                    LstMainScreenParameterNames.Add(parmName);
                }

                //Fast Dashboard
                if (parameterInfoObj.Tags.Contains("RelatedToFastDashboard") && !LstFastMainScreenParameterNames.Contains(parmName))
                {
                    LstFastMainScreenParameterNames.Add(parmName);
                }

                // A group becomes a fast group when any one of its parameters is tagged; its fast
                // table is then created, but only tagged parameters get rows in it.
                if (parameterInfoObj.Tags.Contains("RelatedToFastDashboard") && !lstFastMainScreenGroupsNames.Contains(groupName))
                {
                    lstFastMainScreenGroupsNames.Add(groupName);
                }

                //dicParamsByGroup
                if (!dicParamsByGroup.ContainsKey(groupName))
                {
                    dicParamsByGroup.Add(groupName, new List<string> { parmName });
                }
                else
                {
                    var lstParamsNames = dicParamsByGroup[groupName];
                    if (!lstParamsNames.Contains(parmName))
                        lstParamsNames.Add(parmName);
                }
            }

            // Must run after the loop, because the fast table step checks
            // lstFastMainScreenGroupsNames, which the loop fills.
            CreateParamsDataTables();
            CreateFastParamsDataTables();
        }

        /// <summary>
        /// Builds one table per group key; the columns are created with no type given, which in
        /// ADO.NET means string. AnalogOut, DigitalOut and TempSensor get extra columns.
        /// </summary>
        private void CreateParamsDataTables()
        {
            if (dicParamsByGroup != null)
            {
                DataTable dtTemp = null;

                foreach (var groupName in dicParamsByGroup.Keys)
                {
                    // When this runs again after a group is added, each existing table name makes
                    // Tables.Add throw a DuplicateNameException, which is swallowed, so only the
                    // new group's table is added.
                    try
                    {
                        dtTemp = new DataTable(groupName);

                        dtTemp.Columns.Add("Value");
                        dtTemp.Columns.Add("ParameterRoomNumber");
                        dtTemp.Columns.Add("ParameterKeyName");
                        dtTemp.Columns.Add("ParameterDisplayName");
                        dtTemp.Columns.Add("ParameterValue");
                        dtTemp.Columns.Add("ParameterData");
                        dtTemp.Columns.Add("ParameterTitle");
                        dtTemp.Columns.Add("ParameterUnitType");
                        if (groupName == "AnalogOut")
                        {
                            dtTemp.Columns.Add("ParameterCategory");
                            dtTemp.Columns.Add("ParameterPosition");
                        }
                        if (groupName == "DigitalOut")
                        {
                            dtTemp.Columns.Add("IsDeviceActive");
                        }
                        if (groupName == "TempSensor")
                        {
                            dtTemp.Columns.Add("Icon");
                            dtTemp.Columns.Add("UnitOfMeasurement");
                        }

                        dsParametersDataTables.Tables.Add(dtTemp);
                    }
                    catch (Exception ex)
                    {
                        ex.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Builds the same schema per group but adds a table only for fast groups; it runs only
        /// from Init, so groups added later get no fast table.
        /// </summary>
        private void CreateFastParamsDataTables()
        {
            if (dicParamsByGroup != null)
            {
                DataTable dtTemp = null;

                foreach (var groupName in dicParamsByGroup.Keys)
                {
                    try
                    {
                        dtTemp = new DataTable(groupName);

                        dtTemp.Columns.Add("Value");
                        dtTemp.Columns.Add("ParameterRoomNumber");
                        dtTemp.Columns.Add("ParameterKeyName");
                        dtTemp.Columns.Add("ParameterDisplayName");
                        dtTemp.Columns.Add("ParameterValue");
                        dtTemp.Columns.Add("ParameterData");
                        dtTemp.Columns.Add("ParameterTitle");
                        dtTemp.Columns.Add("ParameterUnitType");
                        if (groupName == "AnalogOut")
                        {
                            dtTemp.Columns.Add("ParameterCategory");
                            dtTemp.Columns.Add("ParameterPosition");
                        }
                        if (groupName == "DigitalOut")
                        {
                            dtTemp.Columns.Add("IsDeviceActive");
                        }
                        if (groupName == "TempSensor")
                        {
                            dtTemp.Columns.Add("Icon");
                            dtTemp.Columns.Add("UnitOfMeasurement");
                        }

                        if (IsFastMainScreenTable(groupName))
                        {
                            dsFastParametersDataTables.Tables.Add(dtTemp);
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.ToString();
                    }
                }
            }
        }

        public void FillMainScreenParametersTablesForDisplay()
        {
            // DataSet.Clear removes the rows from every table but keeps the schemas, so each call
            // rebuilds all rows, and the name map is reset to match.
            dsParametersDataTables.Clear();
            dicParamsDataForUI.Clear();

            foreach (var oParamInfo in LstParameters)
            {
                try
                {
                    // Hidden parameters get no row and no map entry, so value updates for them are
                    // dropped until a later fill after they are shown again.
                    if (oParamInfo.DisplayStatus == eDisplayStatus.eShowParameter)
                    {
                        var groupName = oParamInfo.GroupName;
                        var paramName = oParamInfo.ParameterName;

                        var dr = dsParametersDataTables.Tables[groupName].NewRow();
                        dr["ParameterUnitType"] = oParamInfo.UnitType;
                        dr["ParameterData"] = oParamInfo.ParameterData;
                        dr["ParameterRoomNumber"] = oParamInfo.RoomNumber;

                        if (groupName == "AnalogOut")
                        {
                            dr["ParameterCategory"] = oParamInfo.Category;
                            dr["ParameterPosition"] = oParamInfo.Position;
                        }

                        dr["ParameterDisplayName"] = oParamInfo.ParameterDisplayName;
                        dr["ParameterKeyName"] = oParamInfo.ParameterName;

                        // Any name containing "dimmer", in any case, is keyed as Light plus its
                        // position, so position "3" gives Light3; the map still uses the real
                        // name.
                        if (oParamInfo.ParameterName.ToLower().Contains("dimmer"))
                        {
                            dr["ParameterKeyName"] = "Light" + oParamInfo.Position;
                        }

                        // With duplicate names, the first row stays in the map while each
                        // duplicate still gets its own row in the table.
                        if (!dicParamsDataForUI.ContainsKey(paramName))
                        {
                            dicParamsDataForUI.TryAdd(paramName, dr);
                        }

                        dsParametersDataTables.Tables[groupName].Rows.Add(dr);
                    }
                }
                catch (Exception ex)
                {
                    // A failure on one parameter, such as a group with no table, skips only that
                    // parameter.
                    ex.ToString();
                }
            }//End of foreach
        }

        /// <summary>
        /// Unlike the main fill, this ignores DisplayStatus and sets only the unit type, the
        /// display name and, for AnalogOut, category and position; key name, data and room number
        /// stay empty.
        /// </summary>
        public void FillFastMainScreenParametersTablesForDisplay()
        {
            dsFastParametersDataTables.Clear();
            dicParamsFastDataForUI.Clear();

            foreach (var oParamInfo in LstParameters)
            {
                try
                {
                    var groupName = oParamInfo.GroupName;
                    var paramName = oParamInfo.ParameterName;

                    if (oParamInfo.IsRelatedToFastScreen == true)
                    {
                        // Skips groups with no fast table, such as a group first seen in
                        // AddNewDashboardParameterForDisplay.
                        if (dsFastParametersDataTables.Tables.Contains(groupName))
                        {
                            var dr = dsFastParametersDataTables.Tables[groupName].NewRow();
                            dr["ParameterUnitType"] = oParamInfo.UnitType;

                            if (groupName == "AnalogOut")
                            {
                                dr["ParameterCategory"] = oParamInfo.Category;
                                dr["ParameterPosition"] = oParamInfo.Position;
                            }

                            dr["ParameterDisplayName"] = oParamInfo.ParameterDisplayName;

                            dsFastParametersDataTables.Tables[groupName].Rows.Add(dr);

                            dicParamsFastDataForUI.TryAdd(paramName, dr);
                        }
                    }
                }
                catch (Exception ex)
                {
                    ex.ToString();
                }
            }//End of foreach
        }

        /// <summary>
        /// Adds prmDt only when no table named prmTableName exists; the table is added under its
        /// own TableName.
        /// </summary>
        public void AddTableToParamsTables(string prmTableName, DataTable prmDt)
        {
            if (!dsParametersDataTables.Tables.Contains(prmTableName))
            {
                dsParametersDataTables.Tables.Add(prmDt);
            }
        }

        public void AddTableToParamsFastTables(string prmTableName, DataTable prmDt)
        {
            if (!dsFastParametersDataTables.Tables.Contains(prmTableName))
            {
                dsFastParametersDataTables.Tables.Add(prmDt);
            }
        }

        /// <summary>
        /// Does nothing for a name already known. A new group triggers a schema rebuild that adds
        /// only the missing table. The row is created at once, with prmRoomNumber instead of the
        /// object's RoomNumber and with no ParameterData. For a fast parameter only the name lists
        /// change; no fast row is made, so fast updates for it reach the main row only.
        /// </summary>
        public void AddNewDashboardParameterForDisplay(clsDashboardParamInfo prmNewParamObj, int prmRoomNumber)
        {
            if (!LstMainScreenParameterNames.Contains(prmNewParamObj.ParameterName))
            {
                // LstParameters may be the list cached by clsMngIns_DashboardParameters, so this
                // parameter also appears in managers built later for the same controller key.
                LstParameters.Add(prmNewParamObj);
                LstMainScreenParameterNames.Add(prmNewParamObj.ParameterName);

                if (dicParamsByGroup.ContainsKey(prmNewParamObj.GroupName))
                {
                    dicParamsByGroup[prmNewParamObj.GroupName].Add(prmNewParamObj.ParameterName);
                }
                else
                {
                    dicParamsByGroup.Add(prmNewParamObj.GroupName, new List<string> { prmNewParamObj.ParameterName });
                    CreateParamsDataTables();
                }

                // The map check keeps an existing row for this name; the table check skips the row
                // if the group's table could not be created.
                if (!dicParamsDataForUI.ContainsKey(prmNewParamObj.ParameterName) && dsParametersDataTables.Tables.Contains(prmNewParamObj.GroupName))
                {
                    var dr = dsParametersDataTables.Tables[prmNewParamObj.GroupName].NewRow();
                    dr["ParameterRoomNumber"] = prmRoomNumber;
                    dr["ParameterUnitType"] = prmNewParamObj.UnitType;

                    if (prmNewParamObj.GroupName == "AnalogOut")
                    {
                        dr["ParameterCategory"] = prmNewParamObj.Category;
                        dr["ParameterPosition"] = prmNewParamObj.Position;
                    }

                    dr["ParameterDisplayName"] = prmNewParamObj.ParameterDisplayName;

                    dr["ParameterKeyName"] = prmNewParamObj.ParameterName;

                    dsParametersDataTables.Tables[prmNewParamObj.GroupName].Rows.Add(dr);

                    dicParamsDataForUI.TryAdd(prmNewParamObj.ParameterName, dr);

                    if (prmNewParamObj.IsRelatedToFastScreen == true)
                    {
                        if (!lstFastMainScreenGroupsNames.Contains(prmNewParamObj.GroupName))
                            lstFastMainScreenGroupsNames.Add(prmNewParamObj.GroupName);
                        LstFastMainScreenParameterNames.Add(prmNewParamObj.ParameterName);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first parameter with an exactly matching name, or null.
        /// </summary>
        public clsDashboardParamInfo GetParameterInfoByParameterName(string prmParameterName)
        {
            return LstParameters.FirstOrDefault(ee => ee.ParameterName == prmParameterName);
        }

        public bool IsFastMainScreenTable(string prmGroupName)
        {
            bool r = false;

            if (lstFastMainScreenGroupsNames.Contains(prmGroupName))
                r = true;

            return r;
        }

        /// <summary>
        /// Returns an empty string when the name is unknown.
        /// </summary>
        public string GetParameterGroupName(string prmParameterName)
        {
            string r = "";
            var paramInfo = GetParameterInfoByParameterName(prmParameterName);
            if (paramInfo != null)
                r = paramInfo.GroupName;
            return r;
        }

        /// <summary>
        /// Returns the live list, not a copy, or null for an unknown group; changing the list
        /// changes the group index.
        /// </summary>
        public List<string> GetParametersNamesByGroupName(string prmGroupName)
        {
            List<string> r = null;

            if (dicParamsByGroup.ContainsKey(prmGroupName))
                r = dicParamsByGroup[prmGroupName];

            return r;
        }

        public string GetParameterUnitType(string prmParameterName)
        {
            string r = "";
            var paramInfo = GetParameterInfoByParameterName(prmParameterName);
            if (paramInfo != null)
                r = paramInfo.UnitType;
            return r;
        }

        /// <summary>
        /// The row has the table's schema but stays outside the table until AddNewRowToTable adds
        /// it; null when no such table exists.
        /// </summary>
        public DataRow GetNewTableDataRow(string prmTableName)
        {
            DataRow r = null;

            if (dsParametersDataTables.Tables.Contains(prmTableName))
                r = dsParametersDataTables.Tables[prmTableName].NewRow();

            return r;
        }

        public void AddNewRowToTable(string prmTableName, DataRow prmDrNew)
        {
            if (dsParametersDataTables.Tables.Contains(prmTableName))
                dsParametersDataTables.Tables[prmTableName].Rows.Add(prmDrNew);
        }

        public DataRow GetNewFastTableDataRow(string prmTableName)
        {
            DataRow r = null;

            if (dsFastParametersDataTables.Tables.Contains(prmTableName))
                r = dsFastParametersDataTables.Tables[prmTableName].NewRow();

            return r;
        }

        public void AddNewRowToFastTable(string prmTableName, DataRow prmDrNew)
        {
            if (dsFastParametersDataTables.Tables.Contains(prmTableName))
                dsFastParametersDataTables.Tables[prmTableName].Rows.Add(prmDrNew);
        }

        /// <summary>
        /// Changes only the parameter object; the tables reflect it after the next Fill call.
        /// </summary>
        public void UpdateParameterDisplayStatus(string prmParameterName, eDisplayStatus prmDisplayStatus)
        {
            var paramInfo = LstParameters.FirstOrDefault(ee => ee.ParameterName == prmParameterName);
            if (paramInfo != null)
                paramInfo.DisplayStatus = prmDisplayStatus;
        }

        /// <summary>
        /// Like the status update, this reaches the main table only when
        /// FillMainScreenParametersTablesForDisplay next copies ParameterData.
        /// </summary>
        public void UpdateParameterData(string prmParameterName, object prmData)
        {
            var paramInfo = LstParameters.FirstOrDefault(ee => ee.ParameterName == prmParameterName);
            if (paramInfo != null)
                paramInfo.ParameterData = prmData;
        }

        public void UpdateParameterRoomNumber(string prmParameterName, object prmRoomNumber)
        {
            var paramInfo = LstParameters.FirstOrDefault(ee => ee.ParameterName == prmParameterName);
            if (paramInfo != null)
                paramInfo.RoomNumber = prmRoomNumber;
        }

        /// <summary>
        /// Writes into the live row the map points to; names with no row, such as hidden
        /// parameters, are ignored.
        /// </summary>
        public void UpdateParameterValue(string prmParameterName, object prmValue)
        {
            if (dicParamsDataForUI.ContainsKey(prmParameterName))
            {
                dicParamsDataForUI[prmParameterName]["ParameterValue"] = prmValue;
            }
        }        
        
        /// <summary>
        /// Behaves exactly as UpdateParameterValue.
        /// </summary>
        public void UpdateHistoryTypeParameterValue(string prmParameterName, object prmValue)
        {
            if (dicParamsDataForUI.ContainsKey(prmParameterName))
            {
                dicParamsDataForUI[prmParameterName]["ParameterValue"] = prmValue;
            }
        }

        /// <summary>
        /// Writes the fast row first when one exists, then the main row in every case.
        /// </summary>
        public void UpdateFastParameterValue(string prmParameterName, object prmValue)
        {
            if (dicParamsFastDataForUI.ContainsKey(prmParameterName))
            {
                dicParamsFastDataForUI[prmParameterName]["ParameterValue"] = prmValue;
            }

            UpdateParameterValue(prmParameterName, prmValue);
        }

        /// <summary>
        /// Checks the column against the table of the parameter's group, since the extra columns
        /// exist only there; IsDeviceActive, for example, can be set only on DigitalOut parameters.
        /// </summary>
        public void UpdateParameterColumnValueByColumnName(string prmParameterName, string prmColumnName, object prmValue)
        {
            if (dicParamsDataForUI.ContainsKey(prmParameterName))
            {
                var groupName = GetParameterGroupName(prmParameterName);
                if (dsParametersDataTables.Tables.Contains(groupName) && dsParametersDataTables.Tables[groupName].Columns.Contains(prmColumnName))
                {
                    dicParamsDataForUI[prmParameterName][prmColumnName] = prmValue;
                }
            }
        }

        /// <summary>
        /// Turns DBNull, the content of a column not written since the last fill, into null;
        /// unknown names also give null.
        /// </summary>
        public object GetParameterValue(string prmParameterName)
        {
            object r = null;

            if (dicParamsDataForUI.ContainsKey(prmParameterName))
            {
                r = dicParamsDataForUI[prmParameterName]["ParameterValue"];
                if (r == DBNull.Value)
                    r = null;
            }

            return r;
        }

        #region Lock On Data

        /// <summary>
        /// WaitOne blocks until the mutex is free; the owning thread may take it again but must
        /// release it once per acquisition.
        /// </summary>
        public void LockReadWhileUpdatingMainData()
        {
            mainDataMutex.WaitOne();
        }

        /// <summary>
        /// ReleaseMutex throws ApplicationException when the calling thread does not own the mutex.
        /// </summary>
        public void ReleaseLockOnMainData()
        {
            mainDataMutex.ReleaseMutex();
        }

        /// <summary>
        /// Follows the same pairing rules as the main lock on a separate mutex, so fast and main
        /// updates do not block each other.
        /// </summary>
        public void LockReadWhileUpdatingFastData()
        {
            fastDataMutex.WaitOne();
        }

        public void ReleaseLockOnFastData()
        {
            fastDataMutex.ReleaseMutex();
        }

        #endregion
    }
}
