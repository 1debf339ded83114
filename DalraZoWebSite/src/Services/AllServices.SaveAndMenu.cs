/*
 * Exposes two POST web operations: one saves changed command data for a house and room, and the
 * other fetches a menu for a house. Each one picks a path by the configured runtime mode. In CS
 * mode the call goes straight to clsSvc_RNBL. In Gateway mode it goes to clsSvc_RNBL_Gateway only
 * when a current user exists. In Web mode it is forwarded to the user's connected gateway client,
 * and the method blocks on WaitForGatewayReponse for the matching request ID. Both methods take
 * the optional "connectionId" header as the token and wrap the outcome through the same factory.
 */
#region Using Directives

using Velvono.Interfaces.Models;
using System;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.ServiceModel.Activation;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Extentions;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Contract.Enums;
using DalraZo.GatewayBL;

#endregion Using Directives

namespace DalraZo.WebSite.Services
{
    /// <summary>
    ///This class provides all public services
    /// </summary>
    public partial class AllServices
    {
        #region RNBL Web Services

        #region SaveCommandData Services
        /// <summary>
        /// Saves grid changes for one command. The result is a normal response in CS mode or when a
        /// current user was found, a not-in-session response otherwise, and an exception response
        /// after logging anything thrown.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseSaveData> RNBL_SaveCommandData(clsSaveCommandDataParams prmSaveCommandDataParams)
        {
            // The factory builds every return value, so each path ends in one of its three
            // response kinds.
            clsHelper_ServiceResponse<clsResponseSaveData>.Factory objFactory = new clsHelper_ServiceResponse<clsResponseSaveData>.Factory();
            clsHelper_ServiceResponse<clsResponseSaveData> objReturnData;

            // These defaults matter when a user exists but no call is made, as with a disconnected
            // gateway in Web mode: the caller then gets the clsResponseSaveData(false) result and
            // this empty error object, not null.
            clsResponseError objResponseError = new clsResponseError();
            clsResponseSaveData objResultsResponse = new clsResponseSaveData(false);

            string strExceptionMessage = "";

            try
            {
                // Stays null unless the Gateway or Web branch finds a current user, and the final
                // check reads it to decide the session state.
                clsFarmUser objCurrUser = null;

                // The client's language index is passed here but is overwritten from clsGlobals in
                // the CS and Gateway branches, so it survives only in Web mode.
                SaveCallArguments objSaveCallArguments = new SaveCallArguments(null,
                                                                               "controller",
                                                                               prmSaveCommandDataParams.HouseNumber,
                                                                               prmSaveCommandDataParams.RoomNumber,
                                                                               prmSaveCommandDataParams.CommandID,
                                                                               null,
                                                                               prmSaveCommandDataParams.ClientLanguageIndex);

                objSaveCallArguments.TargetRoomNumber = prmSaveCommandDataParams.RoomNumber;

                // The chain guards against a missing HTTP context, request or header. When any of
                // them is absent, TokenID is left as the constructor set it.
                if (
                    System.Web.HttpContext.Current != null
                    && System.Web.HttpContext.Current.Request != null
                    && System.Web.HttpContext.Current.Request.Headers["connectionId"] != null
                    )
                {
                    objSaveCallArguments.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }

                // A mode value matching no case skips every branch and leaves objCurrUser null, so
                // the result is the not-in-session response.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.CS:

                        // Only the CS and Gateway branches refresh the last-activity time; Web
                        // mode does not touch it here.
                        clsGlobals.LastUserActivityDT = DateTime.Now;

                        objSaveCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                        // The out parameter replaces the empty default error object with whatever
                        // the service reports.
                        objResultsResponse = clsSvc_RNBL.SaveCommandData(objSaveCallArguments, prmSaveCommandDataParams.DicGridDataChanges, prmSaveCommandDataParams.IsSetPointCommand, out objResponseError);

                        break;

                    case eRuntimeModes.Gateway:

                        clsGlobals.LastUserActivityDT = DateTime.Now;

                        // With no current user, nothing is called and objCurrUser stays null,
                        // which later yields the not-in-session response.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            // The request object is built before the call and passed as its last
                            // argument, keyed by house number and command ID.
                            clsGatewayRequest<clsSaveCommandDataParams> objGatewayRequest = clsGlobals.GatewayRequestsManagerObj.CreateNewGatewayRequestObj<clsSaveCommandDataParams>("SaveCommandData", prmSaveCommandDataParams, prmSaveCommandDataParams.HouseNumber, prmSaveCommandDataParams.CommandID);

                            objCurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            objSaveCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                            // Unlike the CS path, this call also receives the send-to-all flag,
                            // the list of houses and the user's unit converter settings.
                            objResultsResponse = clsSvc_RNBL_Gateway.SaveCommandData(objSaveCallArguments,
                                                                                    prmSaveCommandDataParams.DicGridDataChanges,
                                                                                    prmSaveCommandDataParams.IsSetPointCommand,
                                                                                    prmSaveCommandDataParams.IsSendToAll,
                                                                                    prmSaveCommandDataParams.LstHouseNumbers,
                                                                                    clsGlobals.GatewayRequestsManagerObj.CurrUser.UnitConverterSettings,
                                                                                    out objResponseError,
                                                                                    objGatewayRequest);
                        }

                        break;

                    case eRuntimeModes.Web:

                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            objCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // The token and unit settings are written onto the incoming parameter
                            // object, because that object is what travels inside the gateway
                            // request.
                            prmSaveCommandDataParams.UserToken = objSaveCallArguments.TokenID;
                            prmSaveCommandDataParams.UserUnitSettings = clsMngIns_GatewaysRequests_Web.Instace.CurrUser.UnitConverterSettings;

                            // All three conditions must hold. If any fails, objCurrUser is already
                            // set, so the caller gets a normal response holding the defaults.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null
                                && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected                                
                                && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                            {
                                // The language name is set only when the request will really be
                                // sent.
                                prmSaveCommandDataParams.LanguageName = clsGlobals.ClientLanguageName;

                                clsGatewayRequest<clsSaveCommandDataParams> objGatewayRequest =
                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj("SaveCommandData", prmSaveCommandDataParams, prmSaveCommandDataParams.HouseNumber, prmSaveCommandDataParams.CommandID);

                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_SaveCommandData -> Before call gateway method", eLogActionType.Web_CommandData_BeforeCalltoGatewayMethod, objGatewayRequest);

                                // The send does not return the result; it arrives separately and
                                // is collected by the wait below.
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.SaveCommandData(objGatewayRequest);

                                // The wait matches the reply by SpecificGatewayRequestID. A null
                                // reply leaves the default result and error in place.
                                clsGatewayResponse<clsResponseSaveData> objGatewayResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsResponseSaveData>(
                                                                                                     clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj,
                                                                                                     objGatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);

                                if (objGatewayResponse != null)
                                {
                                    objResponseError = objGatewayResponse.ErrorObj;

                                    objResultsResponse = objGatewayResponse.ResultsObj;
                                }

                                // Completion is logged even when the reply is null, with the null
                                // response object passed to the log.
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_SaveCommandData -> Complete Process", eLogActionType.Web_CommandData_CompleteProcess, objGatewayResponse);
                            }
                        }

