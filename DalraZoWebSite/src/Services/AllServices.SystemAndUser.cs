/*
 * Exposes POST web-service operations on the AllServices partial class. They report test-runner
 * progress, run LorviNor commands and firmware updates, return or update the current user, read
 * and set system time, and build the client's global settings. Every operation has the same shape:
 * a response factory for its result type, then a check or switch on
 * clsMngStat_AppSettings.RuntimeMode that picks which manager (Touch, Gateway or Web) supplies the
 * data. A catch logs any exception through clsGlobals.LogManagerObj and returns an exception
 * response carrying the logged text. Modes a method does not handle leave the payload null or
 * false, or, for the time methods, the whole response null.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.Web;
using System.Data;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Logger;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Collect;
using DalraZo.Core.DataBase;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Contract;
using DalraZo.Contract.Collect;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.GatewayBL;
using DalraZo.GatewayBL.DataBase;
using DalraZo.GatewayBL.Collect;
using DalraZo.GatewayBL.Communicator;
using DalraZo.Contract.AlarmSystem;
using DalraZo.GatewayBL.PanelApp;
using DalraZo.Contract.PanelApp;
using DalraZo.Contract.PanelApp.eTopics;
using DalraZo.TestCommbox.BL;
using LorviNor.Contract;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region Test Runner Methods
        /// <summary>
        /// Returns the test runner's progress only in Gateway mode and only when
        /// clsGlobals.TestsRunnerManager exists. Both flags pass straight through to
        /// GetCurrentTestsProgress. In any other mode, or before the manager is set, the response
        /// wraps a null result rather than an error.
        /// </summary>
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsRunTestsResults> TestsRunner_GetCurrentTestsProgress(bool prmIsInit, bool prmIsDiagnosticMode)
        {
            clsHelper_ServiceResponse<clsRunTestsResults>.Factory objFactory = new clsHelper_ServiceResponse<clsRunTestsResults>.Factory();
            clsHelper_ServiceResponse<clsRunTestsResults> objResponse;
            clsRunTestsResults objResults = null;

            try
            {
                clsResponseError objError = null;

                if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Gateway && clsGlobals.TestsRunnerManager != null)
                {
                    objResults = clsGlobals.TestsRunnerManager.GetCurrentTestsProgress(prmIsInit, prmIsDiagnosticMode);
                }
                
                objResponse = objFactory.CreateResponse(objResults);
                objResponse.ErrorObj = objError;
            }
            catch (Exception ex)
            {
                // The string returned by the log manager becomes the error text of the response,
                // so the client sees the same message that was written to the log.
                string strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.TestsRunner_GetCurrentTestsProgress()");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        #endregion
        #region LorviNor
        //------------------------------
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseCommandData> LorviNor_ExecuteLorviNor()
        {
            clsHelper_ServiceResponse<clsResponseCommandData>.Factory objFactory = new clsHelper_ServiceResponse<clsResponseCommandData>.Factory();
            clsHelper_ServiceResponse<clsResponseCommandData> objResponse;
            string strError = "";
            clsResponseCommandData objResponseCommandData = null;

            try
            {
                clsResponseError objError = null;

                // Web mode skips execution and returns a response wrapping null command data.
                if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.Web)
                {
                    clsAvailableLorviNors objAvailableLorviNors = null;

                    // Touch runs with the local TouchUser and no combox serial number. Every other
                    // non-Web mode (Gateway, Server) uses the gateway list of available LorviNors,
                    // the gateway request manager's current user and the serial number stored in
                    // the gateway database.
                    if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Touch)
                    {
                        objAvailableLorviNors = clsSvc_RNBL.GetAvailableLorviNors(true);

                        objResponseCommandData = clsMngIns_CommandHelpers.ExecuteLorviNor(clsRNBLAPI.TouchUser, objAvailableLorviNors, prmComboxSerialNumber: null);
                    }
                    else
                    {
                        objAvailableLorviNors = clsSvc_RNBL_Gateway.GetAvailableLorviNors(true);

                        objResponseCommandData = clsMngIns_CommandHelpers.ExecuteLorviNor(clsGlobals.GatewayRequestsManagerObj.CurrUser, objAvailableLorviNors, prmComboxSerialNumber: clsMngStat_GatewayDB.ComboxSerialNumber);
                    }
                }

                objResponse = objFactory.CreateResponse(objResponseCommandData);
                objResponse.ErrorObj = objError;
            }
            catch (Exception ex)
            {
                strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_ExecuteLorviNor()");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        //------------------------------
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Dictionary<string, object>> LorviNor_StartFirmwareUpdate(DataSet prmDsData)
        {
            clsHelper_ServiceResponse<Dictionary<string, object>>.Factory objFactory = new clsHelper_ServiceResponse<Dictionary<string, object>>.Factory();

            clsHelper_ServiceResponse<Dictionary<string, object>> objResponse = null;
            Dictionary<string, object> dicOut = null;

            try
            {
                // Only Gateway mode forwards the request. Touch, Server and any unlisted mode
                // leave dicOut null, so the client gets a normal response wrapping a null
                // dictionary.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        // The caller's DataSet goes unchanged to the communicator as a
                        // firmware-update client command, and the alarm system's reply is reduced
                        // to its IsSuccess flag and LstErrors list.
                        clsAlarmSystemResponse objAlarmSystemResponse = clsMngStat_Communicator.SetAlarmSystemNotification(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.ClientCommand_ExecuteFirmwareUpdate, prmDsData);

                        // A null reply from the communicator leaves dicOut null instead of
                        // throwing.
                        if (objAlarmSystemResponse != null)
                        {
                            dicOut = new Dictionary<string, object>() { { "IsSuccess", objAlarmSystemResponse.IsSuccess }, { "LstErrors", objAlarmSystemResponse.LstErrors } };
                        }

                        break;

                    case eRuntimeModes.Touch:
                        break;

                    case eRuntimeModes.Server:
                        break;
                }

                // CreateResponse is reached in every mode, so the outcome of the gateway call
                // reaches the client only through the dictionary contents.
                objResponse = objFactory.CreateResponse(dicOut);
            }
            catch (Exception ex)
            {
                string strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_StartFirmwareUpdate");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        //------------------------------
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Dictionary<string, object>> LorviNor_GetFirmwareUpdateStatus()
        {
            clsHelper_ServiceResponse<Dictionary<string, object>>.Factory objFactory = new clsHelper_ServiceResponse<Dictionary<string, object>>.Factory();

            clsHelper_ServiceResponse<Dictionary<string, object>> objResponse = null;
            Dictionary<string, object> dicOut = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        // The status query carries no payload; the DataSet argument is null.
                        clsAlarmSystemResponse objAlarmSystemResponse = clsMngStat_Communicator.GetAlarmSystemNotification(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.ClientCommand_FirmwareUpdateStatus, null);

                        if (objAlarmSystemResponse != null)
                        {
                            dicOut = new Dictionary<string, object>() { { "IsSuccess", objAlarmSystemResponse.IsSuccess }, { "LstErrors", objAlarmSystemResponse.LstErrors } };

                            #region Save all items to list
                            // The extended wrapper is built from the reply to reach its DsData.
                            // Only the first row of the first table is read, and each column
                            // becomes a dictionary entry keyed by its column name.
                            clsAlarmSystemResponseExtended objAlarmSystemResponseExtended = new clsAlarmSystemResponseExtended(objAlarmSystemResponse);
                            if (objAlarmSystemResponseExtended.DsData != null && objAlarmSystemResponseExtended.DsData.Tables.Count > 0)
                            {
                                DataTable dtbl = objAlarmSystemResponseExtended.DsData.Tables[0];
                                // A missing DataSet, no tables or an empty first table leaves the
                                // dictionary with just IsSuccess and LstErrors.
                                if (dtbl != null && dtbl.Rows.Count > 0)
                                {
                                    foreach (DataColumn objColumn in dtbl.Columns)
                                    {
                                        // Keys already present win, so a column named IsSuccess or
                                        // LstErrors cannot replace the reply's values. Example:
                                        // columns IsSuccess and Percent with row-0 values false
                                        // and 40 add only Percent = 40, while IsSuccess keeps the
                                        // reply's flag.
                                        if (!dicOut.ContainsKey(objColumn.ColumnName))
                                            dicOut.Add(key: objColumn.ColumnName, value: dtbl.Rows[0][objColumn.ColumnName]);
                                    }
                                }
                            }
                            #endregion
                        }

                        break;

                    case eRuntimeModes.Touch:
                        break;

                    case eRuntimeModes.Server:
                        break;
                }

                objResponse = objFactory.CreateResponse(dicOut);
            }
            catch (Exception ex)
            {
                string strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetFirmwareUpdateStatus");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        #endregion

        #region User
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsFarmUser> GetCurrentUser()
        {
            clsHelper_ServiceResponse<clsFarmUser>.Factory objFactory = new clsHelper_ServiceResponse<clsFarmUser>.Factory();
            clsHelper_ServiceResponse<clsFarmUser> objResponse;
            string strError = "";
            clsFarmUser objFarmUser = null;

            try
            {
                // Each mode reads the user from its own holder: the touch API's TouchUser, the
                // gateway request manager, or the web gateways-request singleton. Server and
                // unlisted modes return a null user. The null checks in Gateway and Web only avoid
                // assigning null, which objFarmUser already holds.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case Contract.Enums.eRuntimeModes.Touch:
                        objFarmUser = clsRNBLAPI.TouchUser;
                        break;

                    case Contract.Enums.eRuntimeModes.Gateway:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            objFarmUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        }
                        break;

                    case Contract.Enums.eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            objFarmUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        }
                        break;
                }

                objResponse = objFactory.CreateResponse(objFarmUser);
            }
            catch (Exception ex)
            {
                strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetCurrentUser");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }

        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> ChangeUserLanguage()
        {
            clsHelper_ServiceResponse<bool>.Factory objFactory = new clsHelper_ServiceResponse<bool>.Factory();

            clsHelper_ServiceResponse<bool> objResponse;
            string strError = "";
            bool blnIsSuccessChangeUserLanguage = false;

            try
            {
                // Only Touch mode changes anything, and the new language comes from
                // clsGlobals.ClientLanguageName rather than from a parameter. Web, Server and
                // Gateway (which has no case) return false.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Touch:
                        clsRNBLAPI.TouchUser.Language = clsGlobals.ClientLanguageName;
                        // Unit signs are refreshed after the language is set and before saving, so
                        // the saved user includes whatever UpdateUintsSigns derives from the new
                        // language.
                        clsRNBLAPI.TouchUser.UpdateUintsSigns();
                        clsMngStat_TouchDB.SaveTouchUser(clsRNBLAPI.TouchUser);
                        // Success is set only after the save returns; an exception from any of the
                        // three steps skips it and ends in the catch.
                        blnIsSuccessChangeUserLanguage = true;
                        break;

                    case eRuntimeModes.Web:
                        break;

                    case eRuntimeModes.Server:
                        break;
                }

                objResponse = objFactory.CreateResponse(blnIsSuccessChangeUserLanguage);
            }
            catch (Exception ex)
            {
                strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ChangeUserLanguage");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        #endregion

        #region GetSystemTimeInfo/SetSystemTimeInfo
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo> GetSystemTimeInfo()
        {
            clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo>.Factory objFactory = new clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo>.Factory();
            clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo> objResponse = null;
            LorviNor.Contract.clsSystemTimeInfo objSystemTimeInfo = null;

            try
            {
                // Outside Gateway mode objResponse stays null, so the method returns null itself
                // rather than a wrapped response.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway)
                {
                    objSystemTimeInfo = LorviNor.Contract.clsMngStat_SystemDateTimeHelpers.GetSystemTimeInfo();
                    objResponse = objFactory.CreateResponse(objSystemTimeInfo);
                }
            }
            catch (Exception ex)
            {
                string strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetSystemTimeInfo");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        //------------------------------
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo> SetSystemTimeInfo(LorviNor.Contract.clsSystemTimeInfo prmSystemTimeInfo)
        {
            clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo>.Factory objFactory = new clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo>.Factory();
            clsHelper_ServiceResponse<LorviNor.Contract.clsSystemTimeInfo> objResponse = null;
            LorviNor.Contract.clsSystemTimeInfo objSystemTimeInfo = null;

            try
            {
                // The gateway service applies prmSystemTimeInfo, and the time info it returns is
                // what the client receives. Outside Gateway mode the method returns null, as
                // GetSystemTimeInfo does.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway)
                {
                    objSystemTimeInfo = clsSvc_RNBL_Gateway.SetSystemTimeInfo(prmSystemTimeInfo);
                    objResponse = objFactory.CreateResponse(objSystemTimeInfo);
                }
            }
            catch (Exception ex)
            {
                string strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SetSystemTimeInfo");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        #endregion
        
        #region JsGlobals
        [OperationContract]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsJsGlobals_Results> JsGlobals_GetJsGlobals()
        {
            clsHelper_ServiceResponse<clsJsGlobals_Results>.Factory objFactory = new clsHelper_ServiceResponse<clsJsGlobals_Results>.Factory();
            clsHelper_ServiceResponse<clsJsGlobals_Results> objResponse;
            clsJsGlobals_Results objJsGlobals_Results = null;
            string strError = "";

            try
            {
                // The stopwatch stops right after clsJsGlobals_Results is constructed, so the
                // elapsed time logged below covers that construction alone, not the mode-specific
                // adjustments that follow.
                System.Diagnostics.Stopwatch stopWatch = System.Diagnostics.Stopwatch.StartNew();
                objJsGlobals_Results = new clsJsGlobals_Results();
                stopWatch.Stop();

                // In Web mode, IsConnectedGatewayAdmin is cleared when the current user's
                // registration for the connected gateway has ReadWrite or ReadOnly access. Any
                // other access type, no current user, no connected gateway or no registration
                // found leaves the value the constructor set.
                if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Web)
                {
                    if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                    {
                        clsGatewayConnections objConnectedGatewayObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;
                        if (objConnectedGatewayObj != null)
                        {
                            tb_RegisteredGateways objRegisteredGateway;
                            if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetRegisteredGatewayByUserIdAndGatewayName(clsMngIns_GatewaysRequests_Web.Instace.CurrUser.ID, objConnectedGatewayObj.GatewayName, out objRegisteredGateway))
                            {
                                if (objRegisteredGateway.AccessType == eAccessType.ReadWrite || objRegisteredGateway.AccessType == eAccessType.ReadOnly)
                                {
                                    objJsGlobals_Results.UserInfo.IsConnectedGatewayAdmin = false;
                                }
                            }
                        }
                    }
                }

                if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Gateway)
                {
                    // In Gateway mode, with GatewayInfo present, the communication service status
                    // is copied as text. The combox settings are queried only when that status is
                    // Running.
                    if (objJsGlobals_Results.GatewayInfo != null)
                    {
                        objJsGlobals_Results.GatewayInfo.CommunicationServiceStatusStr = clsRNBLAPI_Gateway.CommunicationServiceStatus.ToString();
                        if (clsRNBLAPI_Gateway.CommunicationServiceStatus == clsGatewayInfo.eCommunicationServiceStatus.Running)
                        {
                            // The current ComPort and Baudrate go in under the SerialConnection
                            // keys and are read back from the returned dictionary with the same
                            // keys. A key missing from the returned dictionary throws
                            // KeyNotFoundException and ends in the catch.
                            Dictionary<string, string> dicGatewaySettings = new Dictionary<string, string>() { { "SerialConnection/ComPort", objJsGlobals_Results.GatewayInfo.ComPort }, { "SerialConnection/Baudrate", objJsGlobals_Results.GatewayInfo.Baudrate.ToString() } };
                            dicGatewaySettings = clsSvc_RNBL_Gateway.GetCommboxSettings(dicGatewaySettings);

                            objJsGlobals_Results.GatewayInfo.ComPort = dicGatewaySettings["SerialConnection/ComPort"];
                            int intBaudrate = -1;
                            // Baudrate is replaced only when the returned text parses as an int.
                            // "115200" becomes 115200, while an empty or non-numeric value keeps
                            // the previous baudrate. ComPort, by contrast, is always overwritten.
                            if (int.TryParse(dicGatewaySettings["SerialConnection/Baudrate"], out intBaudrate))
                            {
                                objJsGlobals_Results.GatewayInfo.Baudrate = intBaudrate;
                            }
                        }
                    }
                }
     
                // The timing is logged as a DebugJsGlobals request-info entry before the response
                // is built, so it is written even though the response follows.
                string strDebugLogInfoText = string.Format("DalraZo.WebSite.Services.JsGlobals_GetJsGlobals --> elapsed time: '{0}ms'", stopWatch.Elapsed.TotalMilliseconds);
                clsGlobals.LogManagerObj.AddRequestInfoMessageToLog(strDebugLogInfoText, eLogActionType.DebugJsGlobals, null);

                objResponse = objFactory.CreateResponse(objJsGlobals_Results);
            }
            catch (Exception ex)
            {
                strError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.JsGlobals_GetJsGlobals");
                objResponse = objFactory.CreateExceptionResponse(0, strError);
            }

            return objResponse;
        }
        #endregion
    }
}
