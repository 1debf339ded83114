/*
 * Two POST service operations let the client ask for a field's allowed minimum and maximum and
 * check a value against the field's rules, both for a command row in a house or room. Each one
 * builds call arguments from the posted parameters, takes the caller's token from the
 * "connectionId" request header, and then works according to the configured runtime mode.
 * Simulator mode calls the local RNBL service directly. Gateway mode calls the gateway service
 * with the current user's unit settings and a new gateway request object. Web mode sends the
 * request to the user's connected gateway client and blocks until the matching reply arrives. The
 * result is wrapped as a normal, not-in-session or exception response, and the code reads and
 * writes shared state in clsGlobals and the web gateway manager singleton.
 */
using Velvono.Interfaces.Models;
using Velvono.Interfaces.Models.Services;
using System;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.GatewayBL;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Services;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        /// <summary>
        /// Returns the min/max range for FieldName. A normal response is built only in Simulator
        /// mode or when a current user is found; otherwise the client gets a not-in-session
        /// response.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
        BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        #region GetMinMaxValue
        public clsHelper_ServiceResponse<clsNumricMinMaxValueObject> RNBL_GetMinMaxValue(clsGetMinMaxValueParams prmGetMinMaxValueParams)
        {
            // One factory builds every response this method can return: normal, not-in-session and
            // exception.
            clsHelper_ServiceResponse<clsNumricMinMaxValueObject>.Factory ResponseFactory = new clsHelper_ServiceResponse<clsNumricMinMaxValueObject>.Factory();
            clsHelper_ServiceResponse<clsNumricMinMaxValueObject> ServiceResponse;
            // Starts as an empty error object, and only the Web branch replaces it with the
            // gateway's error, so Simulator and Gateway responses carry this default.
            clsResponseError ResponseError = new clsResponseError();

            // Starts as an empty object rather than null, so a Web user whose gateway is not
            // connected still receives an empty range payload.
            clsNumricMinMaxValueObject ResultsObj = new clsNumricMinMaxValueObject();

            string ErrorMessage = "";

            try
            {
                // Stays null unless the Gateway or Web branch finds a current user, and that
                // decides between a normal and a not-in-session response.
                clsFarmUser CurrUser = null;

                // The language index from the parameters is overwritten with the global index in
                // the Simulator and Gateway branches.
                GetMinMaxCallArguments CallArguments = new GetMinMaxCallArguments("controller", prmGetMinMaxValueParams.HouseNumber, prmGetMinMaxValueParams.CommandID, prmGetMinMaxValueParams.RowNum, 0, null, prmGetMinMaxValueParams.ClientLanguageIndex);
                CallArguments.TargetRoomNumber = prmGetMinMaxValueParams.RoomNumber;

                // Every step of the header lookup is null-guarded, so a request without the
                // header, or with no HTTP context, keeps the constructor's TokenID.
                if ((System.Web.HttpContext.Current != null) && (System.Web.HttpContext.Current.Request != null) && (System.Web.HttpContext.Current.Request.Headers["connectionId"] != null))
                {
                    CallArguments.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }

                // Any runtime mode not listed leaves CurrUser null, which ends in a not-in-session
                // response.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Simulator:
                        {
                            //Set language for RNBL call
                            clsRNBLAPI.TouchUser.Language = clsGlobals.ClientLanguageName;

                            // Records user activity. The Web branch does not update this
                            // timestamp.
                            clsGlobals.LastUserActivityDT = System.DateTime.Now;

                            CallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                            ResultsObj = clsSvc_RNBL.GetMinMaxValue(CallArguments, prmGetMinMaxValueParams.FieldName);

                            break;
                        }
                    case eRuntimeModes.Gateway:
                        {
                            clsGlobals.LastUserActivityDT = System.DateTime.Now;

                            // With no current user, nothing is called, and the response becomes
                            // not-in-session.
                            if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                            {
                                // The request object is created before CurrUser is set and is
                                // passed through to the gateway service call.
                                clsGatewayRequest<clsGetMinMaxValueParams> GatewayRequestObj = clsGlobals.GatewayRequestsManagerObj.CreateNewGatewayRequestObj<clsGetMinMaxValueParams>("GetMinMaxValue", prmGetMinMaxValueParams, prmGetMinMaxValueParams.HouseNumber, prmGetMinMaxValueParams.CommandID);
                                CurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                                CallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                                ResultsObj = clsSvc_RNBL_Gateway.GetMinMaxValue(CallArguments, prmGetMinMaxValueParams.FieldName, clsGlobals.GatewayRequestsManagerObj.CurrUser.UnitConverterSettings, GatewayRequestObj);
                            }

                            break;
                        }
                    case eRuntimeModes.Web:
                        {
                            // Web mode takes the user from the singleton web gateway manager
                            // instead of clsGlobals.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                CurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                                // These assignments change the posted parameter object in place
                                // before it is wrapped into the web request, so the gateway
                                // receives the token, unit settings and language name.
                                prmGetMinMaxValueParams.UserToken = CallArguments.TokenID;
                                prmGetMinMaxValueParams.UserUnitSettings = CurrUser.UnitConverterSettings;
                                prmGetMinMaxValueParams.LanguageName = clsGlobals.ClientLanguageName;

                                // All three conditions must hold. If any fails, the user is still
                                // set, so the response is normal but holds the empty ResultsObj
                                // and the default error.
                                if (((clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected)) && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                                {
                                    clsGatewayRequest<clsGetMinMaxValueParams> GatewayRequestObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsGetMinMaxValueParams>("GetMinMaxValue", prmGetMinMaxValueParams, prmGetMinMaxValueParams.HouseNumber, prmGetMinMaxValueParams.CommandID);

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_GetMinMaxValue -> Before call gateway method", eLogActionType.MinMaxValueWeb_BeforeCallGatewayMethod, GatewayRequestObj);

                                    // The request must be sent before waiting, because the wait
                                    // below matches the reply by this request's
                                    // SpecificGatewayRequestID.
                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetMinMaxValue(GatewayRequestObj);

                                    // Blocks this service thread until the gateway answers the
                                    // request with this ID.
                                    var GatewayResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsNumricMinMaxValueObject>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, GatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);

                                    ResponseError = GatewayResponse.ErrorObj;
                                    ResultsObj = GatewayResponse.ResultsObj;

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_GetMinMaxValue -> Complete Process", eLogActionType.MinMaxValueWeb_CompleteProcess, GatewayResponse);
                                }
                            }

                            break;
                        }
                }

                // Simulator mode always gets a normal response, even though CurrUser is never set
                // there.
                if ((clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Simulator) || (CurrUser != null))
                {
                    ServiceResponse = ResponseFactory.CreateResponse(ResultsObj);
                    ServiceResponse.ErrorObj = ResponseError;
                }
                else
                {
                    ServiceResponse = ResponseFactory.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception Exceptionobj)
            {
                // The logger returns the message text, and that text is sent back in the exception
                // response with code 0.
                ErrorMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(Exceptionobj, "AllServices.RNBL_GetMinMaxValue");

                ServiceResponse = ResponseFactory.CreateExceptionResponse(0, ErrorMessage);
            }

            return ServiceResponse;
        }
        #endregion


        #region CheckValidition
        /// <summary>
        /// Checks whether Value is valid for FieldName, with the same mode routing, session check
        /// and error handling as RNBL_GetMinMaxValue. Outside Simulator mode, the result is also
        /// prepared for display before it is returned.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST",
        BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseCommandData> RNBL_CheckValidition(clsCheckValiditionParams prmCheckValiditionParams)
        {
            clsHelper_ServiceResponse<clsResponseCommandData>.Factory ResponseFactory = new clsHelper_ServiceResponse<clsResponseCommandData>.Factory();
            clsHelper_ServiceResponse<clsResponseCommandData> ServiceResponse;
            clsResponseError ResponseError = new clsResponseError();
            // Starts as null, unlike ResultsObj above, so a Web user with a disconnected gateway
            // gets a normal response with a null payload.
            clsResponseCommandData ResponseCommandData = null;

            string ErrorMessage = "";

            try
            {
                clsFarmUser CurrUser = null;

                // Unlike the min/max arguments, these also carry the value to be checked.
                CheckValidationCallArguments CallArguments = new CheckValidationCallArguments("controller", prmCheckValiditionParams.HouseNumber, prmCheckValiditionParams.CommandID, prmCheckValiditionParams.Value, prmCheckValiditionParams.RowNum, 0, null, prmCheckValiditionParams.ClientLanguageIndex);
                CallArguments.TargetRoomNumber = prmCheckValiditionParams.RoomNumber;

                // Same guarded header read as above. Without it, TokenID keeps the constructor's
                // value.
                if ((System.Web.HttpContext.Current != null) && (System.Web.HttpContext.Current.Request != null) && (System.Web.HttpContext.Current.Request.Headers["connectionId"] != null))
                {
                    CallArguments.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Simulator:
                        {
                            //Set language for RNBL call
                            clsRNBLAPI.TouchUser.Language = clsGlobals.ClientLanguageName;

                            clsGlobals.LastUserActivityDT = System.DateTime.Now;

                            // The global language index replaces the one sent in the parameters.
                            CallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                            ResponseCommandData = clsSvc_RNBL.CheckValidition(CallArguments, prmCheckValiditionParams.FieldName);

                            break;
                        }
                    case eRuntimeModes.Gateway:
                        {
                            clsGlobals.LastUserActivityDT = System.DateTime.Now;

                            // With no gateway user, no check is made, and the response becomes
                            // not-in-session.
                            if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                            {
                                clsGatewayRequest<clsCheckValiditionParams> GatewayRequestObj = clsGlobals.GatewayRequestsManagerObj.CreateNewGatewayRequestObj<clsCheckValiditionParams>("CheckValidition", prmCheckValiditionParams, prmCheckValiditionParams.HouseNumber, prmCheckValiditionParams.CommandID);
                                CurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                                CallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                                ResponseCommandData = clsSvc_RNBL_Gateway.CheckValidition(CallArguments, prmCheckValiditionParams.FieldName, clsGlobals.GatewayRequestsManagerObj.CurrUser.UnitConverterSettings, GatewayRequestObj);
                            }

                            break;
                        }
                    case eRuntimeModes.Web:
                        {
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                CurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                                // The parameter object is changed in place so the web request
                                // built below carries the token, unit settings and language.
                                prmCheckValiditionParams.UserToken = CallArguments.TokenID;
                                prmCheckValiditionParams.UserUnitSettings = CurrUser.UnitConverterSettings;
                                prmCheckValiditionParams.LanguageName = clsGlobals.ClientLanguageName;

                                // If the gateway is missing or disconnected, ResponseCommandData
                                // stays null while CurrUser is set.
                                if (((clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected)) && (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                                {
                                    clsGatewayRequest<clsCheckValiditionParams> GatewayRequestObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsCheckValiditionParams>("CheckValidition", prmCheckValiditionParams, prmCheckValiditionParams.HouseNumber, prmCheckValiditionParams.CommandID);

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_CheckValidition -> Before call gateway method", eLogActionType.CheckValiditionWeb_BeforeCallGatewayMethod, GatewayRequestObj);

                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.CheckValidition(GatewayRequestObj);

                                    // Waits for the reply whose ID matches the request just sent,
                                    // so this call must come after CheckValidition above.
                                    var GatewayResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsResponseCommandData>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, GatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);

                                    ResponseError = GatewayResponse.ErrorObj;
                                    ResponseCommandData = GatewayResponse.ResultsObj;

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> RNBL_CheckValidition -> Complete Process", eLogActionType.CheckValiditionWeb_CompleteProcess, GatewayResponse);
                                }
                            }

                            break;
                        }
                }

                if ((clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Simulator) || (CurrUser != null))
                {
                    // Simulator results go back as they are. Results from the other modes pass
                    // through the command helpers first.
                    if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.Simulator)
                    {
                        var CommandHelpersObj = clsGlobals.CurrCommandHelpers;

                        // The preparation is skipped when there are no helpers or no result, which
                        // is the case for a Web user with a disconnected gateway.
                        if ((CommandHelpersObj != null) && (ResponseCommandData != null))
                        {
                            // ResponseCommandData is passed by ref, so the helper may replace the
                            // object that goes into the response.
                            CommandHelpersObj.PrepareDataForGUI(prmCheckValiditionParams.HouseNumber, prmCheckValiditionParams.CommandID, ResponseCommandData.IsSetPointCommand, ref ResponseCommandData, CurrUser);
                        }
                    }

                    ServiceResponse = ResponseFactory.CreateResponse(ResponseCommandData);
                    ServiceResponse.ErrorObj = ResponseError;
                }
                else
                {
                    // Reached only in Gateway or Web mode when no current user was found.
                    ServiceResponse = ResponseFactory.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception Exceptionobj)
            {
                // The logged message becomes the text of the exception response.
                ErrorMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(Exceptionobj, "AllServices.RNBL_CheckValidition");

                ServiceResponse = ResponseFactory.CreateExceptionResponse(0, ErrorMessage);
            }

            return ServiceResponse;
        }
        #endregion
    }
}
