/*
 * Exposes POST web-service operations for gateway management. Each one branches on the runtime
 * mode in clsMngStat_AppSettings.RuntimeMode: Gateway, Web or HardwareTest. Each operation except
 * RegisterGatewayToWeb builds a typed envelope through clsHelper_ServiceResponse<T>.Factory.
 * Exceptions are logged through clsGlobals.LogManagerObj and returned as an exception response
 * with code 0, so callers get a response object rather than a fault. In Gateway mode the session
 * state comes from clsGlobals.GatewayRequestsManagerObj; in Web mode it comes from the singleton
 * clsMngIns_GatewaysRequests_Web.Instace, which holds the current user and the connected gateway
 * object and client. RegisterGatewayToWeb instead authenticates with an activation token looked up
 * in HttpRuntime.Cache and returns a bare save response.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using System.Web;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.Admin.Farms;
using DalraZo.Core.Admin.Users;
using DalraZo.GatewayBL.ExternalDevices;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using BaseClasses = DalraZo.Core.BaseClasses;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region Gateway 

        #region ExternalDevices

        /// <summary>
        /// Saves external devices from a raw key/value dictionary; no current-user check is made
        /// before saving. Only Gateway mode does any work, handing the dictionary unchanged to the
        /// external devices manager, which writes it to the gateway database.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveExternalDevices(Dictionary<string, string> prmDicParams)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory fctResponse = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> retServiceResponse;
            string strMessageDetails = "";
            try
            {
                // This default, parameterless save response is what Web and HardwareTest modes
                // return, since their cases leave it untouched.
                clsHelper_ServiceSaveReponse callResponse = new clsHelper_ServiceSaveReponse();
                clsResponseError resError = null;
                // A mode value not listed in the cases simply falls through, and the default
                // response above is returned.
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case Contract.Enums.eRuntimeModes.Gateway:
                        callResponse = DalraZo.GatewayBL.ExternalDevices.clsMngStat_ExternalDevicesManager.SaveExternalDevicesToGatewayDB(prmDicParams);
                        break;
                    case Contract.Enums.eRuntimeModes.HardwareTest:

                        break;
                    case Contract.Enums.eRuntimeModes.Web:

                        break;
                }

                // resError is never assigned in this method, so ErrorObj is always set to null on
                // the success path.
                retServiceResponse = fctResponse.CreateResponse(callResponse);
                retServiceResponse.ErrorObj = resError;
            }
            catch (Exception e)
            {
                // The logger returns the message details it recorded; they become the body of the
                // exception response, whose code is 0.
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.ReadExternalDevice");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }

        #endregion
        #region general

        /// <summary>
        /// Returns true only in Gateway mode, and only when the gateway's own internet check
        /// succeeds. Web and HardwareTest return a normal, non-error response wrapping false, so
        /// callers cannot tell "no connection" from "not applicable" by the value alone.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> CheckGatewayInternetConnection()
        {
            clsHelper_ServiceResponse<bool>.Factory fctResponse = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> retServiceResponse;
            string strMessageDetails = "";
            try
            {
                bool callResponse = false;
                clsResponseError resError = null;
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case Contract.Enums.eRuntimeModes.Gateway:
                        callResponse = GatewayBL.clsSvc_RNBL_Gateway.CheckGatewayInternetConnection();
                        break;
                    case Contract.Enums.eRuntimeModes.HardwareTest:

                        break;
                    case Contract.Enums.eRuntimeModes.Web:

                        break;
                }

                retServiceResponse = fctResponse.CreateResponse(callResponse);
                retServiceResponse.ErrorObj = resError;
            }
            catch (Exception e)
            {
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.CheckGatewayInternetConnection");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }

        /// <summary>
        /// Only Web mode reads data, and only for a logged-in user. It looks up the farm details
        /// for the given gateway name in the web database. Without a user it returns a
        /// not-authorized response, unlike the other session checks in this class, which return
        /// not-in-session.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseAdminFarmDetails> GetAdminFarmDetails(string prmGatewayName)
        {
            clsHelper_ServiceResponse<clsResponseAdminFarmDetails>.Factory fctResponse = new clsHelper_ServiceResponse<clsResponseAdminFarmDetails>.Factory();
            clsHelper_ServiceResponse<clsResponseAdminFarmDetails> retServiceResponse = null;
            clsResponseAdminFarmDetails rspnAdmFrmDtls = null;
            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        // The current user comes from the Web singleton's session state; null
                        // means the request has no valid session.
                        if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            rspnAdmFrmDtls = clsGlobals.WebDBObj.GetAdminFarmDetails(prmGatewayName);
                            retServiceResponse = fctResponse.CreateResponse(rspnAdmFrmDtls);
                        }
                        else
                            retServiceResponse = fctResponse.CreateNotAuthorizeResponse("you are not authorized to do this action.");//creates a response according to the mode output

                        break;
                    case eRuntimeModes.Gateway:

                        break;
                    case eRuntimeModes.HardwareTest:

                        break;
                }

                // Gateway and HardwareTest modes leave the response null, so they fall to this
                // line and get a normal response wrapping null details.
                if (retServiceResponse == null)
                    retServiceResponse = fctResponse.CreateResponse(rspnAdmFrmDtls);



            }
            catch (Exception e)
            {
                string strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.GetAdminFarms");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }

        #region only website services

        /// <summary>
        /// Builds the unified dashboard data for the current user from the site controllers' info.
        /// In Gateway mode the source is the local requests manager. In Web mode it is the gateway
        /// object the user is connected to, converted by that gateway's own command helpers.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseUnifiedDashboardData> GetSiteControllersInfo()
        {
            clsHelper_ServiceResponse<clsResponseUnifiedDashboardData>.Factory fctResponse = new clsHelper_ServiceResponse<clsResponseUnifiedDashboardData>.Factory();

            clsHelper_ServiceResponse<clsResponseUnifiedDashboardData> retServiceResponse;
            string strMessageDetails = "";

            try
            {
                clsResponseUnifiedDashboardData responseDash = null;
                clsResponseError resError = null;
                clsFarmUser CurrUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        // Without a current user, CurrUser stays null and the method returns a
                        // not-in-session response below.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            CurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            responseDash = clsRNBLAPI_Gateway.CommandHelpers.ConvertUnifiedDashboard(clsGlobals.GatewayRequestsManagerObj.SiteControllersInfo , CurrUser);
                        }
                        break;
                    case eRuntimeModes.Web:
                         
                        if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            CurrUser = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // A logged-in Web user with no connected gateway still gets a normal
                            // response, but its dashboard data is null. That is because CurrUser
                            // is already set at this point.
                            if(BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null)
                                responseDash = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CommandHelpers.ConvertUnifiedDashboard(BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.SiteControllersInfo, CurrUser);
                        }

                        break;
                    case eRuntimeModes.HardwareTest:
                        break;
                }
                //creates a response according to the mode output
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.HardwareTest || CurrUser != null)
                {
                    retServiceResponse = fctResponse.CreateResponse(responseDash);
                    retServiceResponse.ErrorObj = resError;
                }
                else
                    retServiceResponse = fctResponse.CreateNotInSessionResponse(string.Empty);
                ;
            }
            catch (Exception e)
            {
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.GetSiteControllersInfo");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }

        #endregion

        #endregion 

        #endregion

        #region Web 
        #region gateway Management - only in web


        /// <summary>
        /// Saves gateway settings. In every mode the result starts as a save response with id 0 and
        /// an empty notification list, so notifications can be appended to it.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveGatewayInfo(clsGatewayInfo prmGatewayInfo)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory fctResponse = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> retServiceResponse;
            string strMessageDetails = "";
            try
            {
                clsHelper_ServiceSaveReponse callResponses = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
                clsResponseError resError = null;
                clsFarmUser CurrUser = null;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    // HardwareTest returns a normal response carrying one "invalid operation"
                    // notification rather than an error response.
                    case eRuntimeModes.HardwareTest:
                        callResponses.lstValidationNotifications.Add(new clsValidationNotification() { Message = "invalid operation !" });

                        break;
                    case eRuntimeModes.Gateway:
                        // In Gateway mode the settings are saved locally and then sent on to the
                        // web side, in that order. The returned save response stays the initial
                        // one, with id 0 and no notifications, whatever those calls do.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            CurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            clsGlobals.GatewayRequestsManagerObj.SaveGateway(prmGatewayInfo);
                            clsGlobals.GatewayRequestsManagerObj.SendGatewayDataToWeb();
                        }
                        break;
                    case eRuntimeModes.Web:
                        if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            CurrUser = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // The Web save passes an empty gateway code to replace, the current
                            // user's ID, a null account list and false. The result replaces the
                            // initial response, so its validity and notifications reach the
                            // caller.
                            callResponses = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.SaveGatewayInfo(prmGatewayInfo, string.Empty, CurrUser.ID, null, false);
                            // Only after a valid save is the connected gateway's cached
                            // GatewayInfo replaced with the submitted object. This keeps later
                            // commands through those command helpers in step with what was just
                            // stored.
                            if (callResponses.isValid &&
                                BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null)
                            {
                                BaseClasses.clsGatewayConnections gtwyCon = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;
                                if (gtwyCon != null && gtwyCon.CommandHelpers != null)
                                {
                                    gtwyCon.CommandHelpers.GatewayInfo = prmGatewayInfo;
                                }
                            }
                        }
                        break;
                }
                //creates a response according to the mode output
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.HardwareTest || CurrUser != null)
                {
                    retServiceResponse = fctResponse.CreateResponse(callResponses);
                    retServiceResponse.ErrorObj = resError;
                }
                else
                    retServiceResponse = fctResponse.CreateNotInSessionResponse(string.Empty);
                ;

            }
            catch (Exception e)
            {
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.SaveGatewayInfo");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }

        /// <summary>
        /// Registers a gateway from the activation flow instead of a logged-in session. The caller
        /// is identified by prmActivationUserToken, which must map to a cached farm user. Only Web
        /// mode does anything. Other modes return the initial response with id 0 and no
        /// notifications. The return type is the bare save response, not the envelope used
        /// elsewhere.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceSaveReponse RegisterGatewayToWeb(clsGatewayInfo prmGatewayInfo, string prmGatewayCodeToRepalce, string prmActivationUserToken, List<int> prmLstAccountIDs)
        {
            var response = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
            try
            {
                eRuntimeModes currRuntimeMode = clsMngStat_AppSettings.RuntimeMode;

                switch (currRuntimeMode)
                {
                    case eRuntimeModes.Web:
                        clsFarmUser CurrUser = null;

                        // A blank token, or one absent from HttpRuntime.Cache, adds a notification
                        // keyed by FieldName, a resource key, rather than by Message.
                        if (string.IsNullOrWhiteSpace(prmActivationUserToken) || HttpRuntime.Cache[prmActivationUserToken] == null)
                        { response.lstValidationNotifications.Add(new clsValidationNotification() { FieldName = "AP_Activation_Invalid_Activation_User_Token" }); }
                        else
                        {
                            // The cached entry is read with "as", so an entry of another type
                            // leaves CurrUser null.
                            CurrUser = HttpRuntime.Cache[prmActivationUserToken] as clsFarmUser;
                            // At least one account ID is required; a null list and an empty list
                            // are both rejected with the same notification.
                            if (prmLstAccountIDs == null || prmLstAccountIDs.Count == 0)
                            { response.lstValidationNotifications.Add(new clsValidationNotification() { FieldName = "AP_Activation_No_Account_Assigned_To_Farm" }); }
                        }

                        // Registration runs only when neither check above added a notification.
                        // The save runs first, and its objID, the stored gateway's id, feeds the
                        // web-database registration. The second call's result then replaces the
                        // response, so the caller sees the last step that ran.
                        if (response.isValid)
                        {
                            response = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.SaveGatewayInfo(prmGatewayInfo, prmGatewayCodeToRepalce, CurrUser.ID, prmLstAccountIDs, false);
                            if (response.isValid)
                                response = clsGlobals.WebDBObj.RegisterGatewayToWeb(response.objID, prmActivationUserToken, prmLstAccountIDs);
                        }

                        break;
                }
            }
            catch (Exception e)
            {
                // On any exception the partial result is discarded. A fresh response carries the
                // logged message details as its single notification Message.
                string strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.RegisterGatewayToWeb");
                response = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
                response.lstValidationNotifications.Add(new clsValidationNotification() { Message = strMessageDetails });
            }

            return response;

        }

        #endregion
        #region only web

        /// <summary>
        /// Logs the current user out. In Gateway mode this is a single call with the manager's
        /// current user token. In Web mode the token comes from the "userToken" request header, and
        /// the method returns false when that header is blank or its token is not in
        /// HttpRuntime.Cache.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> Logout()
        {
            clsHelper_ServiceResponse<bool>.Factory fctResponse = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> retServiceResponse = null;
            string strMessageDetails = "";
            try
            {
                // This stays false unless a logout branch actually runs, so a missing session
                // yields a normal response wrapping false, not an error.
                bool callResponse = false;
                clsResponseError resError = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:                        
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            clsFarmUser.Logout(clsGlobals.GatewayRequestsManagerObj.CurrUser.UserToken);
                            callResponse = true;
                        }
                        break;
                    case eRuntimeModes.Web:

                        // Each link of the HttpContext chain is checked before the header is read,
                        // so the code never dereferences a null request or header collection.
                        if (HttpRuntime.Cache != null && HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null
                            && !string.IsNullOrWhiteSpace(HttpContext.Current.Request.Headers["userToken"])
                            && HttpRuntime.Cache[HttpContext.Current.Request.Headers["userToken"]] != null)
                        {
                            // This inner try catches failures in the Web logout steps and stores
                            // an exception response. The null check at the end then keeps that
                            // response instead of overwriting it with a plain result.
                            try
                            {
                                if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                                {
                                    // The order is: drop the server session for the token, log the
                                    // farm user out, then, if possible, tell the connected
                                    // gateway. callResponse is set to true before the gateway
                                    // call, so a failure there still leaves true, but the
                                    // exception response set in the catch is what gets returned.
                                    clsMngStat_UsersSessions.RemoveUserSession(HttpContext.Current.Request.Headers["userToken"], true);
                                    clsFarmUser.Logout(HttpContext.Current.Request.Headers["userToken"]);
                                    callResponse = true;

                                    // The gateway is notified only when both a client and a
                                    // gateway object exist and the gateway reports itself
                                    // connected. Otherwise the logout stays local to the web side.
                                    if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null && BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected)
                                    {
                                        // The request carries the "Logout" command name, the same
                                        // user token and the current user's name. It is written to
                                        // the log before the client call, so the attempt is
                                        // recorded even if the call throws.
                                        var requestObj = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<string>("Logout", HttpContext.Current.Request.Headers["userToken"], null, null, BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser.UserName);

                                        BaseClasses.clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Logout -> Before call gateway method", eLogActionType.GATEWAY_LOGOUT_REQUEST, requestObj);
                                        BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Logout(requestObj);
                                    }
                                }

                            }
                            catch (Exception e)
                            {
                                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.Logout");
                                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
                            }
                        }
                        break;
                    case eRuntimeModes.HardwareTest:
                        break;
                }

                // Null here means no inner exception occurred, so the boolean result is wrapped
                // normally.
                if (retServiceResponse == null)
                {
                    retServiceResponse = fctResponse.CreateResponse(callResponse);
                    retServiceResponse.ErrorObj = resError;
                }
            }
            catch (Exception e)
            {
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.Logout");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }
            return retServiceResponse;
        }

        /// <summary>
        /// Connects the logged-in Web user to a gateway chosen by code and alias name, passing the
        /// client language from clsGlobals for the session. Other modes skip the switch.
        /// HardwareTest then gets a normal response with a null result, and Gateway gets
        /// not-in-session because CurrUser stays null.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> ConnectToGateway(string prmGatewayCode, string prmGatewayAliasName)
        {
            clsHelper_ServiceResponse<clsCheckLoginResult>.Factory fctResponse = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            clsHelper_ServiceResponse<clsCheckLoginResult> retServiceResponse;
            string strMessageDetails = "";
            try
            {
                clsCheckLoginResult callResponse = null;
                clsResponseError resError = null;
                // The language is read before the switch, so it is read in every mode even though
                // only Web uses it.
                string sessionLanguageName = clsGlobals.ClientLanguageName;
                clsFarmUser CurrUser = null;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        if (BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            CurrUser = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            callResponse = BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.ConnectToGateway(CurrUser, prmGatewayCode, prmGatewayAliasName, sessionLanguageName); 
                        }

                        break;
                }

                // A Web user whose connection attempt fails still gets a normal response; any
                // failure details are whatever the manager placed in the result it returned.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.HardwareTest || CurrUser != null)
                {
                    retServiceResponse = fctResponse.CreateResponse(callResponse);
                    retServiceResponse.ErrorObj = resError;
                }
                else
                    retServiceResponse = fctResponse.CreateNotInSessionResponse(string.Empty);
                    
            }
            catch (Exception e)
            {
                strMessageDetails = clsGlobals.LogManagerObj.AddExceptionMessageToLog(e, "AllServices.ConnectToGateway");
                retServiceResponse = fctResponse.CreateExceptionResponse(0, strMessageDetails);
            }

            return retServiceResponse;
        }
        #endregion
        #endregion
    }
}
