using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core.Enums;
using DalraZo.Core;
using DalraZo.GatewayBL;
using DalraZo.Helpers;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.Helpers.Services;
using LorviNor.Contract;
using Velvono.Interfaces.Models;

namespace DalraZo.WebSite
{
    /// <summary>
    /// Touch mode's controller service: the site's operations on its one controller, through the engine that clsRNBLAPI started
    /// (the gateway's farm is clsSvc_RNBL_Gateway's). The engine answers by callback; each call waits for it.
    /// </summary>
    public static class clsSvc_RNBL
    {
        public static void InitializeController(Dictionary<string, string> prmDicRNBLAppSettings)
        {
            clsRNBLAPI.Shutdown();
            clsRNBLAPI.InitController(clsMngStat_AppSettings.ComPort, clsMngStat_AppSettings.RNBLWorkingFolder,
                clsMngStat_AppSettings.ProtocolInboxFolder, clsMngStat_AppSettings.ProtocolOutboxFolder,
                clsMngStat_AppSettings.ProtocolErrorFolder, clsMngStat_AppSettings.ProtocolCompleteFolder,
                clsMngStat_AppSettings.Baudrate, clsMngStat_AppSettings.IsOfflineCommunication, prmDicRNBLAppSettings);
        }

        /// <summary>Starts an engine call and waits for its callback's result.</summary>
        private static T waitForEngine<T>(Action<Action<T>> prmStart)
        {
            T result = default(T);
            using (ManualResetEventSlim done = new ManualResetEventSlim(false))
            {
                prmStart(r => { result = r; done.Set(); });
                if (!done.Wait(TimeSpan.FromSeconds(clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds)))
                {
                    throw new TimeoutException("The controller did not answer in time.");
                }
            }
            return result;
        }

        private static bool isReady(out clsResponseError prmOutErrorObj)
        {
            prmOutErrorObj = null;
            if (clsRNBLAPI.RNBLObj != null && clsRNBLAPI.ControllerStatus == eSystemStates.Ready)
            {
                return true;
            }
            prmOutErrorObj = new clsResponseError();
            prmOutErrorObj.SetError(201, clsHelperMngStat_Enum.GetDescription(eErrorMessage.SYSTEM_BUSSY_TRY_AFTER_MOMENT_MSG));
            return false;
        }

        public static clsMenuItem GetMenu(GetControllerMenuLayoutCallArguments prmGetControllerMenuLayoutCallArguments)
        {
            clsResponseError errorObj;
            if (!isReady(out errorObj))
            {
                return null;
            }
            prmGetControllerMenuLayoutCallArguments.RequestID = Guid.NewGuid().ToString();
            clsMenuItem menu = waitForEngine<clsMenuItem>(done =>
            {
                prmGetControllerMenuLayoutCallArguments.ResponseCallback = (result, house, room, menuItem, requestID) => done(menuItem);
                clsRNBLAPI.RNBLObj.GetControllerLayout(prmGetControllerMenuLayoutCallArguments);
            });
            clsMngIns_HouseWorkSpace houseWorkSpace;
            if (menu != null && clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces.TryGetValue(prmGetControllerMenuLayoutCallArguments.HouseNumber, out houseWorkSpace))
            {
                houseWorkSpace.Menu = menu;
                houseWorkSpace.DicMenuItemsForLayout = clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(menu);
            }
            return menu;
        }

        public static clsHouseData GetHouseData(GetControllerMenuLayoutCallArguments prmGetControllerMenuLayoutCallArguments, string prmLanguageName)
        {
            clsHouseData houseData = new clsHouseData();
            clsMngIns_HouseWorkSpace houseWorkSpace;
            if (clsRNBLAPI.CommandHelpers != null && clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces.TryGetValue(prmGetControllerMenuLayoutCallArguments.HouseNumber, out houseWorkSpace))
            {
                houseData.DicSupportedLanguages = houseWorkSpace.DicSupportedLanguages;
                houseData.HouseControllerTypeInfo = houseWorkSpace.HouseControllerTypeInfo;
                houseData.Menu = houseWorkSpace.Menu ?? GetMenu(prmGetControllerMenuLayoutCallArguments);
            }
            return houseData;
        }

