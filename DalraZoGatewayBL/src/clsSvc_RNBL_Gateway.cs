/*
 * Acts as a static service layer between callers and four back ends: the controller library, the
 * local gateway database, a remote web server and a local LorviNor service. Controller calls first
 * check the house number against the shared house workspace dictionary. They then read or write a
 * per-token, per-menu command data cache and convert numeric values between user and controller
 * units. Simulation settings can replace live controller reads with JSON files, or record live
 * results into them. Web and LorviNor calls post JSON bodies through HttpWebRequest and
 * deserialize the reply. Save, min/max and validation calls work on what GetCommandData stored in
 * the cache, and LogManagerObj must be assigned before nearly any method runs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Velvono.Interfaces.Models;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.Helpers.Services;
using DalraZo.Helpers;
using System.IO;
using System.Linq;
using System.Net;
using DalraZo.Core.Enums;
using DalraZo.Helpers.Logger;
using DalraZo.Contract.Enums;
using System.Diagnostics;
using DalraZo.Helpers.Validation;
using DalraZo.Core.Collect;
using LorviNor.Contract;
using DalraZo.Helpers.MultiLnaguages;
using System.Net.NetworkInformation;

namespace DalraZo.GatewayBL
{
    /// <summary>
    /// Holds no instance state; every member is static, so the events and properties below are
    /// shared by all callers in the process.
    /// </summary>
    public static class clsSvc_RNBL_Gateway
    {

        #region Events

        /// <summary>
        /// Raised by SaveCommandData only after the controller library reports a successful save;
        /// handlers run synchronously before SaveCommandData returns.
        /// </summary>
        public delegate void SaveCommandDataEventHandler();
        public static event SaveCommandDataEventHandler OnSaveCommandData;

        /// <summary>
        /// Raised with the new value only when IsGatewayConnectedToTheInternet flips, by
        /// CheckGatewayInternetConnection or UpdateServerGatewayTimeGap, so repeated successes or
        /// repeated failures fire nothing.
        /// </summary>
        public delegate void WebConnectionStatusChangeEventHandler(bool prmIsConnected);
        public static event WebConnectionStatusChangeEventHandler OnWebConnectionStatusChange;

        /// <summary>
        /// Raised on every ActivateGateway call after the gateway info has been saved, whether or
        /// not the gateway was already activated before.
        /// </summary>
        public delegate void GatewayActivatedEventHandler();
        public static event GatewayActivatedEventHandler OnGatewayActivated;

        #endregion Events

		#region Properties

		/// <summary>
		/// Passed unchanged into the controller library by InitializeVelvonoNet, so it should be
		/// assigned before that call; a null value is passed through as is.
		/// </summary>
		public static Dictionary<string, string> DicRNBLAppSettings { get; set; }

		/// <summary>
		/// Dereferenced without a null check by most methods here, including inside catch blocks,
		/// so it must be set before any of them runs.
		/// </summary>
		public static clsMngIns_Log LogManagerObj { get; set; }
		/// <summary>
		/// Used by Login and SaveGatewayAccounts to turn message keys into text for the requested
		/// language.
		/// </summary>
		public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }

		/// <summary>
		/// Tells us if gateway is currently connected to the internet
		/// </summary>
		public static bool IsGatewayConnectedToTheInternet { get; set; } 

		#endregion Properties

		#region Velvono Library

		/// <summary>
		/// Hands the gateway name, serial port settings, house dictionary and every protocol and
		/// gateway folder from app settings to the controller library in one call. The dictionary
		/// maps house numbers to strings, and prmIsAllHousesRescan defaults to false.
		/// </summary>
		public static void InitializeVelvonoNet(string prmGatewayAliasName, int prmBaudrate, string prmComPort, eHouseType prmGatewayType,
			Dictionary<int, string> prmDicHouseNumbersToScan, bool prmIsAllHousesRescan = false)
		{
            clsRNBLAPI_Gateway.InitController
            (
                prmGatewayAliasName,
                prmComPort,
                clsMngStat_AppSettings.GlobalFolderAvailbleForWritingFiles,
                clsMngStat_AppSettings.RNBLWorkingFolder,
                clsMngStat_AppSettings.ProtocolInboxFolder,
                clsMngStat_AppSettings.ProtocolOutboxFolder,
                clsMngStat_AppSettings.ProtocolErrorFolder,
                clsMngStat_AppSettings.ProtocolCompleteFolder,
                clsMngStat_AppSettings.GatewayInboxFolder,
                clsMngStat_AppSettings.GatewayOutboxFolder,
                clsMngStat_AppSettings.GatewayErrorFolder,
                clsMngStat_AppSettings.GatewayCompleteFolder,
                prmBaudrate,
                prmDicHouseNumbersToScan,
                prmGatewayType,
                clsMngStat_AppSettings.IsOfflineCommunication,
                DicRNBLAppSettings,
                prmIsAllHousesRescan
            );
		} 

		/// <summary>
		/// Direct pass-through to the controller library; no house check or logging is done here.
		/// </summary>
		public static clsSiteControllersInfoResponse GetSiteControllersInfo(clsGetSiteControllersInfoParams prmGetSiteControllersInfoParams)
		{
			return clsRNBLAPI_Gateway.GetSiteControllersInfo(prmGetSiteControllersInfoParams);
		}

		/// <summary>
		/// Returns the menu tree for one house, taken from a JSON file in simulation mode and from
		/// the house workspace otherwise. The result is null when the chosen source has no menu.
		/// </summary>
		public static clsMenuItem GetMenu(GetControllerMenuLayoutCallArguments prmGetControllerMenuLayoutCallArguments)
		{
			// Built when either simulation flag is on. For example, house 3 gives SimulationsPath
			// followed by House3_Menu.txt. The two strings are joined directly, so SimulationsPath
			// needs its own trailing separator.
			string _simulationPath = null;
			if (clsMngStat_AppSettings.IsUsingSimulation || clsMngStat_AppSettings.IsWriteSimulationsFiles)
			{
				_simulationPath = clsMngStat_AppSettings.SimulationsPath + string.Format("House{0}_Menu.txt", prmGetControllerMenuLayoutCallArguments.HouseNumber);
			}

			clsMenuItem _menuItem = null;
			// Simulation mode: a missing file leaves the result null. A loaded menu is also stored
			// into the matching workspace, so GetHouseData returns the same menu.
			if (clsMngStat_AppSettings.IsUsingSimulation)
			{
				FileInfo _fileInfo = new FileInfo(_simulationPath);
				if (_fileInfo.Exists)
				{
					// Deserialized with the same Newtonsoft helper that writes the file when
					// recording in live mode.
					_menuItem = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsMenuItem>(File.ReadAllText(_fileInfo.FullName));
					if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetControllerMenuLayoutCallArguments.HouseNumber))
					{
						clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].Menu = _menuItem;
					}
				}
			}
			else
			{
				// Live mode: the menu held by the house workspace is returned. When recording is
				// on, it is also written as JSON to the same path that simulation mode reads.
				if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetControllerMenuLayoutCallArguments.HouseNumber))
				{
					_menuItem = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].Menu;

					if (clsMngStat_AppSettings.IsWriteSimulationsFiles)
					{
						string _menuItemJsonString = clsHelperMngStat_Serialization.JsonSerializeNewton(_menuItem);
						File.WriteAllText(_simulationPath, _menuItemJsonString);
					}
				}
			}

			return _menuItem;
		}

		/// <summary>
		/// Applies edited values to the cached Data table for this token and menu and converts
		/// numeric ones to controller units. It then sends a one-table DataSet to the controller
		/// library. Returns null for an unknown house, a controller that is not Ready, no changes,
		/// or a cache lacking the Data or MDT tables.
		/// </summary>
		public static clsResponseSaveData SaveCommandData(SaveCallArguments prmSaveCallArguments, Dictionary<string, clsSaveCommandDataGridChange> prmDicGridDataChanges, bool prmIsSetPoint, 
			bool prmIsSendToAll, List<int> prmLstHouseNumbers, clsMngIns_UnitConverterSettings prmUserUnitSettings, 
			out clsResponseError prmOutErrorObj, IGatewayRequest prmGatewayRequest)
		{
			clsResponseSaveData _responseSaveData = null;
			// Set only when the controller is not Ready, so callers must treat a null error object
			// as no error, not as success.
			prmOutErrorObj = null;

			// An unknown house is only logged; the method returns null without setting an error
			// object.
			if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces == null || !clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmSaveCallArguments.TargetHouseNumber))
			{
				LogManagerObj.AddExceptionMessageToLog(new Exception("Invalid house number"), "clsSvc_RNBL_Gateway.SaveCommandData()", eLogActionType.GATEWAY_GENERAL_EXCEPTION_MESSAGE, prmGatewayRequest);
				return _responseSaveData;
			}

			LogManagerObj.AddFullCommandDataMessageToLog("Start SaveCommandData", eLogActionType.GATEWAY_SAVE_COMMANDDATA_INITIAL_DATA, prmGatewayRequest);

			// The status is read only after this call returns. Any state other than Ready produces
			// error 201 below and no save.
			clsRNBLAPI_Gateway.WaitForControllerToBeReady();
			
			if (clsRNBLAPI_Gateway.ControllerStatus == eSystemStates.Ready)
			{
				// Sending to all houses with no edits is still allowed. An empty dictionary makes
				// every loop run zero times, and the cached table is sent as it is.
				if (prmIsSendToAll && prmDicGridDataChanges == null)
				{
					prmDicGridDataChanges = new Dictionary<string, clsSaveCommandDataGridChange>();
				}

				// With a null or empty dictionary and prmIsSendToAll false, nothing is sent and
				// the method returns null.
				if ((prmDicGridDataChanges != null && prmDicGridDataChanges.Count > 0) || prmIsSendToAll)
				{
					foreach (clsSaveCommandDataGridChange _dataChange in prmDicGridDataChanges.Values)
					{
						double _convertedValue;
						// Values holding a comma are parsed with the current culture and rewritten
						// from the number. For example, where the comma is the group separator,
						// 1,250 becomes 1250. Values that fail to parse keep their text.
						if (_dataChange.FieldValue.ToString().Contains(",") && double.TryParse(_dataChange.FieldValue.ToString(), out _convertedValue))
						{
							_dataChange.FieldValue = _convertedValue.ToString();
						}
					}

                    clsCommandDataCache _cachedCommandData = clsRNBLAPI_Gateway.CommandHelpers.GetCommandDataFromCache(prmSaveCallArguments.TokenID, prmSaveCallArguments.MenuID);
					// Both a Data and an MDT table must exist in the cached data set, but only
					// Data is edited and sent.
					if (_cachedCommandData.CommandData != null && _cachedCommandData.CommandData.dsData != null &&
						_cachedCommandData.CommandData.dsData.Tables.Contains("Data") && _cachedCommandData.CommandData.dsData.Tables.Contains("MDT"))
					{
						DataTable _dataTable = _cachedCommandData.CommandData.dsData.Tables["Data"];
						// Read once per save and paired with the user's settings for every field
						// that has a unit type.
						clsMngIns_UnitConverterSettings _controllerUnitSettings = clsRNBLAPI_Gateway.CommandHelpers.GetControllerUnitSettingsByHouseNumber(prmSaveCallArguments.TargetHouseNumber);

						// Set-point data is a key/text list. Each change looks for a row whose key
						// column equals its FieldName and writes into that row's text column;
						// changes without a matching row are skipped.
						if (prmIsSetPoint)
						{
							var _query = _dataTable.AsEnumerable();
							foreach (string key in prmDicGridDataChanges.Keys)
							{
								// FirstOrDefault takes the first matching row, so a duplicated key
								// updates only its first row.
								DataRow _selectedDataRow = _query.Where(row => row["key"].ToString() == prmDicGridDataChanges[key].FieldName).FirstOrDefault();
								if (_selectedDataRow != null)
								{
									// The raw value is written first and replaced by the converted
									// one only afterwards. A field without a unit type, or a
									// non-numeric value, keeps what the user entered.
									_selectedDataRow["text"] = prmDicGridDataChanges[key].FieldValue;

									if (_cachedCommandData.DicFieldsUnitTypes.ContainsKey(prmDicGridDataChanges[key].FieldName))
									{
										eUnitType _fieldUnitType = _cachedCommandData.DicFieldsUnitTypes[prmDicGridDataChanges[key].FieldName];

										double _convertedValue;
										if (double.TryParse(prmDicGridDataChanges[key].FieldValue.ToString(), out _convertedValue))
										{
											// eDataDirection.ToController selects conversion from
											// the user's unit settings to the controller's for
											// this field's unit type.
											_selectedDataRow["text"] = clsMngStat_UnitsConverter.ConvertUnitValue(_convertedValue, _fieldUnitType, eDataDirection.ToController,
												prmUserUnitSettings, _controllerUnitSettings);
										}
									}
								}
							}
						}
						else
						{
							foreach (string key in prmDicGridDataChanges.Keys)
							{
								// Grid data addresses cells directly: RowNum picks the row and
								// FieldName the column. A change is skipped when the column is
								// missing or RowNum is not below the row count, for example RowNum
								// 4 in a 4-row table.
								if (_dataTable.Columns.Contains(prmDicGridDataChanges[key].FieldName) && _dataTable.Rows.Count > prmDicGridDataChanges[key].RowNum)
								{
									_dataTable.Rows[prmDicGridDataChanges[key].RowNum][prmDicGridDataChanges[key].FieldName] = prmDicGridDataChanges[key].FieldValue;

									if (_cachedCommandData.DicFieldsUnitTypes.ContainsKey(prmDicGridDataChanges[key].FieldName))
									{
										eUnitType _fieldUnitType = _cachedCommandData.DicFieldsUnitTypes[prmDicGridDataChanges[key].FieldName];

										double _convertedValue;
										if (double.TryParse(prmDicGridDataChanges[key].FieldValue.ToString(), out _convertedValue))
										{
											// Same raw-then-converted order as the set-point
											// branch, applied to the addressed cell.
											_dataTable.Rows[prmDicGridDataChanges[key].RowNum][prmDicGridDataChanges[key].FieldName] = clsMngStat_UnitsConverter.ConvertUnitValue(_convertedValue, _fieldUnitType, eDataDirection.ToController,
												prmUserUnitSettings, _controllerUnitSettings);
										}
									}
								}
							}
						}

						// Only a copy of the edited Data table goes into the new DataSet, so MDT
						// and any other cached tables are left out of the transmitted data.
						DataSet _dsCleanedCommandData = new DataSet();
						_dsCleanedCommandData.Tables.Add(_dataTable.Copy());
						prmSaveCallArguments.DataToTransmit = _dsCleanedCommandData;

						// actual save 
						_responseSaveData = clsRNBLAPI_Gateway.SaveData(prmSaveCallArguments, prmIsSendToAll, prmLstHouseNumbers, prmGatewayRequest);
						// The event fires only for a successful save and only when it has
						// subscribers.
						if (_responseSaveData.IsSucceed && OnSaveCommandData != null)
						{
							OnSaveCommandData();
						}
					}
				}
			}
			else
			{
				// Error 201 with the localized busy text tells the caller that the controller was
				// not Ready after the wait.
				prmOutErrorObj = new clsResponseError();
				prmOutErrorObj.SetError(201, clsHelperMngStat_Enum.GetDescription(eErrorMessage.SYSTEM_BUSSY_TRY_AFTER_MOMENT_MSG));
			}

			LogManagerObj.AddFullCommandDataMessageToLog("End SaveCommandData", eLogActionType.GATEWAY_SAVE_COMMANDDATA_RETURN_DATA, prmGatewayRequest);

			return _responseSaveData;
		}

		/// <summary>
		/// Reads table data for one menu, either live from the controller or from a simulation
		/// file. It stores the data in the per-token cache and returns the requested page.
		/// prmIsLoadPageFromCache skips the read and only pages data already cached.
		/// </summary>
		public static clsResponseCommandData GetCommandData(GetTableCallArguments prmGetTableCallArguments, bool prmIsSetPointCommand, int prmPageNumber, 
			bool prmIsLoadPageFromCache, clsMngIns_UnitConverterSettings prmUserUnitSettings, out clsResponseError prmOutErrorObj, IGatewayRequest prmGatewayRequest)
		{
			clsResponseCommandData _responseCommandData = null;
			// Created before any check, so unlike SaveCommandData the error object is always
			// non-null on return.
			prmOutErrorObj = new clsResponseError();

			if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces == null || !clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetTableCallArguments.TargetHouseNumber))
			{
				LogManagerObj.AddExceptionMessageToLog(new Exception("Invalid house number"), "clsSvc_RNBL_Gateway.GetCommandData()", eLogActionType.GATEWAY_GENERAL_EXCEPTION_MESSAGE, prmGatewayRequest);
				return _responseCommandData;
			}

			LogManagerObj.AddFullCommandDataMessageToLog("Start GetCommandData", eLogActionType.GATEWAY_GET_COMMANDDATA_INIT_DATA, prmGatewayRequest);
			if (!prmIsLoadPageFromCache)
			{
				string _simulationPath = null;
				if (clsMngStat_AppSettings.IsUsingSimulation || clsMngStat_AppSettings.IsWriteSimulationsFiles)
				{
					// Keyed by menu, not by house. For example, MenuID 12 gives SimulationsPath
					// followed by 12_Data.txt, so two houses using the same menu ID share one
					// file.
					_simulationPath = clsMngStat_AppSettings.SimulationsPath + string.Format("{0}_Data.txt", prmGetTableCallArguments.MenuID);
				}

				if (!clsMngStat_AppSettings.IsUsingSimulation)
				{
					// Live path: a controller that is not Ready leaves the response null and sets
					// error 201.
					clsRNBLAPI_Gateway.WaitForControllerToBeReady();

					if (clsRNBLAPI_Gateway.ControllerStatus == eSystemStates.Ready)
					{
						_responseCommandData = clsRNBLAPI_Gateway.GetCommandData(prmGetTableCallArguments, prmGatewayRequest);
					}
					else
					{
						prmOutErrorObj.SetError(201, clsHelperMngStat_Enum.GetDescription(eErrorMessage.SYSTEM_BUSSY_TRY_AFTER_MOMENT_MSG));
					}
				}
				else
				{
					// Simulation path: a missing file leaves the response null without setting an
					// error.
					FileInfo _fileInfo = new FileInfo(_simulationPath);
					if (_fileInfo.Exists)
					{
						_responseCommandData = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsResponseCommandData>(File.ReadAllText(_fileInfo.FullName));
					}
				}

				// Recording runs after either path, so the file is rewritten with whatever was
				// obtained, even when the response is null.
				if (clsMngStat_AppSettings.IsWriteSimulationsFiles)
				{
					string _responseCommandDataJsonString = clsHelperMngStat_Serialization.JsonSerializeNewton(_responseCommandData);
					File.WriteAllText(_simulationPath, _responseCommandDataJsonString);
				}
			}

			// The three main-table menu IDs bypass caching and paging, and their data is returned
			// as read.
			if (prmGetTableCallArguments.MenuID != clsRNBLAPI.C_MainTable && prmGetTableCallArguments.MenuID != clsRNBLAPI.C_FastMainTable && prmGetTableCallArguments.MenuID != clsRNBLAPI.C_MainTableForComparison)
			{
				if (!prmIsLoadPageFromCache)
				{
					// Stores the response under this token and menu together with the user's unit
					// settings and set-point flag. SaveCommandData, GetMinMaxValue and
					// CheckValidition later read this cache entry.
					clsRNBLAPI_Gateway.CommandHelpers.SaveCommandDataToCache(prmGetTableCallArguments.TokenID, prmGetTableCallArguments.MenuID, _responseCommandData, prmUserUnitSettings, prmIsSetPointCommand);
				}

				// Receives the response by ref so it can replace it with a single page. When
				// loading from cache, the response enters as null and only this call can supply
				// it.
				clsRNBLAPI_Gateway.CommandHelpers.SetTableDataPagingIfRequired(prmGetTableCallArguments.TokenID, prmGetTableCallArguments.MenuID, prmPageNumber, ref _responseCommandData);
			}
			LogManagerObj.AddFullCommandDataMessageToLog("End GetCommandData", eLogActionType.GATEWAY_GET_COMMANDDATA_RESULT_DATA, prmGatewayRequest);

			return _responseCommandData;
		}

		/// <summary>
		/// Locates the cell for prmFieldName in the cached Data table and asks the controller
		/// library for its numeric limits. It then converts both limits into the user's units. An
		/// unknown house, missing cache or unknown field returns the new empty object created here.
		/// </summary>
		public static clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments prmGetMinMaxCallArguments, string prmFieldName, 
			clsMngIns_UnitConverterSettings prmUserUnitSettings, IGatewayRequest prmGatewayRequest)
		{
			clsNumricMinMaxValueObject _numricMinMaxValueObject = new clsNumricMinMaxValueObject();

			if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces == null || !clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetMinMaxCallArguments.HouseNumber))
			{
				LogManagerObj.AddExceptionMessageToLog(new Exception("Invalid house number"), "clsSvc_RNBL_Gateway.GetMinMaxValue()", eLogActionType.GATEWAY_GENERAL_EXCEPTION_MESSAGE, prmGatewayRequest);
				return _numricMinMaxValueObject;
			}

            clsCommandDataCache _cachedCommandData = clsRNBLAPI_Gateway.CommandHelpers.GetCommandDataFromCache(prmGetMinMaxCallArguments.TokenID, prmGetMinMaxCallArguments.MenuID);
			if (_cachedCommandData.CommandData != null && _cachedCommandData.CommandData.dsData != null && _cachedCommandData.CommandData.dsData.Tables.Contains("Data"))
			{
				LogManagerObj.AddFullCommandDataMessageToLog("Start GetMinMaxValue", eLogActionType.GATEWAY_GET_MINMAXVALUE_INIT_DATA, prmGatewayRequest);

				DataTable _dataTable = _cachedCommandData.CommandData.dsData.Tables["Data"];
				// -1 marks not found; the request below is sent only when a column was located.
				prmGetMinMaxCallArguments.ColumnNumber = -1;
				// Setting commands hold one row per field in key/text columns, so both a row index
				// and the text column index are set. Other tables store each field as its own
				// column, so only the column index is set.
				if (_cachedCommandData.IsSettingCommand)
				{
					if (_dataTable.Columns.Contains("key") && _dataTable.Columns.Contains("text"))
					{
						for (int i = 0; i < _dataTable.Rows.Count; i++)
						{
							if (_dataTable.Rows[i]["key"].ToString() == prmFieldName)
							{
								// Indexes are narrowed to short for the call arguments. For
								// example, a match in row 7 with text as the second column gives
								// RowNumber 7 and ColumnNumber 1.
								prmGetMinMaxCallArguments.ColumnNumber = (short)_dataTable.Columns.IndexOf("text");
								prmGetMinMaxCallArguments.RowNumber = (short)i;
								break;
							}
						}
					}
				}
				else if (_dataTable.Columns.Contains(prmFieldName))
				{
					prmGetMinMaxCallArguments.ColumnNumber = (short)_dataTable.Columns.IndexOf(prmFieldName);
				}

				if (prmGetMinMaxCallArguments.ColumnNumber > -1)
				{
					// The whole cached data set is attached as OriginTableData alongside the
					// located indexes.
					prmGetMinMaxCallArguments.OriginTableData = _cachedCommandData.CommandData.dsData;
					_numricMinMaxValueObject = clsRNBLAPI_Gateway.GetMinMaxValue(prmGetMinMaxCallArguments, prmGatewayRequest, prmUserUnitSettings);
					// Conversion is skipped when the library flags IsPreventUnitConversion or the
					// field has no unit type. Otherwise min and max go FromController, from the
					// controller's units into the user's.
					if (_numricMinMaxValueObject != null && !_numricMinMaxValueObject.IsPreventUnitConversion && _cachedCommandData.DicFieldsUnitTypes.ContainsKey(prmFieldName))
					{
						clsMngIns_UnitConverterSettings _controllerUnitSettings = clsRNBLAPI_Gateway.CommandHelpers.GetControllerUnitSettingsByHouseNumber(prmGetMinMaxCallArguments.HouseNumber);
						eUnitType _fieldUnitType = _cachedCommandData.DicFieldsUnitTypes[prmFieldName];
						_numricMinMaxValueObject.MinValue = clsMngStat_UnitsConverter.ConvertUnitValue(_numricMinMaxValueObject.MinValue, _fieldUnitType, eDataDirection.FromController, prmUserUnitSettings, _controllerUnitSettings);
						_numricMinMaxValueObject.MaxValue = clsMngStat_UnitsConverter.ConvertUnitValue(_numricMinMaxValueObject.MaxValue, _fieldUnitType, eDataDirection.FromController, prmUserUnitSettings, _controllerUnitSettings);
					}
				}

				LogManagerObj.AddFullCommandDataMessageToLog("End GetMinMaxValue", eLogActionType.GATEWAY_GET_MINMAXVALUE_RESULT_DATA, prmGatewayRequest);
			}

			return _numricMinMaxValueObject;
		}

		/// <summary>
		/// Converts the entered value to controller units and asks the controller library to
		/// validate it against the cached table. When there is a result, it swaps the cached Data
		/// table for the returned one. Returns a copy of the updated command data, or null when the
		/// house, cache, field or result is missing.
		/// </summary>
		public static clsResponseCommandData CheckValidition(CheckValidationCallArguments prmCheckValidationCallArguments, string prmFieldName, 
			clsMngIns_UnitConverterSettings prmUserUnitSettings, IGatewayRequest prmGatewayRequest)
		{
			clsResponseCommandData _responseCommandData = null;

			if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces == null || !clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmCheckValidationCallArguments.TargetHouseNumber))
			{
				LogManagerObj.AddExceptionMessageToLog(new Exception("Invalid house number"), "clsSvc_RNBL_Gateway.CheckValidition()", eLogActionType.GATEWAY_GENERAL_EXCEPTION_MESSAGE, prmGatewayRequest);
				return _responseCommandData;
			}

            clsCommandDataCache _cachedCommandData = clsRNBLAPI_Gateway.CommandHelpers.GetCommandDataFromCache(prmCheckValidationCallArguments.TokenID, prmCheckValidationCallArguments.MenuID);
			// Reset before the cache check, so a missing cache still leaves ColumnNumber at -1 on
			// the caller's arguments object.
			prmCheckValidationCallArguments.ColumnNumber = -1;
			if (_cachedCommandData.CommandData != null && _cachedCommandData.CommandData.dsData != null && _cachedCommandData.CommandData.dsData.Tables.Contains("Data"))
			{
				LogManagerObj.AddFullCommandDataMessageToLog("Start CheckValidition", eLogActionType.GATEWAY_CHECK_VALIDITION_INIT_DATA, prmGatewayRequest);

				DataTable _dataTable = _cachedCommandData.CommandData.dsData.Tables["Data"];
				if (_cachedCommandData.IsSettingCommand)
				{
					if (_dataTable.Columns.Contains("key") && _dataTable.Columns.Contains("text"))
					{
						for (int i = 0; i < _dataTable.Rows.Count; i++)
						{
							if (_dataTable.Rows[i]["key"].ToString() == prmFieldName)
							{
								// Same key/text lookup as GetMinMaxValue: the first row whose key
								// equals the field name supplies the row index.
								prmCheckValidationCallArguments.ColumnNumber = (short)_dataTable.Columns.IndexOf("text");
								prmCheckValidationCallArguments.RowNumber = (short)i;
								break;
							}
						}
					}
				}
				else if (_dataTable.Columns.Contains(prmFieldName))
				{
					prmCheckValidationCallArguments.ColumnNumber = (short)_dataTable.Columns.IndexOf(prmFieldName);
				}

				if (prmCheckValidationCallArguments.ColumnNumber > -1)
				{
					// for value conversion
					if (_cachedCommandData.DicFieldsUnitTypes.ContainsKey(prmFieldName))
					{
						eUnitType _fieldUnitType = _cachedCommandData.DicFieldsUnitTypes[prmFieldName];
						double _convertedValue;
						// A non-numeric value is sent unchanged. A numeric one replaces Value with
						// the controller-unit result, which also changes the caller's arguments
						// object.
						if (double.TryParse(prmCheckValidationCallArguments.Value.ToString(), out _convertedValue))
						{
							clsMngIns_UnitConverterSettings _controllerUnitSettings = clsRNBLAPI_Gateway.CommandHelpers.GetControllerUnitSettingsByHouseNumber(prmCheckValidationCallArguments.TargetHouseNumber);
							prmCheckValidationCallArguments.Value = clsMngStat_UnitsConverter.ConvertUnitValue(_convertedValue, _fieldUnitType, eDataDirection.ToController,
								prmUserUnitSettings, _controllerUnitSettings);
						}
					}

					// The full cached data set travels with the located indexes and the possibly
					// converted value.
					prmCheckValidationCallArguments.OriginTableData = _cachedCommandData.CommandData.dsData;

					clsCheckValidationResult _checkValidationResult = clsRNBLAPI_Gateway.CheckValidition(prmCheckValidationCallArguments, prmGatewayRequest);

					// No result, or no changes table, leaves the cached data untouched and the
					// method returns null.
					if (_checkValidationResult != null && _checkValidationResult.CheckValidationChanges != null)
					{
						// The returned table is renamed Data and replaces the old Data table in
						// the cached data set. Remove must come first, because a DataSet cannot
						// hold two tables with the same name.
						_cachedCommandData.CommandData.dsData.Tables.Remove("Data");
						_checkValidationResult.CheckValidationChanges.TableName = "Data";
						_cachedCommandData.CommandData.dsData.Tables.Add(_checkValidationResult.CheckValidationChanges);
						// The response is a copy built from the cached command data, with the
						// set-point flag taken from the cache entry.
						_responseCommandData = clsMngIns_CommandHelpers.CopyCommandDataObject(_cachedCommandData.CommandData);
						_responseCommandData.IsSetPointCommand = _cachedCommandData.IsSetPointCommand;
					}
				}

				LogManagerObj.AddFullCommandDataMessageToLog("End CheckValidition", eLogActionType.GATEWAY_CHECK_VALIDITION_RESULT_DATA, prmGatewayRequest);
			}

			return _responseCommandData;
		}

		/// <summary>
		/// Wraps the controller library's cancel call with start and end log entries, using the
		/// same log action types as CancelSendToAll.
		/// </summary>
		public static bool CancelHouseScan()
		{
			LogManagerObj.AddFullCommandDataMessageToLog("Start CancelHouseScan", eLogActionType.GATEWAY_CANCEL_SENDTO_ALL_INIT_DATA);
			var _result = clsRNBLAPI_Gateway.CancelHouseScan();
			LogManagerObj.AddFullCommandDataMessageToLog("End CancelHouseScan", eLogActionType.GATEWAY_CANCEL_SENDTO_ALL_RESULT_DATA);
			return _result;
		}

		/// <summary>
		/// Logs with a null request and the house number from the arguments before and after the
		/// library call.
		/// </summary>
		public static void CancelSendToAll(CancelSendToAllCallArguments prmCancelSendToAllCallArguments, IGatewayRequest prmGatewayRequest)
		{
			LogManagerObj.AddFullCommandDataMessageToLog("Start CancelSendToAll", eLogActionType.GATEWAY_CANCEL_SENDTO_ALL_INIT_DATA, null, prmCancelSendToAllCallArguments.HouseNumber);
			clsRNBLAPI_Gateway.CancelSendToAll(prmCancelSendToAllCallArguments, prmGatewayRequest);
			LogManagerObj.AddFullCommandDataMessageToLog("End CancelSendToAll", eLogActionType.GATEWAY_CANCEL_SENDTO_ALL_RESULT_DATA, null, prmCancelSendToAllCallArguments.HouseNumber);
		}

		/// <summary>
		/// Logged with the validation action types and the target house number; the library
		/// response is returned as is.
		/// </summary>
		public static clsControllerStatusResponse GetControllerStatus(GetControllerStatusCallArguments prmGetControllerStatusCallArguments)
		{
			LogManagerObj.AddFullCommandDataMessageToLog("Start GetControllerStatus", eLogActionType.GATEWAY_CHECK_VALIDITION_INIT_DATA, null, prmGetControllerStatusCallArguments.TargetHouseNumber);

			clsControllerStatusResponse _controllerStatusResponse = null;
			_controllerStatusResponse = clsRNBLAPI_Gateway.GetControllerStatus(prmGetControllerStatusCallArguments);

			LogManagerObj.AddFullCommandDataMessageToLog("End GetControllerStatus", eLogActionType.GATEWAY_CHECK_VALIDITION_RESULT_DATA, null, prmGetControllerStatusCallArguments.TargetHouseNumber);

			return _controllerStatusResponse;
		}

		/// <summary>
		/// Forwards the confirmation to the controller library, wrapped in two pairs of log
		/// entries. The returned flag is the initial false.
		/// </summary>
		public static bool ConfirmTempReminder(int prmHouseNumber)
		{
			bool _result = false;

			LogManagerObj.AddFullCommandDataMessageToLog("Start ConfirmTempReminder", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_INIT_DATA, null, prmHouseNumber);

			LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before ConfirmTempReminder", eLogActionType.GATEWAY_RNBL_SERVICE_BEFORE_CALL, null, prmHouseNumber);
			clsRNBLAPI_Gateway.ConfirmTempReminder(prmHouseNumber);
			LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After ConfirmTempReminder", eLogActionType.GATEWAY_RNBL_SERVICE_AFTER_CALL, null, prmHouseNumber);

			LogManagerObj.AddFullCommandDataMessageToLog("End ConfirmTempReminder", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_RESULT_DATA, null, prmHouseNumber);

			return _result;
		}

		/// <summary>
		/// Same sequence as ConfirmTempReminder, with warning action types; the returned flag is
		/// the initial false.
		/// </summary>
		public static bool ConfirmWarning(int prmHouseNumber)
		{
			bool _result = false;

			LogManagerObj.AddFullCommandDataMessageToLog("Start ConfirmWarning", eLogActionType.GATEWAY_CONFIRM_WARNING_INIT_DATA, null, prmHouseNumber);

			LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before ConfirmWarning", eLogActionType.GATEWAY_RNBL_SERVICE_BEFORE_CALL, null, prmHouseNumber);
			clsRNBLAPI_Gateway.ConfirmWarning(prmHouseNumber);
			LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After ConfirmWarning", eLogActionType.GATEWAY_RNBL_SERVICE_AFTER_CALL, null, prmHouseNumber);

			LogManagerObj.AddFullCommandDataMessageToLog("End ConfirmWarning", eLogActionType.GATEWAY_CONFIRM_WARNING_RESULT_DATA, null, prmHouseNumber);

			return _result;
		}

        #endregion Velvono Library

        #region Farm Managment

        /// <summary>
        /// Checks the credentials against the gateway database. On success it attaches an empty
        /// connection token, stores a newly chosen supported language on the user and starts the
        /// user session. Any failure returns a result carrying the localized invalid user name or
        /// password message.
        /// </summary>
        public static clsCheckLoginResult Login(string prmUsername, string prmPassword, string prmLanguageName)
		{
            clsCheckLoginResult _checkLoginResult = clsMngStat_GatewayDB.CheckLogin(prmUsername, prmPassword);
			if (_checkLoginResult != null && _checkLoginResult.FarmUser != null)
			{
				_checkLoginResult.FarmConnectionInfo = new clsFarmConnection()
				{
					ConnectionToken = string.Empty,
				};

				// The language is saved only when it is in the supported list and differs from the
				// stored one. An unknown language name therefore leaves the user's setting
				// untouched and causes no database write.
				if (clsLanguage.SupportedLanguages.Contains(prmLanguageName) && _checkLoginResult.FarmUser.Language != prmLanguageName)
				{
					_checkLoginResult.FarmUser.Language = prmLanguageName;
					clsMngStat_GatewayDB.SaveFarmUser(_checkLoginResult.FarmUser);
				}

                clsFarmUser.SetUserSession(_checkLoginResult.FarmUser);
			}
			else
			{
				// A null database result becomes InvalidInput. A non-null result without a user
				// keeps its own result code and only receives the message.
				if (_checkLoginResult == null)
				{
					_checkLoginResult = new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.InvalidInput };
				}
				_checkLoginResult.ResultMessage = MultiLanguageManagerObj.GetValue(prmLanguageName, "AP_Login_Message_Invalid_UserName_Password");
			}

			return _checkLoginResult;
		}

        #endregion Farm Managment

        #region Web

        /// <summary>
        /// Posts the gateway info, replacement code, activation token and account IDs as named JSON
        /// members to the web server's RegisterGatewayToWeb method. With no web server URL it
        /// returns an empty response object. Network and parse errors are not caught here and reach
        /// the caller.
        /// </summary>
        public static clsHelper_ServiceSaveReponse RegisterGatewayToWeb(clsGatewayInfo prmGatewayInfo, string prmGatewayCodeToRepalce, string prmActivationUserToken, List<int> prmLstAccountIDs)
		{
			clsHelper_ServiceSaveReponse _clsResponseData = new clsHelper_ServiceSaveReponse();

			if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
			{
				HttpWebRequest _httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/RegisterGatewayToWeb"));
				_httpWebRequest.ContentType = "text/json";
				_httpWebRequest.Method = "POST";

				// Dictionary keys become the member names of the JSON request body.
				Dictionary<string, object> _dicParams = new Dictionary<string, object>();
				_dicParams.Add("prmGatewayInfo", prmGatewayInfo);
				_dicParams.Add("prmGatewayCodeToRepalce", prmGatewayCodeToRepalce);
				_dicParams.Add("prmActivationUserToken", prmActivationUserToken);
				_dicParams.Add("prmLstAccountIDs", prmLstAccountIDs);

				using (StreamWriter _streamWriter = new StreamWriter(_httpWebRequest.GetRequestStream()))
				{
					string _requestParamsJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(_dicParams);
					_streamWriter.Write(_requestParamsJsonString);
					_streamWriter.Flush();
					_streamWriter.Close();
				}

				// GetResponse throws a WebException for HTTP error status codes, so a failed call
				// never reaches the deserialize step.
				HttpWebResponse _httpResponse = (HttpWebResponse)_httpWebRequest.GetResponse();
				using (StreamReader streamReader = new StreamReader(_httpResponse.GetResponseStream()))
				{
					var result = streamReader.ReadToEnd();
					_clsResponseData = Newtonsoft.Json.JsonConvert.DeserializeObject<clsHelper_ServiceSaveReponse>(result);
				}
			}
			return _clsResponseData;
		}

		/// <summary>
		/// Fetches the accounts linked to a registered gateway ID. Returns an empty list when no
		/// web server URL is set; request errors reach the caller.
		/// </summary>
		public static List<DalraZo.Core.VelvonoUsers.ServiceContract.tb_Accounts> GetGatewayAccounts(int prmGatewayID, string prmActivationUserToken)
		{
			List<DalraZo.Core.VelvonoUsers.ServiceContract.tb_Accounts> _lstAccounts = new List<DalraZo.Core.VelvonoUsers.ServiceContract.tb_Accounts>();
			if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
			{
				HttpWebRequest _httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetGatewayAccounts"));
				_httpWebRequest.ContentType = "text/json";
				_httpWebRequest.Method = "POST";

				Dictionary<string, object> _dicParams = new Dictionary<string, object>();
				_dicParams.Add("prmGatewayID", prmGatewayID);
				_dicParams.Add("prmActivationUserToken", prmActivationUserToken);

				using (StreamWriter _streamWriter = new StreamWriter(_httpWebRequest.GetRequestStream()))
				{
					string _requestParamsJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(_dicParams);
					_streamWriter.Write(_requestParamsJsonString);
					_streamWriter.Flush();
					_streamWriter.Close();
				}

				HttpWebResponse _httpResponse = (HttpWebResponse)_httpWebRequest.GetResponse();
				using (StreamReader streamReader = new StreamReader(_httpResponse.GetResponseStream()))
				{
					var result = streamReader.ReadToEnd();
					_lstAccounts = Newtonsoft.Json.JsonConvert.DeserializeObject<List<DalraZo.Core.VelvonoUsers.ServiceContract.tb_Accounts>>(result);
				}
			}
			return _lstAccounts;
		}
		
		/// <summary>
		/// Posts to GetServerDate only as a reachability probe; the reply body is read but not
		/// used. Returns false without touching the connection flag when web access is off or no
		/// URL is set.
		/// </summary>
		public static bool CheckGatewayInternetConnection()
		{
			bool _isConnected = false;

			try
			{
				if (clsMngStat_AppSettings.IsConnectToWeb && !string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
				{
                    LogManagerObj.AddFullRequestInfoMessageToLog("Gateway -> CheckGatewayInternetConnection -> Start ", eLogActionType.SERVER_GATEWAY_TIME_GAP_START_RESPONSE);

					HttpWebRequest _httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetServerDate"));
					_httpWebRequest.ContentType = "text/json";
					_httpWebRequest.Method = "POST";

					// An empty dictionary serializes to {}, so the probe sends an empty JSON
					// object as its body.
					Dictionary<string, string> _dicParams = new Dictionary<string, string>();

					using (StreamWriter _streamWriter = new StreamWriter(_httpWebRequest.GetRequestStream()))
					{
						string _requestParamsJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(_dicParams);
						_streamWriter.Write(_requestParamsJsonString);
						_streamWriter.Flush();
						_streamWriter.Close();
					}

					HttpWebResponse _httpResponse = (HttpWebResponse)_httpWebRequest.GetResponse();
					using (StreamReader _streamReader = new StreamReader(_httpResponse.GetResponseStream()))
					{
						var result = _streamReader.ReadToEnd();

						// The flag and the event change only on a transition from disconnected to
						// connected.
						if (!IsGatewayConnectedToTheInternet)
						{
							IsGatewayConnectedToTheInternet = true;
							if (OnWebConnectionStatusChange != null)
							{
								OnWebConnectionStatusChange(IsGatewayConnectedToTheInternet);
							}
						}

						_isConnected = true;
					}

					LogManagerObj.AddFullRequestInfoMessageToLog("Gateway -> CheckGatewayInternetConnection -> End ", eLogActionType.SERVER_GATEWAY_TIME_GAP_END_RESPONSE);
				}
			}
			catch (Exception ex)
			{
				// Any exception counts as a disconnection; the event fires only if the gateway had
				// been marked connected.
				if (IsGatewayConnectedToTheInternet)
				{
					IsGatewayConnectedToTheInternet = false;
					if (OnWebConnectionStatusChange != null)
					{
						OnWebConnectionStatusChange(IsGatewayConnectedToTheInternet);
					}
				}
				LogManagerObj.AddExceptionMessageToLog(ex, "Gateway -> CheckGatewayInternetConnection -> Exception ", eLogActionType.EXCEPTION_MESSAGE);
			}

			return _isConnected;
		}

		/// <summary>
		/// Posts the given status to the server and returns the server's version from the service
		/// response wrapper. With a missing URL or any exception, the caller's own object comes
		/// back unchanged.
		/// </summary>
		public static clsCommunicationStatus GetGatewayCommunicationStatus(clsCommunicationStatus prmGatewayCommStatusRequest)
		{
			clsCommunicationStatus _gatewayComunicationStatus = prmGatewayCommStatusRequest;

			if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
			{
				try
				{
					HttpWebRequest _httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetGatewayCommunicationStatus"));
					_httpWebRequest.ContentType = "text/json";
					_httpWebRequest.Method = "POST";

					Dictionary<string, object> _dicParams = new Dictionary<string, object>();
					_dicParams.Add("prmGatewayCommStatusRequest", prmGatewayCommStatusRequest);

					using (StreamWriter _streamWriter = new StreamWriter(_httpWebRequest.GetRequestStream()))
					{
						string _requestParamsJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(_dicParams);
						_streamWriter.Write(_requestParamsJsonString);
						_streamWriter.Flush();
						_streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)_httpWebRequest.GetResponse();
					using (StreamReader _streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = _streamReader.ReadToEnd();
						// Only reponseObj of the service response wrapper is kept as the result.
						_gatewayComunicationStatus = Newtonsoft.Json.JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsCommunicationStatus>>(result).reponseObj;
					}
				}
				catch (Exception ex)
				{
					LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway.GetGatewayCommunicationStatus");
				}
			}

			return _gatewayComunicationStatus;
		}

		/// <summary>
		/// Calls GetServerDate to measure round-trip latency and the server clock offset, and
		/// stores both in the shared time gap object. It updates the connection flag the same way
		/// as CheckGatewayInternetConnection.
		/// </summary>
		public static bool UpdateServerGatewayTimeGap(clsMngIns_WebServerRequests_Gateway prmGatewayManager)
		{
			bool _isConnected = false;

			try
			{
				if (clsMngStat_AppSettings.IsConnectToWeb && !string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
				{
                    LogManagerObj.AddFullRequestInfoMessageToLog("Gateway -> UpdateServerGatewayTimeGap -> Start ", eLogActionType.SERVER_GATEWAY_TIME_GAP_START_RESPONSE);

					HttpWebRequest _httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetServerDate"));
					_httpWebRequest.ContentType = "text/json";
					_httpWebRequest.Method = "POST";

					Dictionary<string, string> _dicParams = new Dictionary<string, string>();

					using (StreamWriter _streamWriter = new StreamWriter(_httpWebRequest.GetRequestStream()))
					{
						string _requestParamsJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(_dicParams);
						_streamWriter.Write(_requestParamsJsonString);
						_streamWriter.Flush();
						_streamWriter.Close();
					}

					// Only GetResponse is timed, after the body has been written, so the stopwatch
					// covers the wait for the reply. The wall clock is read just before the
					// stopwatch starts.
					Stopwatch _stopwatch = new Stopwatch();
					DateTime _dateTimeBeforeRequest = DateTime.Now;
					_stopwatch.Start();
					HttpWebResponse _httpResponse = (HttpWebResponse)_httpWebRequest.GetResponse();
					_stopwatch.Stop();
					using (StreamReader _streamReader = new StreamReader(_httpResponse.GetResponseStream()))
					{
						var result = _streamReader.ReadToEnd();
						long _serverDateTimeTicks = 0;
                        // The reply must parse as a tick count. Otherwise the stored gap is left
                        // as it was, but the gateway is still marked connected.
                        if (Int64.TryParse(result, out _serverDateTimeTicks))
                        {
                            var _serverDateTime = new DateTime(_serverDateTimeTicks);
                            // Places the server's timestamp at the midpoint of the round trip. For
                            // example, a request at T taking 200 ms, with server time T plus 1100
                            // ms, gives 1100 minus 100, a gap of 1000 ms and a latency of 200 ms.
                            clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj.ServerGatewayTimeGapInMs = (_serverDateTime - _dateTimeBeforeRequest.AddMilliseconds(_stopwatch.Elapsed.TotalMilliseconds / 2.0)).TotalMilliseconds;
                            clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj.ServerGatewayNetworkLatencyInMs = _stopwatch.Elapsed.TotalMilliseconds;

                            // Logging the gap needs the manager's user settings for the gateway
                            // name and alias. Without a manager nothing is logged, but the values
                            // are still stored.
                            if (prmGatewayManager != null && prmGatewayManager.GatewayData != null)
                            {
                                LogManagerObj.AddServerGatewayTimeGapMessageToLog(clsMngIns_WebServerRequests_Gateway.ServerGatewayTimeGapDataObj, prmGatewayManager.GatewayData.GatewayData_UserSettings.GatewayName, prmGatewayManager.GatewayData.GatewayData_UserSettings.GatewayAliasName);
                            }
                        }

						if (!IsGatewayConnectedToTheInternet)
						{
							IsGatewayConnectedToTheInternet = true;
							if (OnWebConnectionStatusChange != null)
							{
								OnWebConnectionStatusChange(IsGatewayConnectedToTheInternet);
							}
						}

						_isConnected = true;
					}

					LogManagerObj.AddFullRequestInfoMessageToLog("Gateway -> UpdateServerGatewayTimeGap -> End ", eLogActionType.SERVER_GATEWAY_TIME_GAP_END_RESPONSE);
				}
			}
			catch (Exception ex)
			{
				// The inner try keeps a throwing event handler or log call from escaping the
				// method; that second failure is logged instead.
				try
				{
					if (IsGatewayConnectedToTheInternet)
					{
						IsGatewayConnectedToTheInternet = false;
						if (OnWebConnectionStatusChange != null)
						{
							OnWebConnectionStatusChange(IsGatewayConnectedToTheInternet);
						}
					}
					LogManagerObj.AddExceptionMessageToLog(ex, "Gateway -> UpdateServerGatewayTimeGap -> Exception ", eLogActionType.EXCEPTION_MESSAGE);
				}
				catch (Exception ex2)
				{
					LogManagerObj.AddExceptionMessageToLog(ex2, "Gateway -> UpdateServerGatewayTimeGap -> Exception 2", eLogActionType.EXCEPTION_MESSAGE);
				}
			}

			return _isConnected;
		}

		/// <summary>
		/// Copies the supported languages, controller type info and menu of one house from its
		/// workspace. An unknown house gives a new object with those members unset.
		/// </summary>
		public static clsHouseData GetHouseData(GetControllerMenuLayoutCallArguments prmGetControllerMenuLayoutCallArguments, IGatewayRequest prmGatewayRequest)
		{
			clsHouseData _houseData = new clsHouseData();
			if (clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetControllerMenuLayoutCallArguments.HouseNumber))
			{
				_houseData.DicSupportedLanguages = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].DicSupportedLanguages;
				_houseData.HouseControllerTypeInfo = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].HouseControllerTypeInfo;
				_houseData.Menu = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].Menu;
			}

			return _houseData;
		}

		/// <summary>
		/// Marks the gateway info activated, copies it into the stored user settings, saves
		/// settings and gateway, and raises OnGatewayActivated. On the first activation it also
		/// auto-logs in and starts that session; otherwise it returns Ok with no user.
		/// </summary>
		public static clsCheckLoginResult ActivateGateway(clsGatewayInfo prmGatewayInfo)
		{
			clsCheckLoginResult _checkLoginResult = new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.Ok };
			bool _isGatewayActivated = false;
			string _existingGatewayAliasName = null;

			// The old alias is captured before the settings are overwritten, so an alias change
			// can be reported to the alarm system after saving.
			if (clsMngStat_AppSettings.IsAlarmSystemEnabled && clsMngStat_GatewayDB.GatewayData != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings != null)
			{
				_existingGatewayAliasName = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayAliasName;
			}

			prmGatewayInfo.IsActivated = true;
			// True only when the database did not consider the gateway activated before this call;
			// it decides the auto-login at the end.
			if (!clsMngStat_GatewayDB.IsGatewayActivated)
			{
				_isGatewayActivated = true;
			}

			// Settings are written to file before the gateway record is saved, and both happen
			// before the event is raised.
			prmGatewayInfo.UpdateUserSettings(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings);
			clsMngStat_GatewayDB.SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_UserSettings);
			clsMngStat_GatewayDB.SaveGateway(prmGatewayInfo);

			if (OnGatewayActivated != null)
			{
				OnGatewayActivated();
			}

			if (clsMngStat_AppSettings.IsAlarmSystemEnabled && _existingGatewayAliasName != prmGatewayInfo.GatewayAliasName)
			{
				// The encrypted property update payload is built and passed to the alarm system
				// notifier only when the alias differs from the captured one.
				string _dataToEncrypt = Communicator.clsMngStat_Communicator.GetDataEncryptedForComm(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.PropertyUpdate, null);

				Communicator.clsMngStat_Communicator.SetAlarmSystemNotification(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.PropertyUpdateNotification, _dataToEncrypt);
			}

			if (_isGatewayActivated)
			{
				_checkLoginResult = clsMngStat_GatewayDB.AutoLogin();
				clsFarmUser.SetUserSession(_checkLoginResult.FarmUser);
			}

			return _checkLoginResult;
		}

		/// <summary>
		/// When an activation token and at least one account ID are given, it switches the web
		/// server URL to the gateway's region if needed, registers the gateway and stores its
		/// accounts. Without them, registration is skipped, the gateway is saved and Ok is
		/// returned. A rejected registration returns InvalidInput with the first validation message
		/// localized.
		/// </summary>
		public static clsCheckLoginResult SaveGatewayAccounts(clsGatewayInfo prmGatewayInfo, string prmActivationUserToken, List<int> prmLstAccountIDs, string prmGatewayCodeToRepalce, string prmLanguageName)
		{
			clsCheckLoginResult _checkLoginResult = new clsCheckLoginResult() { ResultCode = eCheckLoginResultCode.InvalidInput };
			clsValidationNotification _clsValidationNotification = null;

			if (!string.IsNullOrWhiteSpace(prmActivationUserToken) && prmLstAccountIDs != null && prmLstAccountIDs.Count > 0) // User enterd in activation screen and selectd accounts that should be added
			{
				if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl) && Uri.IsWellFormedUriString(prmGatewayInfo.RegionUrl, UriKind.RelativeOrAbsolute))
				{
					// Compared case-insensitively, so two spellings of the same URL that differ
					// only in case cause no switch; WebServerURL must be non-null at this point.
					if (clsMngStat_AppSettings.WebServerURL.ToLower() != prmGatewayInfo.RegionUrl.ToLower())
					{
						clsMngStat_AppSettings.WebServerURL = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(prmGatewayInfo.RegionUrl);
					}
				}

				// A gateway info without its own web server URL takes the one derived from the
				// region URL.
				if (string.IsNullOrWhiteSpace(prmGatewayInfo.WebServerUrl))
				{
					prmGatewayInfo.WebServerUrl = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(prmGatewayInfo.RegionUrl);
				}

				clsHelper_ServiceSaveReponse _clsResponseData = RegisterGatewayToWeb(prmGatewayInfo, prmGatewayCodeToRepalce, prmActivationUserToken, prmLstAccountIDs);

				if (_clsResponseData.isValid)
				{
					// On success the connection type is forced to Wired, and only it and the web
					// server URL are copied into the stored user settings.
					if (prmGatewayInfo.GatewayInternetConnection != eGateway_InternetConnection.Wired)
					{
						prmGatewayInfo.GatewayInternetConnection = eGateway_InternetConnection.Wired;
					}

					// We do not want to update gatewayinfo object due to communication problements
					clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayInternetConnection = prmGatewayInfo.GatewayInternetConnection;
					clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.WebServerUrl = prmGatewayInfo.WebServerUrl;

					// The account list is fetched with the ID the server returned for the
					// registered gateway, then saved locally.
					clsMngStat_GatewayDB.SaveGatewayAccounts(GetGatewayAccounts(_clsResponseData.objID, prmActivationUserToken));
				}
				else
				{
					// Only the first validation notification is used, so the list must hold at
					// least one entry whenever isValid is false.
					_clsValidationNotification = _clsResponseData.lstValidationNotifications[0];
				}
			}

			if (_clsValidationNotification != null)
			{
				// This key's text is a format string filled with the notification message and the
				// gateway alias; any other key's text is used as is.
				if (_clsValidationNotification.FieldName == "AP_Activation_Friendly_Farm_Name_Occupied")
				{
					_checkLoginResult.ResultMessage = string.Format(MultiLanguageManagerObj.GetValue(prmLanguageName, _clsValidationNotification.FieldName), _clsValidationNotification.Message, prmGatewayInfo.GatewayAliasName);
				}
				else
				{
					_checkLoginResult.ResultMessage = MultiLanguageManagerObj.GetValue(prmLanguageName, _clsValidationNotification.FieldName);
				}
			}
			else
			{
				// Reached both on successful registration and when registration was skipped; the
				// result code becomes Ok in both cases.
				clsMngStat_GatewayDB.SaveGateway(prmGatewayInfo);
				_checkLoginResult.ResultCode = eCheckLoginResultCode.Ok;
			}

			return _checkLoginResult;
		}

		/// <summary>
		/// Delegates to the controller library; ResetCommbox calls it after a full database reset.
		/// </summary>
		public static void RestartComputer()
		{
			clsRNBLAPI.RestartComputer();
		}

		/// <summary>
		/// Matches ProcessName exactly, which excludes the file extension, and logs then kills each
		/// matching process; the matches are collected into a list before the loop.
		/// </summary>
		public static void KillProcess(string prmProcessName)
		{
			foreach (Process _process in Process.GetProcesses().Where(ps => ps.ProcessName == prmProcessName).ToList())
			{
				string _message = string.Format("clsSvc_RNBL.KillProcess() -> before kill process '{0}'", prmProcessName);
				LogManagerObj.AddInfoMessageToLog(_message);
				_process.Kill();
			}
		}

		/// <summary>
		/// prmIsResetOnlyUsers true clears only the commbox users; false resets the whole commbox
		/// database and then restarts the computer.
		/// </summary>
		public static void ResetCommbox(bool prmIsResetOnlyUsers)
		{
			if(prmIsResetOnlyUsers)
			{
				LogManagerObj.AddInfoMessageToLog("clsSvc_RNBL_Gateway.ResetCommbox() -> before call ResetCommboxUsers");
				clsMngStat_GatewayDB.ResetCommboxUsers();
			}
			else
			{
				LogManagerObj.AddInfoMessageToLog("clsSvc_RNBL_Gateway.ResetCommbox() -> before call ResetCommbox");
				clsMngStat_GatewayDB.ResetCommboxDatabase();
				RestartComputer();
			}
		}


        #endregion Web

        #region LorviNor

        /// <summary>
        /// Builds the list of available LorviNor updates from the gateway's installed version and
        /// each house's controller type, then stores it in runtime data. It can also attach current
        /// device info. Any exception makes it return null.
        /// </summary>
        public static clsAvailableLorviNors GetAvailableLorviNors(bool prmIsGetCurrentDeviceInfo)
        {
			clsAvailableLorviNors _availableLorviNors = null;

			try
			{
				_availableLorviNors = new clsAvailableLorviNors();

				// An empty version string is used when no current version info is available.
				string _gatewayCurrentFullVersion = string.Empty;
				List<DalraZo.Contract.clsControllerTypeInfo> _lstControllerTypeInfo = new List<DalraZo.Contract.clsControllerTypeInfo>();

				clsCurrentSystemVersion _currentSystemVersion = clsMngStat_LorviNor.GetCurrentVersionInfo();
				if (_currentSystemVersion != null)
				{
					_gatewayCurrentFullVersion = _currentSystemVersion.FullVersion;
				}

				// Without command helpers or workspaces, the controller type list stays empty.
				if (clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces != null)
				{
					// One entry per house workspace, in the dictionary's enumeration order.
					_lstControllerTypeInfo = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Values.Select(h => h.HouseControllerTypeInfo).ToList();
				}

				// The numeric arguments are passed as they stand to the shared helper, together
				// with the version and the controller list.
				_availableLorviNors = clsMngIns_CommandHelpers.GetAvailableLorviNors(2, _gatewayCurrentFullVersion, _lstControllerTypeInfo, 1);

				if (clsMngStat_GatewayDB.GatewayData != null)
				{
					// Stored in runtime data only when the gateway database has its data loaded.
					clsMngStat_GatewayDB.GatewayData.GatewayData_RuntimeData.AvailableLorviNors = _availableLorviNors;
				}

				// Device info comes from the library's gateway info; when that is missing, the log
				// item is created empty.
				if (prmIsGetCurrentDeviceInfo)
				{
					_availableLorviNors.OnlineLorviNorLogItem = new clsOnlineLorviNorLogItem();
					if (clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null)
					{
						_availableLorviNors.OnlineLorviNorLogItem.InstalledVersion = clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.UPDVersion;
						_availableLorviNors.OnlineLorviNorLogItem.GatewayCode = clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.GatewayName;
						_availableLorviNors.OnlineLorviNorLogItem.ConnectedFromCountry = clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.ConnectedFromCountry;
					}
				}
			}
			catch (Exception ex)
			{
				_availableLorviNors = null;
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.GetAvailableLorviNors");
			}

			return _availableLorviNors;
        }

		/// <summary>
		/// Returns the stored collect settings only while the gateway license is within its
		/// effective and expiration dates. Otherwise it returns a default object with
		/// IsLicenseActive false, which still carries the license key and expiration text when a
		/// license is known.
		/// </summary>
		public static clsCollectSettings GetCollectData()
		{
			var _collectSettings = new clsCollectSettings() { IsLicenseActive = false };

			if (clsMngStat_GatewayDB.GatewayData != null)
			{
				clsLicenseInfo _licenseInfo = clsMngStat_GatewayDB.GatewayData.GatewayData_SystemSettings.LicenseInfo;
				// A stored license is reused. The server is asked only when none is stored, and a
				// license found there is saved to the system settings file.
				if (_licenseInfo == null)
				{
					_licenseInfo = CheckActiveGatewayLicense();
					if (_licenseInfo != null)
					{
						clsMngStat_GatewayDB.GatewayData.GatewayData_SystemSettings.LicenseInfo = _licenseInfo;
                        clsMngStat_GatewayDB.SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_SystemSettings);
					}
				}

				if (_licenseInfo != null)
				{
					// Both bounds are inclusive, so a license that expires at noon is still active
					// at exactly noon.
					if (_licenseInfo.EffectiveDT <= DateTime.Now && _licenseInfo.ExpirationDT >= DateTime.Now)
					{
						// When the license is active, the stored collect settings object is
						// returned with IsLicenseActive set to true.
						_collectSettings = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj;
						_collectSettings.IsLicenseActive = true;
					}

					_collectSettings.LicenseExpiredDT = _licenseInfo.ExpirationDT.ToString("dd/MM//yyyy");
					_collectSettings.LicenseKey = _licenseInfo.LicenseKey;
				}
			}

			return _collectSettings;
		}

		/// <summary>
		/// Asks the server for this gateway's active license, using its code and network interface
		/// IDs. The reply is read as a bare license object, not the service response wrapper that
		/// ActivateGatewayLicense uses. Returns null when no URL is set or on any error.
		/// </summary>
		public static clsLicenseInfo CheckActiveGatewayLicense()
		{
			clsLicenseInfo _licenseInfo = null;

			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
				{
					Dictionary<eLicenseParams, object> _dicLicenseParams = GetGatewayLicenseParams();
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/CheckActiveGatewayLicense"));
					httpWebRequest.ContentType = "text/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmDicLicenseParams", _dicLicenseParams);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						_licenseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<clsLicenseInfo>(result);
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.CheckActiveGatewayLicense");
			}

			return _licenseInfo;
		}

		/// <summary>
		/// Asks the server to activate a license and returns whatever license the response wrapper
		/// holds. The license is stored in system settings only when it passes the check below.
		/// </summary>
		public static clsLicenseInfo ActivateGatewayLicense()
		{
			clsLicenseInfo _licenseInfo = null;

			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
				{
					Dictionary<eLicenseParams, object> _dicLicenseParams = GetGatewayLicenseParams();
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/ActivateGatewayLicense"));
					httpWebRequest.ContentType = "text/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmDicLicenseParams", _dicLicenseParams);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<clsLicenseInfo> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<clsLicenseInfo>>(result);
						if (_serviceResponse != null && _serviceResponse.reponseObj != null)
						{
							_licenseInfo = _serviceResponse.reponseObj;
							// A license with a null key or with either date left at
							// default(DateTime) is returned but not persisted.
							if (_licenseInfo != null && _licenseInfo.LicenseKey != null && _licenseInfo.EffectiveDT != default(DateTime) && _licenseInfo.ExpirationDT != default(DateTime))
							{
								if (clsMngStat_GatewayDB.GatewayData != null)
								{
									clsMngStat_GatewayDB.GatewayData.GatewayData_SystemSettings.LicenseInfo = _licenseInfo;
                                    clsMngStat_GatewayDB.SaveDataToFile(eGatewayDBComponents.GatewayDBComponent_SystemSettings);
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.ActivateGatewayLicense");
			}

			return _licenseInfo;
		}

		/// <summary>
		/// Builds the license request parameters from the stored gateway name and the Id of every
		/// network interface, joined with commas. With no stored user settings, the dictionary is
		/// empty.
		/// </summary>
		public static Dictionary<eLicenseParams, object> GetGatewayLicenseParams()
		{
			Dictionary<eLicenseParams, object> _dicLicenseParams = new Dictionary<eLicenseParams, object>();
			if (clsMngStat_GatewayDB.GatewayData != null && clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings != null)
			{
				_dicLicenseParams.Add(eLicenseParams.GatewayCode, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayName);
				_dicLicenseParams.Add(eLicenseParams.MacAddress, string.Join(",", NetworkInterface.GetAllNetworkInterfaces().Select(ni => ni.Id)));
			}

			return _dicLicenseParams;
		}

		/// <summary>
		/// Asks the web server whether the email belongs to a native app user. Returns false when
		/// no URL is set, on any error, or when the wrapper or its object is missing.
		/// </summary>
		public static bool IsNativeAppUser(string prmUserEmail)
		{
			bool _isNativeAppUser = false;

			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
				{
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/IsNativeAppUser"));
					httpWebRequest.ContentType = "text/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmUserEmail", prmUserEmail);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<DalraZo.Contract.clsResponseIsNativeAppUser> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<DalraZo.Contract.clsResponseIsNativeAppUser>>(result);
						if (_serviceResponse != null && _serviceResponse.reponseObj != null)
						{
							_isNativeAppUser = _serviceResponse.reponseObj.IsNativeAppUser;
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.IsNativeAppUser");
			}

			return _isNativeAppUser;
		}

		#endregion LorviNor

        #region LorviNor System Time Managment

		/// <summary>
		/// Posts the time info to the local LorviNor service and returns the info from its reply.
		/// Any failure returns a new empty object.
		/// </summary>
		public static clsSystemTimeInfo SetSystemTimeInfo(clsSystemTimeInfo prmSystemTimeInfo)
        {
			clsSystemTimeInfo _systemTimeInfo = new clsSystemTimeInfo();
			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
				{
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, "LorviNor_SetSystemTimeInfo"));
					httpWebRequest.ContentType = "text/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmSystemTimeInfo", prmSystemTimeInfo);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<clsSystemTimeInfo> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<clsSystemTimeInfo>>(result);
						if (_serviceResponse != null && _serviceResponse.reponseObj != null)
						{
							_systemTimeInfo = _serviceResponse.reponseObj;
							// Clearing the cached time zone data makes later local time
							// conversions in this process read the system time zone again.
							TimeZoneInfo.ClearCachedData();
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.SetSystemTimeInfo");
			}

			return _systemTimeInfo;
		}

		#endregion LorviNor System Time Managment

		#region LorviNor General Settings

		/// <summary>
		/// Returns true only when the LorviNor service replies with a wrapped true. A missing URL,
		/// a false reply or an exception gives false.
		/// </summary>
		public static bool SetMachineName(string prmNewMachineName)
		{
			bool _isMachineNameChanged = false;
			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
				{
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, "LorviNor_SetMachineName"));
					httpWebRequest.ContentType = "text/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmNewMachineName", prmNewMachineName);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<bool> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<bool>>(result);
						// reponseObj is a bool here, so this check already requires a true reply.
						if (_serviceResponse != null && _serviceResponse.reponseObj)
						{
							_isMachineNameChanged = _serviceResponse.reponseObj;
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.SetMachineName");
			}

			return _isMachineNameChanged;
		}

		/// <summary>
		/// Same flow as SetMachineName, but for the commbox settings dictionary and sent with an
		/// application/json content type.
		/// </summary>
		public static bool ChangeCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
		{
			bool _isCommboxSettingsChanged = false;
			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
				{
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, "LorviNor_ChangeCommboxSettings"));
					httpWebRequest.ContentType = "application/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmDicCommboxSettings", prmDicCommboxSettings);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<bool> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<bool>>(result);
						if (_serviceResponse != null && _serviceResponse.reponseObj)
						{
							_isCommboxSettingsChanged = _serviceResponse.reponseObj;
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.ChangeCommboxSettings");
			}

			return _isCommboxSettingsChanged;
		}

		/// <summary>
		/// Returns the settings dictionary from the service reply. A missing URL or an empty reply
		/// gives null, while an exception returns the caller's own dictionary.
		/// </summary>
		public static Dictionary<string, string> GetCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
		{
			Dictionary<string, string> _dicCommboxSettings = null;
			try
			{
				if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
				{
					var _methodName = "LorviNor_GetCommboxSettings";
					HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, _methodName));
					httpWebRequest.ContentType = "application/json";
					httpWebRequest.Method = "POST";

					Dictionary<string, object> dicParams = new Dictionary<string, object>();
					dicParams.Add("prmDicCommboxSettings", prmDicCommboxSettings);

					using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
					{
						string json = Newtonsoft.Json.JsonConvert.SerializeObject(dicParams);
						streamWriter.Write(json);
						streamWriter.Flush();
						streamWriter.Close();
					}

					HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
					{
						var result = streamReader.ReadToEnd();
						DalraZo.Helpers.Services.clsHelper_ServiceResponse<Dictionary<string, string>> _serviceResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Helpers.Services.clsHelper_ServiceResponse<Dictionary<string, string>>>(result);
						if (_serviceResponse != null && _serviceResponse.reponseObj != null)
						{
							_dicCommboxSettings = _serviceResponse.reponseObj;
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_RNBL_Gateway.GetChangeCommboxSettings");
				// On failure the input dictionary is handed back, so callers keep the settings
				// they already had.
				_dicCommboxSettings = prmDicCommboxSettings;
			}

			return _dicCommboxSettings;
		}

		#endregion LorviNor General Settings

	}
}
