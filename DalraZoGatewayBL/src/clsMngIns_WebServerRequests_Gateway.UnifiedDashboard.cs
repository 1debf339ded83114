/*
 * Builds and maintains the unified dashboard snapshot held in SiteControllersInfo, and delivers it
 * to the web server over SignalR and to local event subscribers. syncUnifiedDashboardData drives
 * the flow. On the first pass, or when forced, it builds a full site snapshot with
 * getSiteControllersInfo and sends it whole. On later passes it walks each house and room, fetches
 * the main comparison table through GetCommandData, and turns each reply into a one-house snapshot
 * with createHouseControllersInfoObj, which also merges the reply back into the shared snapshot.
 * updateUnifiedDashboardAlarmsList replaces a house's alarm rows under alarmsUpdateSyncLock and
 * can send push notifications, while the remaining methods open or close the SignalR link and look
 * up the gateway server URL.
 */
using Microsoft.AspNet.SignalR.Client;
using ConnectionState = Microsoft.AspNet.SignalR.Client.ConnectionState;
using Newtonsoft.Json;
using Velvono.Interfaces.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using DalraZo.Contract;
using System.Net.Http;
using DalraZo.Core;
using DalraZo.PushGateway;
using System.Threading.Tasks;
using DalraZo.Helpers;
using DalraZo.Helpers.Services;
using System.Text;

namespace DalraZo.GatewayBL
{
    public partial class clsMngIns_WebServerRequests_Gateway
    {
        #region --- Methods ---

        #region --== private Methods ==--

        /// <summary>
        /// Appends one UnitTypes row per MainScreenMDT row to the existing snapshot, tagging each
        /// with the Houses table name so clients can look up the unit type and display format of a
        /// Houses column by its field name. Nothing happens unless the metadata table has rows and
        /// the snapshot already holds a UnitTypes table. Rows are appended rather than replaced, so
        /// calling it twice on the same snapshot gives two entries per field.
        /// </summary>
        private void addMainScreenFieldsMetaDataToUnifiedDashboardData()
        {
            if (clsRNBLAPI.MainScreenMDT != null && clsRNBLAPI.MainScreenMDT.Rows.Count > 0
                && SiteControllersInfo != null && SiteControllersInfo.dsData != null
                && SiteControllersInfo.dsData.Tables.Contains("UnitTypes"))
            {
                string strTableNameHousesData = "Houses";
                DataTable dtUnitTypes = SiteControllersInfo.dsData.Tables["UnitTypes"];
                // A UnitTypes table built elsewhere may lack DisplayFormat, so the column is added
                // first; assigning to a missing column in the loop would throw ArgumentException.
                if (!dtUnitTypes.Columns.Contains("DisplayFormat"))
                {
                    dtUnitTypes.Columns.Add("DisplayFormat");
                }

                foreach (DataRow drCurRow in clsRNBLAPI.MainScreenMDT.Rows)
                {
                    DataRow newRow = dtUnitTypes.NewRow();
                    newRow["TableName"] = strTableNameHousesData;
                    // Each metadata row must carry FieldName, UnitType and DisplayFormat columns
                    // or the indexer throws; a DBNull value becomes an empty string through
                    // ToString.
                    newRow["FieldKey"] = drCurRow["FieldName"].ToString();
                    newRow["FieldUnityType"] = drCurRow["UnitType"].ToString();
                    newRow["DisplayFormat"] = drCurRow["DisplayFormat"].ToString();

                    dtUnitTypes.Rows.Add(newRow);
                }
            }
        }

