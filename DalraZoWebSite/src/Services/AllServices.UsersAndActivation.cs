/*
 * Exposes web service operations that save farm and web users, store and read each user's
 * comparison settings, and activate a gateway, attach accounts to it or detach it from the web.
 * Each operation branches on clsMngStat_AppSettings.RuntimeMode. In gateway mode it works directly
 * on clsMngStat_GatewayDB and clsGlobals.GatewayRequestsManagerObj. In cloud mode it either
 * forwards the call to the connected gateway and waits for the answer, or writes to the web
 * database. Every operation catches exceptions, logs them and returns an exception response from
 * its factory, and most return a not-in-session response when no current user is found.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;
using DalraZo.Helpers.Services;
using DalraZo.Core;
using DalraZo.Contract.Enums;
using DalraZo.GatewayBL;
using DalraZo.Helpers.Logger;
using System.Web;
using DalraZo.Contract.DS;
using DalraZo.Contract;
using DalraZo.Helpers.Validation;
using DalraZo.Core.BaseClasses;


namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        //####################  Add \ Update Farm User Methods   #############################
        #region Farm User Methods

        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveFarmUser(clsFarmUser prmFarmUser, bool prmIsSaveCommunicatorContacts)
        {
            // Saves a farm user; the caller must be a farm admin or be saving their own record. In
            // gateway mode the save also needs the incoming token and ID to equal the session
            // user's, and in cloud mode the request is forwarded to the connected gateway.
            // Whenever a gate fails, SaveResponseObj stays null and the final response is built
            // from that null.
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ResultObj;
            // Null until a save actually runs; both the early cloud return and the shared tail
            // below read it.
            clsHelper_ServiceSaveReponse SaveResponseObj = null; 
            string MessageError = "";

            try
            {
                // Stays null when there is no session user, which makes the tail below answer with
                // a not-in-session response.
                clsFarmUser CurrFarmUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB: 
                        // Gateway mode reads the session user from the gateway request manager;
                        // cloud mode reads it from the web requests singleton.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            CurrFarmUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            if (CurrFarmUser.IsFarmAdmin || CurrFarmUser.ID == prmFarmUser.ID)
                            {
                                // Even an admin must pass this check, so in gateway mode the save
                                // runs only when the record's ID and token equal the session
                                // user's.
                                if (prmFarmUser.UserToken == CurrFarmUser.UserToken && prmFarmUser.ID == CurrFarmUser.ID)
                                {
                                    ConcurrentDictionary<int, clsFarmUser> ConTempDicUsers;
                                    // Snapshot of the user dictionary taken before the save, so
                                    // the in-memory users can be put back if the alarm system
                                    // rejects the change.
                                    ConTempDicUsers = Helpers.Reflactions.clsHelper_Reflection.Clone(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers);
                                    SaveResponseObj = clsMngStat_GatewayDB.SaveFarmUser(prmFarmUser, prmIsSaveCommunicatorContacts);
                                    if (prmIsSaveCommunicatorContacts)
                                    {
                                        // The notification is sent only when the caller asked to
                                        // save communicator contacts, the alarm system is enabled
                                        // and the save itself was valid; in every other case
                                        // nothing is rolled back.
                                        if (clsMngStat_AppSettings.IsAlarmSystemEnabled && SaveResponseObj.isValid)
                                        {
                                            string CommDataStr;
                                            // The saved user is encrypted for the communicator
                                            // first, and that string becomes the payload of the
                                            // new-user notification.
                                            CommDataStr = GatewayBL.Communicator.clsMngStat_Communicator.GetDataEncryptedForComm(DalraZo.Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.FarmUserData, prmFarmUser);
                                            Contract.AlarmSystem.clsAlarmSystemResponse AlarmSystemResponseObj;
                                            AlarmSystemResponseObj = GatewayBL.Communicator.clsMngStat_Communicator.SetAlarmSystemNotification(DalraZo.Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.NewFarmUserSaveData, CommDataStr);
                                            if (!AlarmSystemResponseObj.IsSuccess)
                                            {
                                                // Each alarm error type is added as a validation
                                                // notification, with an empty first argument and the
                                                // enum name as its text, so the caller sees why the
                                                // notification failed.
                                                foreach (DalraZo.Contract.AlarmSystem.Enums.eAlarmSystemErrorTypes enmErrorType in AlarmSystemResponseObj.LstErrors)
                                                {
                                                    SaveResponseObj.lstValidationNotifications.Add(new clsValidationNotification("", enmErrorType.ToString()));
                                                }
                                                // Swaps the snapshot back into GatewayData; this
                                                // method does nothing else to reverse what
                                                // SaveFarmUser wrote.
                                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.DicUsers = ConTempDicUsers;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        break;
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            CurrFarmUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            // Forwarding needs a connected gateway and a client for it; without
                            // them the code drops to the shared tail, where an authorized caller
                            // gets a response built from null.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null &&
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                                if (CurrFarmUser.IsFarmAdmin || CurrFarmUser.ID == prmFarmUser.ID)
                                {
                                    clsGatewayConnections ConnectedGatewayObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;
                                    // The request object carries metadata with a request ID, and
                                    // the wait below uses that ID to match the gateway's answer.
                                    clsGatewayRequest<clsFarmUser> FarmUserGatewayRequestObj = ConnectedGatewayObj.CreateNewWebRequestObj("SaveFarmUser", prmFarmUser);
                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveFarmUser -> Before call gateway method", eLogActionType.Web_ServiceCall_Start_SaveFarmUser, FarmUserGatewayRequestObj);
                                    // Sends the request and then blocks in WaitForGatewayReponse
                                    // until the matching response is returned.
                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.SaveFarmUser(FarmUserGatewayRequestObj);
                                    clsGatewayResponse<clsHelper_ServiceSaveReponse> GatewayResponseObj;
                                    GatewayResponseObj = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(ConnectedGatewayObj, FarmUserGatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);
                                    SaveResponseObj = GatewayResponseObj.ResultsObj;
                                    // A null result is replaced by an empty save response (ID 0,
                                    // null notification list), so the client never receives a null
                                    // payload from this path.
                                    if (SaveResponseObj == null) { SaveResponseObj = new clsHelper_ServiceSaveReponse(0, null); }
                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> SaveFarmUser -> Complete Process", eLogActionType.Web_ServiceCall_Complete_SaveFarmUser, GatewayResponseObj);

                                    ResultObj = ResponseFactObj.CreateResponse(SaveResponseObj);
                                    // Returns early, so in cloud mode the session refresh in the
                                    // shared tail never runs after a forwarded save.
                                    return ResultObj;
                                }
                            }
                        }
                        break;
                }

                // Shared tail, reached after gateway mode and after any cloud case that did not
                // forward the request.
                if (CurrFarmUser != null)
                {
                    if (CurrFarmUser.IsFarmAdmin || CurrFarmUser.ID == prmFarmUser.ID)
                    {
                        ResultObj = ResponseFactObj.CreateResponse(SaveResponseObj);
                        // Only a valid save of the caller's own record refreshes the session: the
                        // session token is copied onto the saved user before it becomes the
                        // session user, and UpdateUintsSigns then runs on it.
                        if (SaveResponseObj != null && SaveResponseObj.isValid && CurrFarmUser.ID == prmFarmUser.ID)
                        {
                            prmFarmUser.UserToken = CurrFarmUser.UserToken;
                            clsFarmUser.SetUserSession(prmFarmUser);
                            prmFarmUser.UpdateUintsSigns();
                        }
                    }
                    else
                    {
                        // Reached when a non-admin targets another user's ID.
                        ResultObj = ResponseFactObj.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                    }
                }
                else
                {
                    ResultObj = ResponseFactObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveFarmUser");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }

        /// <summary>
        /// Saves the session user's own record to the web database, optionally changing the
        /// password. It works only in cloud mode; in gateway mode CurrFarmUser stays null and the
        /// caller gets a not-in-session response. If the token or ID does not match the session
        /// user, the response is built from a null save result.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveWebUser(clsFarmUser prmFarmUser, bool prmIsChangePassword)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ResultObj;
            clsHelper_ServiceSaveReponse SaveResponseObj = null;
            string MessageError = "";

            try
            {
                // The client language name is passed to the web database save.
                string LanguageName = clsGlobals.ClientLanguageName;
                clsFarmUser CurrFarmUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            CurrFarmUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            // Token and ID must both equal the session user's, so a user can only
                            // save themselves here and there is no admin path.
                            if (prmFarmUser.UserToken == CurrFarmUser.UserToken && prmFarmUser.ID == CurrFarmUser.ID)
                            {
                                SaveResponseObj = clsGlobals.WebDBObj.SaveFarmUser(prmFarmUser, prmIsChangePassword, LanguageName);
                            }
                        }
                        break;
                }
                if (CurrFarmUser != null)
                {
                    // A session user alone is enough for a normal response, even when the match
                    // failed and SaveResponseObj is still null.
                    ResultObj = ResponseFactObj.CreateResponse(SaveResponseObj);
                }
                else
                {
                    ResultObj = ResponseFactObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                // The exception is logged under the SaveFarmUser label, so failures from both save
                // methods share one log tag.
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveFarmUser");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }
        
        /// <summary>
        /// Stores a string-keyed settings dictionary for the logged-in user. Only gateway mode
        /// saves it, under the user's ID. In cloud mode the session is checked but nothing is
        /// saved, and the response carries a null result.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveUserComparisonSettings(ConcurrentDictionary<string, object> prmDicUserComparisonSettings)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ResultObj;
            clsHelper_ServiceSaveReponse ResultSaveObj = null;
            string MessageError = "";

            clsFarmUser LoggedInUser;
            try
            {
                string LanguageName = clsGlobals.ClientLanguageName;
                LoggedInUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB:
                        LoggedInUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (LoggedInUser != null)
                        {
                            List<clsValidationNotification> LstValidationNotificationObj;
                            // The settings are keyed by the session user's ID, not by any ID sent
                            // in the request, so a caller can only change their own settings.
                            LstValidationNotificationObj = clsMngStat_GatewayDB.SaveUserComparisonSettings(LoggedInUser.ID, prmDicUserComparisonSettings);
                            // Wraps the returned validation list in a save response with ID 0,
                            // because this save produces no record ID.
                            ResultSaveObj = new clsHelper_ServiceSaveReponse(0, LstValidationNotificationObj);
                        }
                        break;
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            LoggedInUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        }
                        break;
                }



                if (LoggedInUser != null)
                {
                    // The response is built from whatever ResultSaveObj holds, which is still null
                    // in cloud mode.
                    ResultObj = ResponseFactObj.CreateResponse(ResultSaveObj);
                }
                else
                {
                    ResultObj = ResponseFactObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveUserComparisonSettings");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }

        /// <summary>
        /// Reads the logged-in user's comparison settings, looked up by ID in gateway mode. A
        /// cloud-mode session gets a normal response with a null dictionary, and with no session
        /// the caller gets a not-in-session response.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<ConcurrentDictionary<string, object>> GetUserComparisonSettings()
        {
            clsHelper_ServiceResponse<ConcurrentDictionary<string, object>>.Factory ResponseFactObj = new clsHelper_ServiceResponse<ConcurrentDictionary<string, object>>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<ConcurrentDictionary<string, object>> ResultObj;
            string MessageError = "";

            ConcurrentDictionary<string, object> ResultDic = null;
            clsFarmUser LoggedInUser;
            try
            {
                string LanguageName = clsGlobals.ClientLanguageName;
                LoggedInUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB:
                        LoggedInUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (LoggedInUser != null)
                        {
                            // Reads by the session user's ID, matching the key that
                            // SaveUserComparisonSettings writes under.
                            ResultDic = clsMngStat_GatewayDB.GetUserComparisonSettings(LoggedInUser.ID);
                        }
                        break;
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            LoggedInUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        }
                        break;
                }

                if (LoggedInUser != null)
                {
                    // ResultDic is still null here in cloud mode or when the store returned
                    // nothing; either way the response is a normal one.
                    ResultObj = ResponseFactObj.CreateResponse(ResultDic);
                }
                else
                {
                    ResultObj = ResponseFactObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetUserComparisonSettings");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }
        #endregion


        #region Gateway Service settings methods

        /// <summary>
        /// Activates the gateway from the given info. It needs no session user, and it does work
        /// only in gateway mode; cloud mode returns a response with a null result.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> ActivateGateway(clsGatewayInfo  prmGatewayInfo)
        {
            clsHelper_ServiceResponse<clsCheckLoginResult>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<clsCheckLoginResult> ResultObj;
            clsCheckLoginResult CheckLoginResultObj = null;
            string MessageError = "";

           
            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB:
                        // Activation runs first, so that InitializeGatewayData below reloads the
                        // newly activated gateway. Unlike SaveGatewayAccounts, the reload and the
                        // push to the web run whatever the activation result code is.
                        CheckLoginResultObj = GatewayBL.clsSvc_RNBL_Gateway.ActivateGateway(prmGatewayInfo);

                        //Refresh gateway request manager to the new gateway info
                        clsGlobals.GatewayRequestsManagerObj.InitializeGatewayData();
                        // Sends the reloaded gateway data to the web, so the web side gets the
                        // post-activation data.
                        clsGlobals.GatewayRequestsManagerObj.SendGatewayDataToWeb();

                        //Send ALarm notification to the communicator 
                        if (clsMngStat_AppSettings.IsAlarmSystemEnabled)
                        {
                            // An activation notification carries no object, so null is encrypted
                            // as its payload.
                            string CommDataStr = GatewayBL.Communicator.clsMngStat_Communicator.GetDataEncryptedForComm(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.ActivateGateway, null);
                            // The notification result is ignored, so a failure here does not
                            // change the activation response.
                            GatewayBL.Communicator.clsMngStat_Communicator.SetAlarmSystemNotification(Contract.AlarmSystem.Enums.eAlarmSystemDataTypes.ActivateGateway, CommDataStr); 
                        }

                        break;
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        break;
                }

                ResultObj = ResponseFactObj.CreateResponse(CheckLoginResultObj);
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ActivateGateway");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }


        /// <summary>
        /// Links the gateway to the given account IDs using the activation user token, the code of
        /// the gateway to replace and the client language name. Only gateway mode does this; cloud
        /// mode returns a response with a null result.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> SaveGatewayAccounts(clsGatewayInfo prmGatewayInfo, string prmActivationUserToken, List<int> prmLstAccountIDs, string prmGatewayCodeToRepalce)
        {
            clsHelper_ServiceResponse<clsCheckLoginResult>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            clsResponseError ResponseErrorObj = new clsResponseError();
            clsHelper_ServiceResponse<clsCheckLoginResult> ResultObj;
            clsCheckLoginResult CheckLoginResultObj = null;
            string MessageError = "";
            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB:
                        CheckLoginResultObj = GatewayBL.clsSvc_RNBL_Gateway.SaveGatewayAccounts(prmGatewayInfo, prmActivationUserToken, prmLstAccountIDs, prmGatewayCodeToRepalce, clsGlobals.ClientLanguageName);
                        // Data is reloaded and the web connection re-established only on Success.
                        // A null result from the call would throw here and come back as an
                        // exception response.
                        if (CheckLoginResultObj.ResultCode == Contract.Enums.eCheckLoginResultCode.Success)
                        {
                            // The reload comes first so that the reconnect uses the newly saved
                            // gateway info.
                            clsGlobals.GatewayRequestsManagerObj.InitializeGatewayData();
                            clsGlobals.GatewayRequestsManagerObj.ReolveConnectGatewayToWeb();
                        }
                        
                        break;
                    case eRuntimeModes.ShareData_InCloud_WebServices:
                        break;
                }
                ResultObj = ResponseFactObj.CreateResponse(CheckLoginResultObj);
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveGatewayAccounts");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }

        /// <summary>
        /// Detaches the gateway from the web by clearing its web connection settings, saving them,
        /// reloading and closing the SignalR connection. Unless an exception occurs, it returns an
        /// empty save response (ID 0, empty notification list), even with no session user or in
        /// cloud mode.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> DisconnectGatewayFromWeb()
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory ResponseFactObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ResultObj;
            string MessageError = "";

            try
            {
                // Built before the switch, so every path that does not throw returns this same
                // empty response.
                clsHelper_ServiceSaveReponse SaveResponseObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.RN_OnGateway_DB:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            // A fresh gateway data object is filled with the current user settings
                            // and runtime data, so that GetGatewayInfo below builds its info from
                            // them.
                            clsMngIns_GatewayData NewGatewayDataObj = new clsMngIns_GatewayData();
                            NewGatewayDataObj.GatewayData_UserSettings = clsGlobals.GatewayRequestsManagerObj.GatewayData.GatewayData_UserSettings; 
                            NewGatewayDataObj.GatewayData_RuntimeData = clsGlobals.GatewayRequestsManagerObj.GatewayData.GatewayData_RuntimeData;
                            // Marks the gateway as having no web connection and clears the region
                            // code, region URL and web server URL.
                            NewGatewayDataObj.GatewayData_UserSettings.GatewayInternetConnection = Contract.Enums.eGateway_InternetConnection.NoConnectionToWeb;
                            NewGatewayDataObj.GatewayData_UserSettings.RegionCode = null;
                            NewGatewayDataObj.GatewayData_UserSettings.RegionUrl = null;
                            NewGatewayDataObj.GatewayData_UserSettings.WebServerUrl = null;
                            // The app-wide web server URL is reset to the WebServerURL entry in
                            // web.config.
                            clsMngStat_AppSettings.WebServerURL = System.Web.Configuration.WebConfigurationManager.AppSettings["WebServerURL"];

                            clsGatewayInfo GatewayInfoObj = NewGatewayDataObj.GetGatewayInfo(true);
                            // The connection value handed to SaveGateway is read from
                            // clsMngStat_GatewayDB's settings, not taken from the info built
                            // above.
                            GatewayInfoObj.GatewayInternetConnection = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.GatewayInternetConnection;
                            clsGlobals.GatewayRequestsManagerObj.SaveGateway(GatewayInfoObj);                         

                            //Refresh gateway request manager to the new gateway info
                            clsGlobals.GatewayRequestsManagerObj.InitializeGatewayData();
                            // The SignalR connection closes only after the settings are saved and
                            // the data reloaded.
                            clsGlobals.GatewayRequestsManagerObj.CloseSignalRConnection();
                        }
                    break;
                }
                ResultObj = ResponseFactObj.CreateResponse(SaveResponseObj);
            }
            catch (Exception ex)
            {
                MessageError = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.DisconnectGatewayFromWeb");
                ResultObj = ResponseFactObj.CreateExceptionResponse(0, MessageError);
            }
            return ResultObj;
        }


        #endregion
    }
}
