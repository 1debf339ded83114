/*
 * Writes a client-edited DataSet back to one room of a controller as HAL set commands. The
 * controller's ControllerMDTVersion selects, by prefix match, the menu list, metadata, name
 * dictionary, menu page elements and set-point-affected tables from _MetaDataService. The current
 * table is read from the controller cache when it reports as updated, and otherwise fetched with a
 * get command. Edited values are written into that table's rows and copied into a fresh table
 * built from metadata, which is then formatted and sent. After a successful send, the cache
 * entries for the table, and for any setting-control table it affects, are marked dirty.
 */
using System;
using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Interfaces;
using Element.Common.Models;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Std.Models;

namespace Element.RNBLNext.Services
{
    public partial class RnblService
    {
        /// <summary>
        /// The method returns false rather than throwing. Any exception, such as a menuId missing
        /// from the menu list or a lookup that matched no version prefix and came back null, is
        /// logged by the catch below.
        /// </summary>
        public async Task<bool> SendDataSet(string requestId, int houseNumber, int roomNumber,
            [PropertyAttributeConverter(TargetParameter = "menuId", TargetPropertyAttribute = "CommandName", SourceSelectorParameter = "menuId", SourceSelectorProperty = "Id", SourceParameter = "MenuListDictionary")]
            DataSet dataSet, int menuId, string tokenID)
        {
            try
            {
                var controller = _ControllerManager.GetController(houseNumber);
                var commandNameFromMenu =
                                _MetaDataService.ControllersMenuList.FirstOrDefault(
                                    cmi => controller.ControllerMDTVersion.StartsWith(cmi.Key)).Value;
                // menuId 0 always addresses the DashBoard table, and any other id must exist in
                // the controller's menu list.
                var cn = menuId == 0 ? "DashBoard" : commandNameFromMenu[menuId].CommandName;
                
                var controllersCache = _ControllerManager.GetController(houseNumber).Cache;

                var isUpdated = controllersCache[houseNumber][roomNumber].IsUpdated(cn);

                // A null get response yields a null orgTable, which later makes the method return
                // false before anything is sent.
                var orgTable  =  isUpdated ? controllersCache[houseNumber][roomNumber].GetOriginalTable(cn)
                                            : (await
                                                _HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), cn, houseNumber, roomNumber, tokenID, false))?.Table;
                var t = "";
                var setResp = new SetResponseEventArgs();

                // FirstOrDefault returns a default pair when no key is a prefix of the version, so
                // these lookups can be null and fail on first use.
                var metaDataTable =
                  _MetaDataService.MetaDataList.FirstOrDefault(
                      mkvp => controller.ControllerMDTVersion.StartsWith(mkvp.Key)).Value;

                var dict =
                    _MetaDataService.RnblToHalDictionaryList.FirstOrDefault(
                        di => controller.ControllerMDTVersion.StartsWith(di.Key)).Value;

                var menuMetaData =
                        _MetaDataService.ControllersMenuPageElements.FirstOrDefault(
                            mpe => controller.ControllerMDTVersion.StartsWith(mpe.Key))
                            .Value;