        public static clsResponseCommandData GetCommandData(GetTableCallArguments prmGetTableCallArguments, bool prmIsSetPointCommand, int prmPageNumber,
            bool prmIsLoadPageFromCache, out clsResponseError prmOutErrorObj)
        {
            clsResponseCommandData responseCommandData = null;
            prmOutErrorObj = null;
            if (!prmIsLoadPageFromCache)
            {
                if (!isReady(out prmOutErrorObj))
                {
                    return null;
                }
                prmGetTableCallArguments.RequestID = Guid.NewGuid().ToString();
                responseCommandData = waitForEngine<clsResponseCommandData>(done =>
                {
                    prmGetTableCallArguments.ResponseCallBack = (result, house, room, menuID, requestID, dsData) =>
                    {
                        dsData = dsData ?? new DataSet();
                        clsRNBLAPI.AddResultToDataSet(dsData, result);
                        done(new clsResponseCommandData(house, menuID, requestID, dsData));
                    };
                    clsRNBLAPI.RNBLObj.GetTable(prmGetTableCallArguments);
                });
                if ((prmGetTableCallArguments.MenuID == clsRNBLAPI.C_MainTable || prmGetTableCallArguments.MenuID == clsRNBLAPI.C_FastMainTable) && clsRNBLAPI.MainScreenMDT != null)
                {
                    if (responseCommandData.dsData.Tables.Contains("MDT"))
                    {
                        responseCommandData.dsData.Tables.Remove("MDT");
                    }
                    responseCommandData.dsData.Tables.Add(clsRNBLAPI.MainScreenMDT.Copy());
                }
            }
            if (prmGetTableCallArguments.MenuID != clsRNBLAPI.C_MainTable && prmGetTableCallArguments.MenuID != clsRNBLAPI.C_FastMainTable && prmGetTableCallArguments.MenuID != clsRNBLAPI.C_MainTableForComparison)
            {
                if (!prmIsLoadPageFromCache)
                {
                    clsRNBLAPI.CommandHelpers.SaveCommandDataToCache(prmGetTableCallArguments.TokenID, prmGetTableCallArguments.MenuID, responseCommandData, clsRNBLAPI.TouchUser.UnitConverterSettings, prmIsSetPointCommand);
                }
                clsRNBLAPI.CommandHelpers.SetTableDataPagingIfRequired(prmGetTableCallArguments.TokenID, prmGetTableCallArguments.MenuID, prmPageNumber, ref responseCommandData);
            }
            return responseCommandData;
        }

        /// <summary>Writes the changed fields into the table last read for this page and sends it to the controller.</summary>
        public static clsResponseSaveData SaveCommandData(SaveCallArguments prmSaveCallArguments, Dictionary<string, clsSaveCommandDataGridChange> prmDicGridDataChanges, bool prmIsSetPoint, out clsResponseError prmOutErrorObj)
        {
            clsResponseSaveData responseSaveData = new clsResponseSaveData(false);
            if (!isReady(out prmOutErrorObj) || prmDicGridDataChanges == null || prmDicGridDataChanges.Count == 0)
            {
                return responseSaveData;
            }
            clsCommandDataCache cachedCommandData = clsRNBLAPI.CommandHelpers.GetCommandDataFromCache(prmSaveCallArguments.TokenID, prmSaveCallArguments.MenuID);
            if (cachedCommandData == null || cachedCommandData.CommandData == null || cachedCommandData.CommandData.dsData == null || !cachedCommandData.CommandData.dsData.Tables.Contains("Data"))
            {
                return responseSaveData;
            }
            DataTable dataTable = cachedCommandData.CommandData.dsData.Tables["Data"];
            clsMngIns_UnitConverterSettings controllerUnitSettings = clsRNBLAPI.CommandHelpers.GetControllerUnitSettingsByHouseNumber(prmSaveCallArguments.TargetHouseNumber);
            foreach (clsSaveCommandDataGridChange change in prmDicGridDataChanges.Values)
            {
                object value = change.FieldValue;
                double number;
                if (cachedCommandData.DicFieldsUnitTypes.ContainsKey(change.FieldName) && double.TryParse(Convert.ToString(value), out number))
                {
                    value = clsMngStat_UnitsConverter.ConvertUnitValue(number, cachedCommandData.DicFieldsUnitTypes[change.FieldName], eDataDirection.ToController, clsRNBLAPI.TouchUser.UnitConverterSettings, controllerUnitSettings);
                }
                if (prmIsSetPoint)
                {
                    DataRow row = dataTable.AsEnumerable().FirstOrDefault(r => r["key"].ToString() == change.FieldName);
                    if (row != null)
                    {
                        row["text"] = value;
                    }
                }
                else if (dataTable.Columns.Contains(change.FieldName) && dataTable.Rows.Count > change.RowNum)
                {
                    dataTable.Rows[change.RowNum][change.FieldName] = value;
                }
            }
            DataSet dsCleanedCommandData = new DataSet();
            dsCleanedCommandData.Tables.Add(dataTable.Copy());
            prmSaveCallArguments.DataToTransmit = dsCleanedCommandData;
            prmSaveCallArguments.RequestID = Guid.NewGuid().ToString();
            return waitForEngine<clsResponseSaveData>(done =>
            {
                prmSaveCallArguments.ResponseCallback = (result, house, room, menuID, requestID) =>
                    done(new clsResponseSaveData(house, menuID, requestID, result == eRNBLResult.API_SUCCESS ? eSaveCommndDataResult.Success : eSaveCommndDataResult.Failed, (int)result) { IsSucceed = result == eRNBLResult.API_SUCCESS });
                clsRNBLAPI.RNBLObj.Save(prmSaveCallArguments);
            });
        }