        /// <summary>
        /// Delivers a full snapshot on two independent paths. The web server gets it through the
        /// hub handler only while the SignalR connection is Connected and the hub proxy exists.
        /// Local OnUnifiedDashboardDataChanged subscribers get it regardless of connection state. A
        /// null snapshot is ignored on both paths.
        /// </summary>
        private void sendUnifiedDashboardDataToClients(clsSiteControllersInfoResponse prmSiteControllersInfoResponse)
        {
            if (prmSiteControllersInfoResponse != null)
            {
                // HubConnection is read once into a local, so the null check, the state check and
                // the send all see the same connection object even if the property is reassigned
                // meanwhile.
                HubConnection con = HubConnection;
                if (con != null && con.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                {
                    clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged(prmSiteControllersInfoResponse);
                }
                if (OnUnifiedDashboardDataChanged != null)
                {
                    // Subscribers receive the snapshot together with the shared CommandHelpers;
                    // the third argument is passed as null from here.
                    OnUnifiedDashboardDataChanged(prmSiteControllersInfoResponse, clsRNBLAPI_Gateway.CommandHelpers, null);
                }
            }
        }

        /// <summary>
        /// Refreshes the dashboard in one of two modes. If bForce is true or SiteControllersInfo is
        /// still null, it rebuilds the whole site snapshot and sends it. Otherwise it polls each
        /// house and room for its main comparison table and sends one per-house snapshot per reply,
        /// sleeping HouseDashboardSyncIntervalInSeconds after each house. A non-forced call is
        /// turned away while a scan is running or another non-forced sync holds
        /// isUpdatingUnifiedDashboardData. A forced call bypasses both guards and the Ready and
        /// workspace checks, and never touches the flag, so it can run alongside a periodic pass.
        /// </summary>
        private void syncUnifiedDashboardData(bool bForce = false)
        {
            // Sep-6-2020 - If the bforce variable is true then continue the the action the force the dashboard manager to refresh the dashboard for specific hous controller
            if (bForce || !GatewayData.GatewayData_RuntimeData.IsScanning && !isUpdatingUnifiedDashboardData)
            {
                try
                {
                    if (!bForce)
                    {
                        // Only non-forced calls set the flag, and the finally below clears it, so
                        // a second periodic call that arrives while this one sleeps between houses
                        // is turned away at the guard above.
                        isUpdatingUnifiedDashboardData = true;
                    }
                    clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("--- clsMngIns_WebServerRequests_Gateway.syncUnifiedDashboardData( bForce:{0})" + " -> before", bForce));
                    // Without force, the controller must be Ready and at least one house workspace
                    // must exist. Otherwise only a diagnostic line is logged and nothing is sent.
                    if (bForce || ((
                        clsRNBLAPI_Gateway.ControllerStatus == eSystemStates.Ready)
                        && clsRNBLAPI_Gateway.CommandHelpers != null
                        && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null
                        && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Count > 0))
                    {
                        #region === Code ===
                        // A null snapshot means no full build has succeeded yet, so this branch
                        // runs until one does. After that, non-forced passes take the per-house
                        // branch until a forced call rebuilds the snapshot.
                        if (bForce || SiteControllersInfo == null)
                        {
                            try
                            {
                                // getSiteControllersInfo reads the current snapshot's Alarms rows
                                // before it is replaced here, so a rebuild resets the house rows
                                // but keeps the known alarms.
                                SiteControllersInfo = getSiteControllersInfo();
                                if (clsMngStat_AppSettings.IsWriteSimulationsFiles)
                                {
                                    // Write UnifiedDashboardData into simulation file
                                    string strSimulationFileSaveAs = Path.Combine(clsMngStat_AppSettings.SimulationsPath, "UnifiedDashboardData.xml");
                                    // WriteSchema embeds the column definitions, so the saved XML
                                    // can be read back into a DataSet with the same tables,
                                    // columns and types.
                                    SiteControllersInfo.dsData.WriteXml(strSimulationFileSaveAs, System.Data.XmlWriteMode.WriteSchema);
                                }
                                sendUnifiedDashboardDataToClients(SiteControllersInfo);
                            }
                            catch (Exception ex)
                            {
                                // Don't expect for any error, just protection
                                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> syncUnifiedDashboardData --> GetSiteControllersInfo");
                            }

                        }
                        else
                        {
                            foreach (int intCurHouseNumber in clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Keys)
                            {
                                try
                                {
                                    // Checking the key again before indexing means a house missing
                                    // from the dictionary at this point is skipped rather than
                                    // throwing.
                                    if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(intCurHouseNumber))
                                    {
                                        clsMngIns_HouseWorkSpace curHouseWorkSpace = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[intCurHouseNumber];
                                        clsResponseError objResponseError = null;
                                        // June-27-2018 - Changed to a common GetTableCallArguments collection object in order to be able to convert in into any object inheriting 
                                        // from System.MarshalByRefObject including WCF Operation contracts.
                                        GetTableCallArguments objGetTableCommandDataCallArguments = new GetTableCallArguments(null, "webserver cache manager", intCurHouseNumber, 0, clsRNBLAPI.C_MainTableForComparison, 0, null, true);
                                        // The argument and parameter objects are created once per
                                        // house and reused for each of its rooms. Only their room
                                        // numbers change in the loop below, so anything else set
                                        // on them carries over from room to room.
                                        clsGetCommandDataParams objGetCommandDataParams = new clsGetCommandDataParams() { HouseNumber = intCurHouseNumber, CommandID = clsRNBLAPI.C_MainTableForComparison };

                                        List<int> lstRoomNumbers = new List<int>();

                                        // A house with rooms yields only its positive room
                                        // numbers, so rooms 0, 1 and 2 give requests for 1 and 2.
                                        // If every room number is 0 or less, the list is empty and
                                        // the house sends nothing. A house without rooms is
                                        // queried once with room 0, which
                                        // createHouseControllersInfoObj treats as no room, leaving
                                        // Room_Number empty.
                                        if (curHouseWorkSpace.Rooms != null && curHouseWorkSpace.Rooms.Count > 0)
                                        {
                                            lstRoomNumbers = curHouseWorkSpace.Rooms.
                                                Where(room => room.RoomNumber > 0).
                                                Select(room => room.RoomNumber).
                                                ToList();
                                        }
                                        else
                                        {
                                            lstRoomNumbers.Add(0);
                                        }

                                        foreach (int intRoomNumber in lstRoomNumbers)
                                        {
                                            objGetTableCommandDataCallArguments.TargetRoomNumber = intRoomNumber;
                                            objGetCommandDataParams.RoomNumber = intRoomNumber;

                                            // Sep-9-2019
                                            // Added this additional SignalR Gateway2WebServer WCF Service object in order to allow sending the gateway identity to the web server
                                            clsGatewayRequest<clsGetCommandDataParams> objGetDataRequest = this.CreateNewGatewayRequestObj("GetCommandData", objGetCommandDataParams, objGetCommandDataParams.HouseNumber, objGetCommandDataParams.CommandID);
                                            clsResponseCommandData objResponseCommandData = null;
                                            try
                                            {
                                                // Errors reported by the service come back only
                                                // through objResponseError. The room is updated only
                                                // when dsData below holds at least one table.
                                                objResponseCommandData = clsSvc_RNBL_Gateway.GetCommandData(objGetTableCommandDataCallArguments, false, 0, false, null, out objResponseError, objGetDataRequest);
                                            }
                                            catch (TimeoutException)
                                            {
                                                // On a timeout the last full snapshot is sent again
                                                // unchanged and objResponseCommandData stays null,
                                                // so the check below skips this room. Any other
                                                // exception skips the remaining rooms of this house
                                                // and goes to the per-house catch.
                                                sendUnifiedDashboardDataToClients(SiteControllersInfo);
                                            }

                                            if (objResponseCommandData != null && objResponseCommandData.dsData != null && objResponseCommandData.dsData.Tables.Count > 0)
                                            {
                                                // Besides building the one-house result, this merges
                                                // the reply into SiteControllersInfo. It returns
                                                // null when the snapshot has no Houses table or the
                                                // reply has no dataset.
                                                clsSiteControllersInfoResponse objHouseControllersInfoResult = createHouseControllersInfoObj(intCurHouseNumber, intRoomNumber, objResponseCommandData);
                                                if (objHouseControllersInfoResult != null)
                                                {
                                                    // Same two-path dispatch as
                                                    // sendUnifiedDashboardDataToClients, but through the
                                                    // per-house handler and event, so receivers get a
                                                    // one-house update rather than the whole site.
                                                    HubConnection con = HubConnection;
                                                    if (con != null
                                                        && con.State == ConnectionState.Connected
                                                        && gatewaysRequestsHub != null)
                                                    {
                                                        clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged(objHouseControllersInfoResult);
                                                    }
                                                    if (OnHouseDashboardDataChanged != null)
                                                    {
                                                        OnHouseDashboardDataChanged(objHouseControllersInfoResult,
                                                            clsRNBLAPI_Gateway.CommandHelpers, null);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {
                                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, string.Format("clsMngIns_WebServerRequests_Gateway --> syncUnifiedDashboardData for house number {0}", intCurHouseNumber));
                                }
                                finally
                                {
                                    // The sleep sits in finally, so it follows each house even
                                    // after an error or a skipped key. With 4 houses and an
                                    // interval of 5 seconds, a pass takes at least 20 seconds, and
                                    // isUpdatingUnifiedDashboardData stays set the whole time.
                                    System.Threading.Thread.Sleep(HouseDashboardSyncIntervalInSeconds * 1000);
                                }
                            }
                        }
                        #endregion
                    }
                    else
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("--- error err_warn   clsMngIns_WebServerRequests_Gateway.syncUnifiedDashboardData() -> didn't enter main code bForce:{0}", bForce));
                    }
                }
                catch (Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> syncUnifiedDashboardData");
                }
                finally
                {
                    // Only the call that set the flag clears it, so a forced call that ends during
                    // a periodic pass does not release that pass's guard.
                    if (!bForce)
                    {// Sep-6-2020 - from time to time the sysc manager should perform the dashboard loop. only of this is not manual request
                        isUpdatingUnifiedDashboardData = false;
                    }
                }
                clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("--- clsMngIns_WebServerRequests_Gateway.syncUnifiedDashboardData() -> after");
            }
            else
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("--- error err_warn   clsMngIns_WebServerRequests_Gateway.syncUnifiedDashboardData() -> first if false!! :(");
            }
        }

        /// <summary>
        /// Builds a fresh site-wide snapshot with three tables: Houses, with one row per house
        /// workspace; UnitTypes, from the main-screen metadata; and Alarms, copied from the current
        /// snapshot or left empty. Houses gets fixed identity columns plus one column for each
        /// comparison field key and for each non-blank mapped name, so later per-house rows can be
        /// written under either name. Each house also gets a DicHousesStatus entry marked
        /// Connected, with its type and rooms taken from the workspace.
        /// </summary>
        private clsSiteControllersInfoResponse getSiteControllersInfo()
        {
            clsSiteControllersInfoResponse objRetHouseControllersInfo = new clsSiteControllersInfoResponse();
            objRetHouseControllersInfo.LastUpdateDT = DateTime.Now;
            objRetHouseControllersInfo.IsDataChanged = true;
            // IsFirstDataLoad marks a full build; createHouseControllersInfoObj, which produces
            // the per-house updates, does not set it.
            objRetHouseControllersInfo.IsFirstDataLoad = true;

            objRetHouseControllersInfo.dsData = new DataSet();

            objRetHouseControllersInfo.DicHousesStatus = new Dictionary<int, clsHouseStatus>();

            // Columns added without a type are string columns, so house numbers and counts are
            // stored as text. Readers parse them back, as setHousesNames and
            // updateUnifiedDashboardAlarmsList do.
            DataTable dtHouses = new DataTable(clsSiteControllersInfoResponse.C_HousesTableName);
            dtHouses.Columns.Add("House_Number");
            dtHouses.Columns.Add("Room_Number");
            dtHouses.Columns.Add("House_Name");
            dtHouses.Columns.Add("HouseMode");
            dtHouses.Columns.Add("Alarm");
            dtHouses.Columns.Add("AlarmsCount");

            DataTable dtUnitTypes = new DataTable(clsSiteControllersInfoResponse.C_UnitTypesTableName);
            dtUnitTypes.Columns.Add("TableName");
            dtUnitTypes.Columns.Add("FieldKey");
            dtUnitTypes.Columns.Add("FieldUnityType");
            dtUnitTypes.Columns.Add("DisplayFormat");

            DataTable dtAlarms = new DataTable(clsSiteControllersInfoResponse.C_AlarmsTableName);
            // Alarm_House, Alarm_Room and Alarm_Day are typed int, so filters such as Alarm_House
            // = 3 in createHouseControllersInfoObj compare numerically rather than as text.
            dtAlarms.Columns.Add("Alarm_House", typeof(int));
            dtAlarms.Columns.Add("Alarm_Room", typeof(int));
            dtAlarms.Columns.Add("Alarm_Day", typeof(int));
            dtAlarms.Columns.Add("Alarm_Time");
            dtAlarms.Columns.Add("Alarm_Message");
            dtAlarms.Columns.Add("Alarm_IsActive");
            dtAlarms.Columns.Add("Alarm_AlarmDT");
            dtAlarms.Columns.Add("Alarm_ControllerDT");
            dtAlarms.Columns.Add("SortDT", typeof(DateTime));

            // For a key A mapped to B, both A and B become columns. A blank mapping adds only A,
            // and the Contains checks stop a key listed under several source tables from being
            // added twice.
            if (dicComparisonFieldsBySourceTable != null)
            {
                foreach (Dictionary<string, string> dicCurTableComparisonFields in dicComparisonFieldsBySourceTable.Values)
                {
                    foreach (string strCurKey in dicCurTableComparisonFields.Keys)
                    {
                        if (!dtHouses.Columns.Contains(strCurKey))
                        {
                            dtHouses.Columns.Add(strCurKey);
                        }
                        if (!string.IsNullOrWhiteSpace(dicCurTableComparisonFields[strCurKey]) && !dtHouses.Columns.Contains(dicCurTableComparisonFields[strCurKey]))
                        {
                            dtHouses.Columns.Add(dicCurTableComparisonFields[strCurKey]);
                        }
                    }
                }
            }

            // Houses rows follow the key order of DicHouseWorkSpaces. With no workspaces, the
            // table has its columns but no rows.
            if (clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null)
            {
                foreach (int intCurHouseNumber in clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Keys)
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(intCurHouseNumber))
                    {
                        DataRow curRow = dtHouses.NewRow();
                        curRow["House_Number"] = intCurHouseNumber.ToString();
                        if (!objRetHouseControllersInfo.DicHousesStatus.ContainsKey(intCurHouseNumber))
                        {
                            // IsPigsHouse selects Pigs and anything else selects Birds.
                            // ConnectionStatus starts as Connected for each house, before any
                            // reply has been read.
                            objRetHouseControllersInfo.DicHousesStatus.Add(intCurHouseNumber, new clsHouseStatus() { ConnectionStatus = eConnectionStatus.Connected, HouseNumber = intCurHouseNumber, HouseType = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[intCurHouseNumber].IsPigsHouse ? eHouseType.Pigs : eHouseType.Birds, Rooms = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[intCurHouseNumber].Rooms });
                        }
                        // House_Name stays DBNull when the house is not in DicHousesToScan;
                        // setHousesNames can fill it later.
                        if (GatewayData != null
                            && GatewayData.GatewayData_UserSettings.DicHousesToScan != null
                            && GatewayData.GatewayData_UserSettings.DicHousesToScan.ContainsKey(intCurHouseNumber))
                        {
                            curRow["House_Name"] = GatewayData.GatewayData_UserSettings.DicHousesToScan[intCurHouseNumber];
                        }
                        dtHouses.Rows.Add(curRow);
                    }
                }
            }