                var spat =
                    _MetaDataService.ControllersSetPointAffectedTablesDictionary.FirstOrDefault(
                        m => controller.ControllerMDTVersion.StartsWith(m.Key))
                        .Value;

               
                // Every data table is sent as its own set command under the same requestId and
                // addressed to table cn. The loop stops at the first failed send.
                foreach (var dataTable in dataSet)
                {
                    t = cn;
                    var tableType = CommonTableType.SettingControl;
                    // An unknown table aborts through the catch. A known table counts as Menu only
                    // when its menu page elements contain one named SettingControl. If there are
                    // no page elements for menuId, this is logged and the table is handled as
                    // SettingControl.
                    if (metaDataTable.ContainsKey(t))
                    {
                        if (menuMetaData.ContainsKey(menuId))
                        {
                            var pnelst = menuMetaData[menuId];
                            var mpe = pnelst.FirstOrDefault(m => m.AttributeName == "SettingControl");
                            tableType = mpe == null ? CommonTableType.SettingControl : CommonTableType.Menu;
                        }
                        else
                        {
                            _Logger.Error("cannot determine table type (SettingControl || Menu) for table " + t);
                        }
                    }
                    else
                    {
                        _Logger.Error("halTable " + t + " is not defined in MetaData");
                        throw new Exception("halTable " + t + " is not defined in MetaData");
                    }

                    var halTable = _MetaDataService.CreateTable(t, out _, controller.ControllerMDTVersion);
                    if (halTable == null)
                    {
                        return false;
                    }

                    // The metadata-built table is emptied so that only the rows chosen below are
                    // sent.
                    halTable.Clear();

                    if (orgTable == null)
                    {
                        return false;
                    }
                    for (var i = 0; i < dataTable.Rows.Count; i++)
                    {
                        string dataFromDataTable;
                        string name;
                        string halName;

                        // In SettingControl mode, every column of data row i is a field. The
                        // column name is mapped to its HAL name through dict, falling back to the
                        // name itself. The matching original row receives the value and Id i + 1,
                        // and columns with no matching row are skipped.
                        if (tableType == CommonTableType.SettingControl)
                        {
                            for (var column = 0; column < dataTable.NumColumns; column++)
                            {
                                dataFromDataTable = dataTable.Rows[i][column].ToString();

                                name = dataTable.Columns[column];
                                dict.TryGetValue(name, out halName);

                                var dat = halName != null ? orgTable.Rows.FirstOrDefault(x => x.Name == halName) : orgTable.Rows.FirstOrDefault(x => x.Name == name);

                                if (dat == null)
                                {
                                    continue;
                                }

                                HandleSpecialTables(ref dat, dataFromDataTable);

                                dat.Id = i + 1;
                            }
                        }
                        else
                        {
                            // In Menu mode, each data row is a name/value pair in columns 0 and 1.
                            // The matching original row is updated and added to halTable.
                            name = dataTable.Rows[i][0].ToString();
                            dataFromDataTable = dataTable.Rows[i][1].ToString();
                            dict.TryGetValue(name, out halName);

                            var searchedhhiItem = halName != null ? orgTable.Rows.FirstOrDefault(x => x.Name == halName) : orgTable.Rows.FirstOrDefault(x => x.Name == name);


                            if (searchedhhiItem == null)
                            {
                                continue;
                            }

                            HandleSpecialTables(ref searchedhhiItem, dataFromDataTable);
                            halTable.Add(searchedhhiItem);
                        }
                        
                        // After each SettingControl row, rows from a copy of the original table
                        // whose names are private keys are added. At i = 0 all of them are added,
                        // later only those with Id equal to i, so at i = 1 this keeps rows tagged
                        // Id 1 during data row 0.
                        if (tableType == CommonTableType.SettingControl)
                        {
                            var tempOrgTable = orgTable.Clone();
                            halTable.AddRange((tempOrgTable.Rows.Where(halData => _MetaDataService.IsPrivateKey(halData.Name, controller.ControllerMDTVersion)).Where(halData => i == 0 || halData.Id == i)));
                        }
                    }
                    
                    ClearAndFormatDisplayValues(ref halTable);

                    var setResult = await _HalService.SendSetCommandAsync(requestId, houseNumber, roomNumber, halTable, tokenID);
                    
                    setResp = setResult;
                    if (!setResp.Succeeded)
                    {
                        break;
                    }
                }

                // A socket error also marks the controller disconnected. Any failure returns false
                // without touching the cache.
                if (!setResp.Succeeded)
                {
                    if (setResp.GwResult == GwResult.SocketError)
                    {
                        SetControllerDisconnected(houseNumber);
                    }
                    return false;
                }

                // This marks the sent table dirty in the room cache, and then marks dirty the
                // setting-control table listed for it in spat, if there is one.
                controllersCache[houseNumber][roomNumber].SetDirty(t);


                spat.TryGetValue(t, out var settingControlName);
                if (settingControlName == null)
                {
                    return true;
                }

                controllersCache[houseNumber][roomNumber].SetDirty(settingControlName);

                return true;
            }
            catch (Exception ex)
            {
                _Logger.Error(ex.ToString());
                return false;
            }
        }        
    }
}