        /// <summary>The cell of a field in the table last read for this page: the setting's row in a set-point page, else the field's column.</summary>
        private static DataSet findField(string prmTokenID, int prmMenuID, string prmFieldName, out short prmRow, out short prmColumn)
        {
            prmRow = 0;
            prmColumn = -1;
            clsCommandDataCache cachedCommandData = clsRNBLAPI.CommandHelpers.GetCommandDataFromCache(prmTokenID, prmMenuID);
            if (cachedCommandData == null || cachedCommandData.CommandData == null || cachedCommandData.CommandData.dsData == null || !cachedCommandData.CommandData.dsData.Tables.Contains("Data"))
            {
                return null;
            }
            DataTable dataTable = cachedCommandData.CommandData.dsData.Tables["Data"];
            if (cachedCommandData.IsSettingCommand && dataTable.Columns.Contains("key") && dataTable.Columns.Contains("text"))
            {
                prmColumn = (short)dataTable.Columns.IndexOf("text");
                for (short i = 0; i < dataTable.Rows.Count; i++)
                {
                    if (dataTable.Rows[i]["key"].ToString() == prmFieldName)
                    {
                        prmRow = i;
                        break;
                    }
                }
            }
            else if (dataTable.Columns.Contains(prmFieldName))
            {
                prmColumn = (short)dataTable.Columns.IndexOf(prmFieldName);
            }
            return cachedCommandData.CommandData.dsData;
        }

        public static clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments prmGetMinMaxCallArguments, string prmFieldName)
        {
            clsResponseError errorObj;
            DataSet dsData = findField(prmGetMinMaxCallArguments.TokenID, prmGetMinMaxCallArguments.MenuID, prmFieldName, out prmGetMinMaxCallArguments.RowNumber, out prmGetMinMaxCallArguments.ColumnNumber);
            if (dsData == null || prmGetMinMaxCallArguments.ColumnNumber < 0 || !isReady(out errorObj))
            {
                return new clsNumricMinMaxValueObject();
            }
            prmGetMinMaxCallArguments.OriginTableData = dsData;
            return clsRNBLAPI.RNBLObj.GetMinMaxValue(prmGetMinMaxCallArguments, clsRNBLAPI.TouchUser.UnitConverterSettings);
        }