            objRetHouseControllersInfo.dsData.Tables.Add(dtHouses);

            // The same metadata rows as in addMainScreenFieldsMetaDataToUnifiedDashboardData,
            // written into this new table, so the fresh snapshot holds exactly one UnitTypes row
            // per metadata row.
            if (clsRNBLAPI.MainScreenMDT != null && clsRNBLAPI.MainScreenMDT.Rows.Count > 0)
            {
                foreach (DataRow drCurRow in clsRNBLAPI.MainScreenMDT.Rows)
                {
                    DataRow newRow = dtUnitTypes.NewRow();
                    newRow["TableName"] = clsSiteControllersInfoResponse.C_HousesTableName;
                    newRow["FieldKey"] = drCurRow["FieldName"].ToString();
                    newRow["FieldUnityType"] = drCurRow["UnitType"].ToString();
                    newRow["DisplayFormat"] = drCurRow["DisplayFormat"].ToString();

                    dtUnitTypes.Rows.Add(newRow);
                }
            }

            objRetHouseControllersInfo.dsData.Tables.Add(dtUnitTypes);

            // When the current snapshot already has alarm rows, the new empty table is replaced by
            // a copy of the old one, schema and rows. This way a rebuild keeps alarms stored by
            // updateUnifiedDashboardAlarmsList. A copy is required because a DataTable can belong
            // to only one DataSet.
            if (
                this.SiteControllersInfo != null
                && SiteControllersInfo.dsData.Tables.Contains(clsSiteControllersInfoResponse.C_AlarmsTableName)
                && SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_AlarmsTableName].Rows.Count > 0)
            {
                dtAlarms = SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_AlarmsTableName].Copy();
            }
            objRetHouseControllersInfo.dsData.Tables.Add(dtAlarms);

            return objRetHouseControllersInfo;
        }

        /// <summary>
        /// Refreshes House_Name on each row of the current Houses table from DicHousesToScan,
        /// adding the column first if it is missing. Rows whose House_Number does not parse as an
        /// int, or whose house is not in the dictionary, keep their existing name.
        /// </summary>
        private void setHousesNames()
        {
            if (
                this.SiteControllersInfo != null
                && SiteControllersInfo.dsData != null
                && SiteControllersInfo.dsData.Tables.Contains(clsSiteControllersInfoResponse.C_HousesTableName))
            {
                DataTable dtHouses = SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_HousesTableName];
                if (!dtHouses.Columns.Contains("House_Name"))
                {
                    dtHouses.Columns.Add("House_Name");
                }
                if (GatewayData != null && GatewayData.GatewayData_UserSettings.DicHousesToScan != null)
                {
                    foreach (DataRow curRow in dtHouses.Rows)
                    {
                        int intCurHouseNumber = 0;
                        if (int.TryParse(curRow["House_Number"].ToString(), out intCurHouseNumber))
                        {
                            if (GatewayData.GatewayData_UserSettings.DicHousesToScan.ContainsKey(intCurHouseNumber))
                            {
                                curRow["House_Name"] = GatewayData.GatewayData_UserSettings.DicHousesToScan[intCurHouseNumber];
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Turns one GetCommandData reply into a one-house snapshot. It copies the whole current
        /// dataset, clears Houses, and adds a single row built from the reply's key/value parameter
        /// tables. It then merges that result into SiteControllersInfo through Update, whose return
        /// value becomes IsDataChanged. It returns null, after logging a stack trace, when the
        /// current snapshot lacks a Houses table or the reply lacks a dataset. It also stamps the
        /// shared snapshot as changed before building, whatever Update later reports.
        /// </summary>
        private clsSiteControllersInfoResponse createHouseControllersInfoObj(int prmHouseNumber, int prmRoomNumber, clsResponseCommandData prmResponseCommandData)
        {
            clsSiteControllersInfoResponse objRetHouseControllersInfo = new clsSiteControllersInfoResponse();
            objRetHouseControllersInfo.DicHousesStatus = new Dictionary<int, clsHouseStatus>();

            if (
                this.SiteControllersInfo != null
                 && this.SiteControllersInfo.dsData != null
                && this.SiteControllersInfo.dsData.Tables.Contains(clsSiteControllersInfoResponse.C_HousesTableName)
                && prmResponseCommandData != null
                && prmResponseCommandData.dsData != null)
            {
                SiteControllersInfo.LastUpdateDT = DateTime.Now;
                SiteControllersInfo.IsDataChanged = true;

                // Working on a Copy keeps the shared snapshot's Houses rows intact when the copy
                // is cleared below. The copy keeps the Alarms and UnitTypes tables, so receivers
                // get metadata and alarms along with the single house row.
                objRetHouseControllersInfo.dsData = this.SiteControllersInfo.dsData.Copy();
                // Update house status from last existing object in order to copy the unchanged values such as rooms and house type
                if (this.SiteControllersInfo.DicHousesStatus != null && this.SiteControllersInfo.DicHousesStatus.ContainsKey(prmHouseNumber))
                {
                    // The existing status object is reused, so rooms and house type carry over.
                    // Because the same object is now in both dictionaries, setting
                    // ConnectionStatus below also changes it in SiteControllersInfo.
                    objRetHouseControllersInfo.DicHousesStatus.Add(prmHouseNumber, this.SiteControllersInfo.DicHousesStatus[prmHouseNumber]);
                }
                else
                {
                    objRetHouseControllersInfo.DicHousesStatus.Add(prmHouseNumber, new clsHouseStatus());
                    // A house with no earlier status must be in DicHouseWorkSpaces; otherwise the
                    // indexer throws KeyNotFoundException, which the per-house catch in
                    // syncUnifiedDashboardData logs.
                    objRetHouseControllersInfo.DicHousesStatus[prmHouseNumber].Rooms = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmHouseNumber].Rooms;
                }

                // Table 'Houses':
                //      "House_Number", -> prmHouseNumber
                //      "Growth_Day", -> comparefields dictionary
                //      "Week_Number", -> comparefields dictionary
                //      "Week_Day", -> comparefields dictionary
                //      "House_Mode", -> comparefields dictionary
                //      "House_Name", -> dicHousesToScan
                //      "Relative_Humidity", -> comparefields dictionary
                //      "Inside_Temp_Avg", -> comparefields dictionary
                //      "Inside_Temp_Min", -> comparefields dictionary
                //      "Inside_Temp_Max"-> comparefields dictionary

                DataTable dtHouses = objRetHouseControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_HousesTableName];
                // Clearing the copy's rows keeps its columns, so the new row still has each
                // comparison-field column created in getSiteControllersInfo.
                dtHouses.Rows.Clear();

                DataRow dhRow = dtHouses.NewRow();
                dhRow["House_Number"] = prmHouseNumber.ToString();
                // Room 0 means the house was queried without rooms, so Room_Number stays DBNull.
                if (prmRoomNumber > 0)
                {
                    dhRow["Room_Number"] = prmRoomNumber.ToString();
                }
                if (GatewayData.GatewayData_UserSettings.DicHousesToScan.ContainsKey(prmHouseNumber))
                {
                    dhRow["House_Name"] = GatewayData.GatewayData_UserSettings.DicHousesToScan[prmHouseNumber];
                }
                // AlarmsCount counts this house's alarm rows across all its rooms. For alarm rows
                // of houses 3, 3 and 5, house 3 gets 2. When the Alarms table is empty or missing,
                // the column is left DBNull rather than 0.
                if (this.SiteControllersInfo.dsData.Tables.Contains(clsSiteControllersInfoResponse.C_AlarmsTableName))
                {
                    DataTable dtAlarms = this.SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_AlarmsTableName];
                    if (dtAlarms != null && dtAlarms.Rows.Count > 0)
                    {
                        var alarmsCountRows = dtAlarms.Select(string.Format("Alarm_House = {0}", prmHouseNumber));
                        if (alarmsCountRows != null)
                        {
                            dhRow["AlarmsCount"] = alarmsCountRows.Length;
                        }
                        else
                        {
                            dhRow["AlarmsCount"] = "0";
                        }
                    }
                }

                // Fields that from nature considered as house parameters, and simply will be added to existing table
                // we have only "Houses" table so far
                // Will be checked only the exist "Inside_Temp_Min", "Inside_Temp_Avg", "Inside_Temp_Max", "Growth_Day", "Week_Number", "Week_Day", "Relative_Humidity", "House_Mode"
                // tablename, dictionary of fieldname & wanted name

                const string c_ParameterKeyName = "ParameterKeyName";
                // Each reply table is read as key/value rows. ParameterKeyName names the field and
                // ParameterValue holds its value; the optional ParameterData holds extra data that
                // is copied into a matching _Data column.
                const string c_ParameterValue = "ParameterValue";
                const string c_ParameterData = "ParameterData";
                const string StrTemperatureSensor = "Temperature_Sensor_";

                // Only tables named in dicComparisonFieldsBySourceTable are read, and within them
                // only the keys listed for that table; everything else in the reply is ignored.
                foreach (string strCurTableName in dicComparisonFieldsBySourceTable.Keys)
                {
                    if (prmResponseCommandData.dsData.Tables.Contains(strCurTableName))
                    {
                        DataTable dtCurInTable = prmResponseCommandData.dsData.Tables[strCurTableName];
                        Dictionary<string, string> curCompFields = dicComparisonFieldsBySourceTable[strCurTableName];
                        // bZeroExists is true only when this table has a key exactly equal to
                        // Temperature_Sensor_0. In that case each numbered sensor key is shifted
                        // up by one below, so keys _0, _1 and _2 are written to columns _1, _2 and
                        // _3.
                        bool bZeroExists = dtCurInTable.Columns.Contains(c_ParameterKeyName) && dtCurInTable.AsEnumerable().Any(row => row[c_ParameterKeyName].ToString() == string.Format("{0}0", StrTemperatureSensor));
                        if (dtCurInTable.Columns.Contains(c_ParameterKeyName) && dtCurInTable.Columns.Contains(c_ParameterValue))
                        {
                            foreach (DataRow drCurRow in dtCurInTable.Rows)
                            {
                                string strCurKey = drCurRow[c_ParameterKeyName].ToString();
                                if (curCompFields.ContainsKey(strCurKey))
                                {
                                    // The house connection status is always reported as connected, an unexpected value is only logged
                                    if (strCurTableName == clsRNBLAPI.C_GeneralTableName && strCurKey == "House_Connection_Status")
                                    {
                                        eConnectionStatus curStatus = eConnectionStatus.Unknown;
                                        // Enum.TryParse also succeeds on any numeric string, even
                                        // one outside the defined values, so such a value is not
                                        // logged as Unknown.
                                        if (!Enum.TryParse<eConnectionStatus>(drCurRow[c_ParameterValue].ToString(), out curStatus))
                                        {
                                            curStatus = eConnectionStatus.Unknown;
                                        }
                                        if (curStatus == eConnectionStatus.Unknown)
                                        {
                                            clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToAllLogs("=== HouseControllersInfoObj - ConnectionStatus:" + curStatus.ToString());
                                        }
                                        curStatus = eConnectionStatus.Connected;

                                        objRetHouseControllersInfo.DicHousesStatus[prmHouseNumber].ConnectionStatus = curStatus;
                                    }
                                    // When a mapped name is set, the key is renamed to it, so the
                                    // value lands in the mapped column; a blank mapping keeps the
                                    // key as the column name. Writing to a column the Houses table
                                    // lacks throws, which ends this house's update.
                                    if (!string.IsNullOrWhiteSpace(strCurKey))
                                    {
                                        if (!string.IsNullOrWhiteSpace(curCompFields[strCurKey]))
                                        {
                                            strCurKey = curCompFields[strCurKey];
                                        }

                                        // we have 2 keys with same name! and the second key is 0
                                        // we need to push the lower sensors to be 1..8
                                        if (bZeroExists && strCurKey.StartsWith(StrTemperatureSensor))
                                        {
                                            int sensorId = 0;
                                            // Only a numeric suffix is shifted, so a key whose
                                            // suffix is not a number keeps its name. The shift
                                            // runs after mapping, so it applies to the mapped
                                            // name.
                                            if (int.TryParse(strCurKey.Replace(StrTemperatureSensor, string.Empty), out sensorId))
                                            {
                                                strCurKey = StrTemperatureSensor + (sensorId + 1);
                                            }
                                        }

                                        dhRow[strCurKey] = drCurRow[c_ParameterValue].ToString();
                                    }

                                    // The _Data column is added on demand, only to the copy's
                                    // Houses table. For example, a key Inside_Temp_Avg that
                                    // carries data gets its data written to Inside_Temp_Avg_Data,
                                    // using the final, possibly shifted, key.
                                    if (dtCurInTable.Columns.Contains(c_ParameterData) && !string.IsNullOrWhiteSpace(DalraZo.Helpers.clsHelperMngStat_Convert.ChkNullStr(drCurRow[c_ParameterData])))
                                    {
                                        string strParamCol = string.Format("{0}_Data", strCurKey);
                                        if (!dhRow.Table.Columns.Contains(strParamCol))
                                            dhRow.Table.Columns.Add(strParamCol);

                                        dhRow[strParamCol] = drCurRow[c_ParameterData].ToString();
                                    }
                                }
                            }
                        }
                    }
                }

                // The row is added last, after all its values are set, so the returned Houses
                // table holds exactly this one row.
                dtHouses.Rows.Add(dhRow);


                objRetHouseControllersInfo.LastUpdateDT = DateTime.Now;
                // Update merges this one-house result into the shared snapshot, and its return
                // value decides whether receivers see this update as a change.
                objRetHouseControllersInfo.IsDataChanged = SiteControllersInfo.Update(objRetHouseControllersInfo);
            }
            else
            {
                // Jun-29-2020 - Added this line for future information in case of unexpected behavior
                clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToAllLogs("error err_warn createHouseControllersInfoObj main if false.... not good data.... stacktrace: " + new StackTrace().ToString());
                return null;
            }
            return objRetHouseControllersInfo;
        }

        /// <summary>
        /// Replaces the alarm rows for one house and room in the shared snapshot with prmLsAlarm,
        /// creating the snapshot first if none exists. When push is enabled, it sends one
        /// notification listing alarms whose message is not in lstAlarmsAlreadyPushed. All table
        /// work runs under alarmsUpdateSyncLock, so concurrent alarm updates take turns. The push
        /// is sent from a separately started task, so this method does not wait for it. A null list
        /// changes nothing, while an empty list clears the house's matching alarms.
        /// </summary>
        private void updateUnifiedDashboardAlarmsList(int prmHouseNumber, int prmRoomNumber, List<AlarmData> prmLsAlarm, List<AlarmData> lstAlarmsAlreadyPushed)
        {
            lock (alarmsUpdateSyncLock)
            {
                if (prmLsAlarm != null)
                {
                    if (SiteControllersInfo == null)
                    {
                        SiteControllersInfo = getSiteControllersInfo();
                    }

                    SiteControllersInfo.LastUpdateDT = DateTime.Now;
                    SiteControllersInfo.IsDataChanged = true;

                    // Snapshots built by getSiteControllersInfo always carry an Alarms table, and
                    // this lookup relies on that.
                    DataTable dtAlarms = SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_AlarmsTableName];

                    int intAlarmHouseNumber = 0;
                    int intAlarmRoomNumber = 0;

                    // Rows are removed in place, so i steps back after each RemoveAt to revisit
                    // the row that moved into position i. For house 2 and room 1, rows for house 2
                    // with room 0 or 1 are removed, and a row for house 2, room 3 stays. Rows
                    // whose house is 0 or does not parse never match.
                    for (int i = 0; i < dtAlarms.Rows.Count; i++)
                    {
                        DataRow curAlarmRow = dtAlarms.Rows[i];
                        if (!int.TryParse(curAlarmRow["Alarm_House"].ToString(), out intAlarmHouseNumber))
                        {
                            intAlarmHouseNumber = 0;
                        }
                        if (intAlarmHouseNumber > 0 && intAlarmHouseNumber == prmHouseNumber)
                        {
                            if (!int.TryParse(curAlarmRow["Alarm_Room"].ToString(), out intAlarmRoomNumber))
                            {
                                intAlarmRoomNumber = 0;
                            }
                            if (intAlarmRoomNumber == 0 || intAlarmRoomNumber == prmRoomNumber)
                            {
                                dtAlarms.Rows.RemoveAt(i);
                                i--;
                            }
                        }
                    }

                    // Alarm_Day takes this house's Growth_Day from the first matching Houses row,
                    // or 0 when the value is empty or not numeric. The Houses table must have a
                    // Growth_Day column, since the indexer throws otherwise.
                    int intGrowthDay = 0;
                    if (SiteControllersInfo.dsData.Tables.Contains(clsSiteControllersInfoResponse.C_HousesTableName))
                    {
                        foreach (DataRow curHouse in SiteControllersInfo.dsData.Tables[clsSiteControllersInfoResponse.C_HousesTableName].Rows)
                        {
                            if (!int.TryParse(curHouse["House_Number"].ToString(), out intAlarmHouseNumber))
                            {
                                intAlarmHouseNumber = 0;
                            }
                            if (intAlarmHouseNumber > 0 && intAlarmHouseNumber == prmHouseNumber)
                            {
                                if (int.TryParse(curHouse["Growth_Day"].ToString(), out intGrowthDay))
                                {
                                    break;
                                }
                                else
                                {
                                    intGrowthDay = 0;
                                    break;
                                }
                            }
                        }
                    }

                    // The message header is built once per call; lines for new alarms are appended
                    // below.
                    var sbPushMessage = new StringBuilder();

                    if (GatewayData.GatewayData_UserSettings.IsPushEnabled)
                    {
                        sbPushMessage.Append("Alarms\nFarm: ");
                        sbPushMessage.Append(GatewayData.GatewayData_UserSettings.GatewayAliasName);
                        sbPushMessage.Append("\n");
                        sbPushMessage.Append("House Number: ");
                        sbPushMessage.Append(prmHouseNumber);
                        sbPushMessage.Append("\n");
                        // The timestamp is local time, formatted with the current culture.
                        sbPushMessage.Append(System.DateTime.Now.ToString());
                        sbPushMessage.Append("\n");
                        sbPushMessage.Append("\n");
                    }

                    bool shouldPush = false;

                    // Each alarm in the list is stored whether or not it is pushed; only the push
                    // message is filtered.
                    foreach (AlarmData alarmItem in prmLsAlarm)
                    {
                        DataRow newAlarmRow = dtAlarms.NewRow();
                        newAlarmRow["Alarm_House"] = prmHouseNumber;
                        newAlarmRow["Alarm_Room"] = prmRoomNumber;
                        newAlarmRow["Alarm_Day"] = intGrowthDay;
                        // Alarm_Time is a zero-padded hour, minute and second string, so 7, 5 and
                        // 9 become 07:05:09.
                        newAlarmRow["Alarm_Time"] = string.Format("{0}:{1}:{2}",
                            alarmItem.m_objAlarmDT.Hour.ToString().PadLeft(2, '0'),
                            alarmItem.m_objAlarmDT.Minute.ToString().PadLeft(2, '0'),
                            alarmItem.m_objAlarmDT.Seconds.ToString().PadLeft(2, '0'));
                        newAlarmRow["Alarm_Message"] = alarmItem.m_strAlarmMsg;
                        newAlarmRow["Alarm_IsActive"] = alarmItem.IsActive ? "True" : "False";
                        // Both timestamps are stored as JSON strings, so readers must deserialize
                        // them to get structured values back.
                        newAlarmRow["Alarm_AlarmDT"] = JsonConvert.SerializeObject(alarmItem.m_objAlarmDT);
                        newAlarmRow["Alarm_ControllerDT"] = JsonConvert.SerializeObject(alarmItem.m_objControllerDT);
                        dtAlarms.Rows.Add(newAlarmRow);

                        if (GatewayData.GatewayData_UserSettings.IsPushEnabled)
                        {
                            var alreadyPushed = false;

                            if (lstAlarmsAlreadyPushed != null)
                            {
                                // An alarm counts as already pushed when any entry has the same
                                // message text, compared case-sensitively; room and time are not
                                // compared.
                                alreadyPushed = lstAlarmsAlreadyPushed.Exists(e => e.m_strAlarmMsg.Equals(alarmItem.m_strAlarmMsg));

                                foreach (AlarmData alarm in lstAlarmsAlreadyPushed)
                                {
                                    if (alarm.m_strAlarmMsg.Equals(alarmItem.m_strAlarmMsg))
                                    {
                                        alreadyPushed = true;
                                        break;
                                    }
                                }
                            }

                            if (!alreadyPushed)
                            {
                                // Each new alarm adds one line: the value the multi-language
                                // manager returns for the ENGLISH language, with the alarm message
                                // as the key.
                                sbPushMessage.Append(clsFarmUser.MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", alarmItem.m_strAlarmMsg));
                                sbPushMessage.Append("\n");

                                shouldPush = true;
                            }
                        }
                    }

                    // shouldPush is set only when at least one alarm was new, so a call containing
                    // only known alarms sends nothing.
                    if (GatewayData.GatewayData_UserSettings.IsPushEnabled && shouldPush)
                    {
                        // The builder is turned into a string inside the task and is not changed
                        // after this point, so each user gets the same text. A failure for one
                        // user ends the loop and is logged, so the remaining users in LstPushUsers
                        // are not notified on that attempt.
                        Task.Factory.StartNew(() =>
                        {
                            try
                            {
                                var message = sbPushMessage.ToString();

                                foreach (var user in GatewayData.GatewayData_UserSettings.LstPushUsers)
                                {
                                    clsPushGateway.SendPushNotification(user.EmailAddress, message);
                                }
                            }
                            catch (Exception ex)
                            {
                                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "updateUnifiedDashboardAlarmsList-send push message failed");
                            }
                        });
                    }
                }
            }
        }


        /// <summary>
        /// Establishes a connection between the gateway and the WebServer based on the current gateway configuration in the gateway mngStat_UserSettings.xml file.
        /// </summary>
        public void ReolveConnectGatewayToWeb()
        {
            // Nothing happens while the gateway reports no internet connection. With a connection,
            // disabled web communication closes the SignalR link and enabled communication opens
            // it.
            if (GatewayData.GetGatewayInfo(false).GatewayInternetConnection == DalraZo.Contract.Enums.eGateway_InternetConnection.Connected)
            {
                if (GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
                {
                    CloseSignalRConnection();
                }
                else
                {
                    try
                    {
                        initSignalRConnection();
                    }
                    catch (Exception ex)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway.ReolveConnectGatewayToWeb");

                        // A failed initialisation is logged and then handed to signalRReconnect
                        // with a null argument.
                        signalRReconnect(null);
                    }
                }
            }
        }

        /// <summary>
        /// Asks the central web server for this gateway's server URL by POSTing the gateway info as
        /// JSON and reading reponseObj from the JSON reply. It returns null when no WebServerUrl is
        /// configured, or when any step fails, in which case the failure is logged; callers must
        /// therefore handle null.
        /// </summary>
        private string getGatewayServerUrlFromCentralWeb()
        {
            string strRetGateawayServerUrlString = null;
            if (!string.IsNullOrWhiteSpace(GatewayData.GatewayData_UserSettings.WebServerUrl))
            {
                try
                {
                    DalraZo.Core.clsGatewayInfo objGatewayInfo = GatewayData.GetGatewayInfo(true);

                    // Get the gateway server url from the central web server
                    HttpWebRequest objHttpWebRequest = (HttpWebRequest)WebRequest.Create(DalraZo.Contract.clsMngStat_AppSettings.GetLatestVersionWebServerUrl(GatewayData.GatewayData_UserSettings.WebServerUrl, "Services/AllServices.svc/GetGatewayServerUrl"));
                    objHttpWebRequest.ContentType = "text/json";
                    objHttpWebRequest.Method = "POST";

                    // The gateway info is wrapped under the single key prmGatewayInfo, so the
                    // request body is one JSON object with that one property.
                    Dictionary<string, object> dicData = new Dictionary<string, object>() { { "prmGatewayInfo", objGatewayInfo } };

                    // Write the agrguments data to the web service's input stream
                    using (StreamWriter swRequestWriter = new StreamWriter(objHttpWebRequest.GetRequestStream()))
                    {
                        string strArgumentsSerialized = JsonConvert.SerializeObject(dicData);
                        swRequestWriter.Write(strArgumentsSerialized);
                        swRequestWriter.Flush();
                        swRequestWriter.Close();
                    }
                    // Read the service response from its output stream
                    using (StreamReader swReponesReader = new StreamReader(((HttpWebResponse)objHttpWebRequest.GetResponse()).GetResponseStream()))
                    {
                        // GetResponse throws WebException for a non-success HTTP status, which
                        // lands in the catch below instead of reaching this read.
                        string strServiceRespons = swReponesReader.ReadToEnd();
                        // An empty reply deserializes to null, and the access on the next line
                        // then throws into the catch, leaving the result null.
                        var deserializedObj = JsonConvert.DeserializeObject<Helpers.Services.clsHelper_ServiceResponse<string>>(strServiceRespons);
                        strRetGateawayServerUrlString = deserializedObj.reponseObj;
                    }
                }
                catch (Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway.getGatewayServerUrlFromCentralWeb");
                }
            }
            return strRetGateawayServerUrlString;
        }
        #endregion

        #endregion
    }

}
