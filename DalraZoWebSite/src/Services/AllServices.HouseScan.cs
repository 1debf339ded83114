/*
 * Exposes house-scan operations as WCF POST operations with wrapped request bodies, and every
 * operation wraps its result in a clsHelper_ServiceResponse built by that type's Factory. What
 * each operation does depends on clsMngStat_AppSettings.RuntimeMode. In Gateway mode it answers
 * locally from clsGlobals.GatewayRequestsManagerObj. In Web mode it can forward a named request to
 * the current user's connected gateway, block in WaitForGatewayReponse until the reply with the
 * same SpecificGatewayRequestID arrives, and log the call before and after. Any exception is
 * logged, and the client gets an exception response carrying only the id returned by the log.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using DalraZo.Contract;
using DalraZo.Contract.Collector;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.Services;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {

        /// <summary>
        /// Returns a pair whose key is a flag and whose value is a message. Only TouchController
        /// and Gateway modes fill it in from the shared clsMngStat_LorviNor state, and unlike the
        /// other operations here it never checks for a logged-in user.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<KeyValuePair<bool, string>> CheckIfValidLorviNor()
        {
            clsHelper_ServiceResponse<KeyValuePair<bool, string>>.Factory responseFactory = new clsHelper_ServiceResponse<KeyValuePair<bool, string>>.Factory();
            clsHelper_ServiceResponse<KeyValuePair<bool, string>> response = null;
            // The default pair is (false, null), and it is what every runtime mode other than
            // TouchController and Gateway returns.
            KeyValuePair<bool, string> retPair = new KeyValuePair<bool, string>();
           
            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.TouchController:
                    case eRuntimeModes.Gateway:
                        retPair = new KeyValuePair<bool, string>(true, null);
                        // The error message is tested first. When both an error message and
                        // pending requests exist, the result is (true, message) and the requests
                        // are not reported.
                        if (!string.IsNullOrWhiteSpace(clsMngStat_LorviNor.LorviNorErrorMessage))
                        {
                            retPair =  new KeyValuePair<bool, string>(true,clsMngStat_LorviNor.LorviNorErrorMessage);
                        }
                        else if (clsMngStat_LorviNor.DicLorviNorRequests!=null && clsMngStat_LorviNor.DicLorviNorRequests.Keys.Any())
                        {
                            // Only the value of the first dictionary entry in enumeration order is
                            // returned and its key is dropped. For example, one pending entry with
                            // value "x" yields (false, "x").
                            retPair = new KeyValuePair<bool, string>(false, clsMngStat_LorviNor.DicLorviNorRequests.First().Value); 
                        }
                        break;
                }

                response = responseFactory.CreateResponse(retPair);
            }
            catch (Exception exc)
            {
                // The logger returns an error id, and only that id reaches the client instead of
                // the exception details.
                string errorId = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "AllServices.CheckIfValidLorviNor");
                response = responseFactory.CreateExceptionResponse(0, errorId);
            }

           
            return response;
        }

        /// <summary>
        /// Returns the current scan results for the logged-in user. Gateway mode reads them from
        /// the local requests manager, and Web mode fetches them from the user's connected gateway.
        /// Without a session the client gets a not-in-session response.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsGatewayScanResults> GetHouseScanStatus()
        {
            clsHelper_ServiceResponse<clsGatewayScanResults>.Factory responseFactory = new clsHelper_ServiceResponse<clsGatewayScanResults>.Factory();
            clsHelper_ServiceResponse<clsGatewayScanResults> response;

            try
            {
                // ret stays null whenever no results are fetched, such as Web mode with a user but
                // no usable gateway connection. In that case the client still gets a normal
                // response with null results.
                clsGatewayScanResults ret = null;
                clsResponseError error=null;
                string userLang = clsGlobals.ClientLanguageName;
                clsFarmUser currUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            ret = clsGlobals.GatewayRequestsManagerObj.GatewayScanResults;
                        }
                        break;
                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser ;

                            // All three checks must pass: the gateway object exists, it reports
                            // IsConnected, and the client proxy exists. If any fails, the gateway
                            // call is skipped but currUser is already set, so the session check
                            // below still succeeds.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {

                                // The request carries only the operation name, and its metadata
                                // supplies the id used to match the reply.
                                clsGatewayRequest<string> gatewayRequest = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<string>("GetHouseScanStatus");
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> GetHouseScanStatus -> Before call gateway method", eLogActionType.Web_GetHouseScanStatus_StartProcess_CallGateway_BeforeCallMethod, gatewayRequest);
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetHouseScanStatus(gatewayRequest);
                                // The client call above must be sent before this wait, which
                                // blocks until the gateway's response carrying the same
                                // SpecificGatewayRequestID is returned.
                                clsGatewayResponse<clsGatewayScanResults> response1 = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsGatewayScanResults>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, gatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                // The gateway's error object is passed through to the client
                                // beside its results rather than raised as an exception.
                                error = response1.ErrorObj;
                                ret=response1.ResultsObj;
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> GetHouseScanStatus -> Complete Process", eLogActionType.Web_GetHouseScanStatus_StartProcess_CallGateway_AfterCallMethod, response1);
                            }
                        }
                        break;
                    
                }

                // The switch never sets currUser in WinForms mode, so WinForms is let through
                // explicitly and gets a normal response with null results. In Web or Gateway mode
                // with no current user, currUser stays null and the else branch runs.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.WinForms || currUser != null)
                {
                    response = responseFactory.CreateResponse(ret);
                    response.ErrorObj = error;

                }
                else
                {
                    // The not-in-session response is built with an empty string.
                    response = responseFactory.CreateNotInSessionResponse(String.Empty);
                }

            }
            catch (Exception exc)
            {
                string errorId = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "AllServices.GetHouseScanStatus");
                response = responseFactory.CreateExceptionResponse(0, errorId);
            }

            return response;
        }

        /// <summary>
        /// Asks for the running house scan to be cancelled and reports the boolean outcome. It uses
        /// the same session rule as the other operations.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> CancelHouseScan()
        {
            clsHelper_ServiceResponse<bool>.Factory responseFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> response;
            string errorId = "";
            try
            {
                // false is what the client receives whenever the manager's cancel call is not
                // made.
                bool ret = false;
                clsResponseError error = null;
                string userLang = clsGlobals.ClientLanguageName;
                clsFarmUser currUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            // The request is made only while a user is logged in on the gateway,
                            // and the manager's return value becomes the response payload.
                            ret = clsGlobals.GatewayRequestsManagerObj.CancelHouseScan();
                        }
                        break;
                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                            }
                        }
                        break;

                }

                // WinForms mode or a set currUser gets a normal response, and every other case is
                // answered as not in session.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.WinForms || currUser != null)
                {
                    response = responseFactory.CreateResponse(ret);
                    response.ErrorObj = error;

                }
                else
                {
                    response = responseFactory.CreateNotInSessionResponse(String.Empty);
                }

            }
            catch (Exception exc)
            {
                errorId = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "AllServices.ConnectToGateway");
                response = responseFactory.CreateExceptionResponse(0, errorId);
            }

            return response;
        }


        /// <summary>
        /// Starts the network initialisation with a limit on how many houses to scan and a list of
        /// houses to rescan, and returns a string from the gateway or the local manager. The
        /// client's language is sent along in both modes.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<string> InitializeVelvonoNet(int prmMaxHousesToScan, List<int> prmListOfHousesToRescan)
        {
            clsHelper_ServiceResponse<string>.Factory responseFactory = new clsHelper_ServiceResponse<string>.Factory();
            clsHelper_ServiceResponse<string> response;
            string errorId = "";
            try
            {
                string ret = null;
                clsResponseError error = null;
                // The client's language is read once here and handed to the gateway, either
                // directly or inside the parameter object.
                string userLang = clsGlobals.ClientLanguageName;
                clsFarmUser currUser = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            // In Gateway mode the local manager receives the three values as
                            // separate arguments.
                            ret = clsGlobals.GatewayRequestsManagerObj.InitializeVelvonoNet(userLang, prmMaxHousesToScan, prmListOfHousesToRescan);
                        }
                        break;
                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                                // The three values are packed into one object because a gateway
                                // request carries a single payload.
                                clsInitializeVelvonoNetParams parseObj = new clsInitializeVelvonoNetParams()
                                {
                                    UserLanguage = userLang,
                                    MaxHousesToScan = prmMaxHousesToScan,
                                    ListOfHousesToRescan = prmListOfHousesToRescan
                                };
                                // The operation name passed here selects the gateway method, and
                                // the request's metadata supplies the id matched by the wait
                                // below.
                                clsGatewayRequest<clsInitializeVelvonoNetParams> gatewayRequest = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsInitializeVelvonoNetParams>("InitializeVelvonoNet", parseObj);
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> InitializeVelvonoNet -> Before call gateway method", eLogActionType.Web_InitializeVelvonoNet_StartProcess_CallGateway_BeforeCallMethod, gatewayRequest);
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.InitializeVelvonoNet(gatewayRequest);
                                // This call blocks until the gateway answers the request sent just
                                // above, matched by SpecificGatewayRequestID.
                                clsGatewayResponse<string> response1 = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<string>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, gatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                error = response1.ErrorObj;
                                // When the gateway returns an error, that error object reaches the
                                // client together with whatever result string came back.
                                ret = response1.ResultsObj;
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> InitializeVelvonoNet -> Complete Process", eLogActionType.Web_InitializeVelvonoNet_StartProcess_CallGateway_AfterCallMethod, response1);
                            }
                        }
                        break;

                }

                // The same session rule applies: WinForms mode or a logged-in user gets a normal
                // response, and everything else gets a not-in-session response.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.WinForms || currUser != null)
                {
                    response = responseFactory.CreateResponse(ret);
                    response.ErrorObj = error;

                }
                else
                {
                    response = responseFactory.CreateNotInSessionResponse(String.Empty);
                }

            }
            catch (Exception exc)
            {
                // Exceptions become an exception response that carries the id returned by the
                // logger.
                errorId = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "AllServices.ConnectToGateway");
                response = responseFactory.CreateExceptionResponse(0, errorId);
            }

            return response;
        }
    }

}