        public static clsResponseCommandData CheckValidition(CheckValidationCallArguments prmCheckValidationCallArguments, string prmFieldName)
        {
            clsResponseError errorObj;
            DataSet dsData = findField(prmCheckValidationCallArguments.TokenID, prmCheckValidationCallArguments.MenuID, prmFieldName, out prmCheckValidationCallArguments.RowNumber, out prmCheckValidationCallArguments.ColumnNumber);
            if (dsData == null || prmCheckValidationCallArguments.ColumnNumber < 0 || !isReady(out errorObj))
            {
                return null;
            }
            prmCheckValidationCallArguments.OriginTableData = dsData;
            clsCheckValidationResult checkValidationResult = clsRNBLAPI.RNBLObj.CheckValidition(prmCheckValidationCallArguments);
            if (checkValidationResult != null && checkValidationResult.CheckValidationChanges != null)
            {
                dsData.Tables.Remove("Data");
                checkValidationResult.CheckValidationChanges.TableName = "Data";
                dsData.Tables.Add(checkValidationResult.CheckValidationChanges);
            }
            return new clsResponseCommandData(prmCheckValidationCallArguments.TargetHouseNumber, prmCheckValidationCallArguments.MenuID, null, dsData);
        }

        /// <summary>The updates that fit this panel: the current version and its one controller's type.</summary>
        public static clsAvailableLorviNors GetAvailableLorviNors(bool prmIsGetCurrentDeviceInfo)
        {
            clsCurrentSystemVersion currentSystemVersion = clsMngStat_LorviNor.GetCurrentVersionInfo();
            List<clsControllerTypeInfo> lstControllerTypeInfo = clsRNBLAPI.CommandHelpers == null ? new List<clsControllerTypeInfo>()
                : clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces.Values.Select(h => h.HouseControllerTypeInfo).ToList();
            return clsMngIns_CommandHelpers.GetAvailableLorviNors(1, currentSystemVersion == null ? string.Empty : currentSystemVersion.FullVersion, lstControllerTypeInfo, 1);
        }
    }

    /// <summary>Touch mode's own settings: the panel's user (language, units) kept in the engine's working folder.</summary>
    public static class clsMngStat_TouchDB
    {
        public static void SaveTouchUser(clsFarmUser prmTouchUser)
        {
            Directory.CreateDirectory(clsMngStat_AppSettings.RNBLWorkingFolder);
            File.WriteAllText(Path.Combine(clsMngStat_AppSettings.RNBLWorkingFolder, "TouchUser.json"), clsHelperMngStat_Serialization.JsonSerializeNewton(prmTouchUser));
        }
    }
}

namespace DalraZo.WebSite.BL.ScheduledTasks
{
    /// <summary>Touch mode: asks the controller for its status and sends it to the panel's browsers.</summary>
    public class clstskUpdateControllerStatus : IExecutableTask
    {
        public string TaskName { get { return "Update Controller Status"; } }
        public int TimerIntervalInSeconds { get { return clsMngStat_AppSettings.UpdateControllerStatusIntervalInSeconds; } }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }

        public void Execute()
        {
            if (clsRNBLAPI.RNBLObj != null && clsRNBLAPI.ControllerStatus == eSystemStates.Ready)
            {
                clsRNBLAPI.RNBLObj.GetControllerStatus(new GetControllerStatusCallArguments(Guid.NewGuid().ToString(), null, clsRNBLAPI.SelectedHouseNumber, clsGlobals.ClientLanguageIndex,
                    (result, house, room, requestID, status) => Services.clsTouchControllerNotifications.OnControllerStatusChanged(new clsControllerStatusResponse(status, result))));
            }
        }
    }

    /// <summary>Touch mode: starts the engine again when it has shut down or lost the controller.</summary>
    public class clstskRNBLKeepAlive : IExecutableTask
    {
        public string TaskName { get { return "RNBL Keep Alive"; } }
        public int TimerIntervalInSeconds { get { return clsMngStat_AppSettings.RNBLKeepAliveIntervalInSec; } }
        public DateTime LastExecuteDT { get; set; }
        public bool IsExecuting { get; set; }

        public void Execute()
        {
            if (clsRNBLAPI.ControllerStatus == eSystemStates.Shutdown || clsRNBLAPI.ControllerStatus == eSystemStates.ScanTimeout)
            {
                clsSvc_RNBL.InitializeController(clsGlobals.DicRNBLAppSettings);
            }
        }
    }
}