                        break;
                }

                // CS mode needs no user, so it always gets a normal response; the other modes need
                // the user found above.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.CS
                   || objCurrUser != null)
                {
                    objReturnData = objFactory.CreateResponse(objResultsResponse);
                    objReturnData.ErrorObj = objResponseError;
                }
                else
                {
                    // No user in Gateway or Web mode means the session is treated as missing, and
                    // the response carries an empty message.
                    objReturnData = objFactory.CreateNotInSessionResponse(string.Empty);
                }

            }
            catch (Exception ex)
            {
                // The log call returns the message text, which is placed in the exception response
                // with code 0.
                strExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.RNBL_SaveCommandData");

                objReturnData = objFactory.CreateExceptionResponse(0, strExceptionMessage);
            }

            return objReturnData;
        }
        #endregion SaveCommandData Services

        #region GetMenu Services

        /// <summary>
        /// Fetches the controller menu for a house. It follows the same mode dispatch and response
        /// rules as the save operation, with two differences: its defaults are null, and it does
        /// not refresh the last-activity time.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMenuItem> RNBL_GetMenu(clsGetMenuParams prmGetMenuParams)
        {
            clsHelper_ServiceResponse<clsMenuItem>.Factory objFactory = new clsHelper_ServiceResponse<clsMenuItem>.Factory();
            clsHelper_ServiceResponse<clsMenuItem> objReturnData;

            string strExceptionMessage = "";

            try
            {
                // Both start as null, so a Web user with no connected gateway gets a normal
                // response that wraps a null menu and a null error.
                clsResponseError objResponseError = null;
                clsMenuItem objResultsResponse = null;

                clsFarmUser objCurrUser = null;

                // The room number is not a constructor argument here, so the target room is set
                // right after.
                GetControllerMenuLayoutCallArguments objGetControllerMenuLayoutCallArguments = new GetControllerMenuLayoutCallArguments(null,
                                                                                                          "controller",
                                                                                                           prmGetMenuParams.HouseNumber,
                                                                                                           prmGetMenuParams.ClientLanguageIndex);
                objGetControllerMenuLayoutCallArguments.TargetRoomNumber = prmGetMenuParams.RoomNumber;

                // A missing context, request or header leaves TokenID untouched, as in the save
                // operation.
                if (
                   System.Web.HttpContext.Current != null
                    && System.Web.HttpContext.Current.Request != null
                    && System.Web.HttpContext.Current.Request.Headers["connectionId"] != null
                    )
                {
                    objGetControllerMenuLayoutCallArguments.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }

                // As in the save operation, an unmatched mode falls through to the not-in-session
                // response.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.CS:

                        objGetControllerMenuLayoutCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                        objResultsResponse = clsSvc_RNBL.GetMenu(objGetControllerMenuLayoutCallArguments);

                        break;

                    case eRuntimeModes.Gateway:

                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            objCurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                            objGetControllerMenuLayoutCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                            // The language index is stored on the shared current-user object, so
                            // the change outlives this call.
                            objCurrUser.ClientLanguageIndex = objGetControllerMenuLayoutCallArguments.ClientLanguageIndex;

                            objResultsResponse = clsSvc_RNBL_Gateway.GetMenu(objGetControllerMenuLayoutCallArguments);
                        }

                        break;

                    case eRuntimeModes.Web:

                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            objCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // The token and language name are copied onto the incoming parameters
                            // before any connectivity check, so they are set even when nothing is
                            // sent.
                            prmGetMenuParams.UserToken = objGetControllerMenuLayoutCallArguments.TokenID;
                            prmGetMenuParams.LanguageName = clsGlobals.ClientLanguageName;

                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null
                                && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected
                                && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                            {
                                // Keeping one local reference means the request is created from,
                                // and waited on against, the same connection object.
                                clsGatewayConnections objConnectedGatewayObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;

                                // Unlike the save request, this one is keyed only by house number,
                                // with no command ID.
                                clsGatewayRequest<clsGetMenuParams> objGatewayRequest =
                                    objConnectedGatewayObj.CreateNewWebRequestObj("GetMenu", prmGetMenuParams, prmGetMenuParams.HouseNumber);

                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> RNBL_GetMenu -> Before call gateway method", eLogActionType.Web_GetMenu_BeforeCalltoGatewayMethod, objGatewayRequest);

                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetMenu(objGatewayRequest);

                                // A null reply keeps the null defaults, which are then wrapped as
                                // a normal response.
                                clsGatewayResponse<clsMenuItem> objGatewayResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsMenuItem>(
                                                                                           objConnectedGatewayObj,
                                                                                           objGatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);

                                if (objGatewayResponse != null)
                                {
                                    objResponseError = objGatewayResponse.ErrorObj;

                                    objResultsResponse = objGatewayResponse.ResultsObj;
                                }

                                // The completion entry is written whether or not a reply arrived.
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> RNBL_GetMenu -> Complete Process", eLogActionType.Web_GetMenu_CompleteProcess, objGatewayResponse);
                            }
                        }

                        break;
                }

                // A menu response is normal only for CS mode or a found user. Otherwise the caller
                // is told it is not in session.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.CS
                    || objCurrUser != null)
                {
                    objReturnData = objFactory.CreateResponse(objResultsResponse);
                    objReturnData.ErrorObj = objResponseError;
                }
                else
                {
                    objReturnData = objFactory.CreateNotInSessionResponse(string.Empty);
                }

            }
            catch (Exception ex)
            {
                // Any exception, including one from the gateway send or the wait, is logged under
                // this method's name and returned with code 0.
                strExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.RNBL_GetMenu");

                objReturnData = objFactory.CreateExceptionResponse(0, strExceptionMessage);
            }

            return objReturnData;
        }

        #endregion GetMenu Services
        #endregion RNBL Web Services

    }

}
