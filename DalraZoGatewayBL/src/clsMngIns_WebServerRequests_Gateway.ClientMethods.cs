/*
 * Registers a handler on one SignalR hub proxy for each request that GatewaysRequestsHub can push
 * to this gateway, and answers each request by invoking a matching Set...Reponse or ..._Response
 * hub method. Every handler passes its work to Task.Factory.StartNew, so the SignalR callback
 * returns at once and several requests can run together over shared state such as GatewayData, the
 * HttpRuntime cache and the proxy field. Most handlers follow one shape: build a typed
 * clsGatewayResponse, copy the request metadata onto it, log a start entry, and run the work
 * inside an inner try that turns exceptions into ErrorObj. They then log again and send the reply,
 * and an outer catch only logs. The work itself is done by clsMngStat_GatewayDB,
 * clsSvc_RNBL_Gateway, clsMngStat_Communicator, clsSvc_Collect and members of this partial class.
 */
using Microsoft.AspNet.SignalR.Client;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.GatewayBL.Communicator;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.Collect;
using DalraZo.GatewayBL.Collect;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;

namespace DalraZo.GatewayBL
{
    public partial class clsMngIns_WebServerRequests_Gateway
    {
       
        /// <summary>
        /// Wires every request handler onto a proxy created from hubConnection. With the SignalR
        /// .NET client, hub proxies and their On handlers must be set up before the connection is
        /// started, so this has to run before hubConnection.Start. Each On call names the hub-side
        /// message and the CLR type its single argument is deserialized into. Both the name and
        /// that parameter type must match what the hub sends, or the handler is never reached for
        /// that message.
        /// </summary>
        void defineClientMethods(HubConnection hubConnection)
        {
            // Create a proxy object to the GatewaysRequestsHub.
            gatewaysRequestsHub = hubConnection.CreateHubProxy("GatewaysRequestsHub");
            
            #region "Login"

            // Handles a login request. Only the auto-login branch does any work: the user name is
            // looked up through clsMngStat_GatewayDB.AutoLogin, and on RESULT_OK the farm user of
            // the result is settled and registered as a session. When IsAutoLogin is false,
            // nothing sets ResultsObj, so the reply goes out with ResultsObj and ErrorObj both
            // null and only the metadata filled.
            gatewaysRequestsHub.On<clsGatewayRequest<clsLoginParams>>("Login", (prmGatewayRequestObj) =>
            {
                // The work is queued as a task so that the SignalR receive callback returns
                // immediately. Nothing waits on or observes this task, so an exception escaping
                // the lambda would go unreported; that is why the whole body sits inside the outer
                // try. The same pattern repeats in every handler below.
                Task.Factory.StartNew(() =>
                {
                    // The outer try covers building the response, logging and starting the send.
                    // An exception caught by it is only logged, and no reply is sent, so the hub
                    // side gets no answer for that request. For example, a request object that
                    // arrives null fails while the metadata is copied and is never answered.
                    try
                    {

                        clsGatewayResponse<clsCheckLoginResult> objSvc_Gateway_Response = new clsGatewayResponse<clsCheckLoginResult>();
                        // The request metadata is copied before any work that can fail, so every
                        // reply, success or error, carries the same metadata as the request it
                        // answers. Every handler does this as its first step on the response.
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        // The response object is passed to the logger at each stage, so the start,
                        // exception and before-reply entries for one request are all written
                        // against the same response and its metadata.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Login - start", eLogActionType.GATEWAY_LOGIN_START, objSvc_Gateway_Response);

                        // Exceptions from the login work stay inside this inner try. They become
                        // ErrorObj and the code falls through to the second log entry and the
                        // reply, so a failed login still gets an answer.
                        try
                        {

                            if (prmGatewayRequestObj.ParamsObj.IsAutoLogin)
                            {

                                // AutoLogin receives only the user name from the parameters. Its
                                // result may be null, which the next condition checks before
                                // ResultsObj is dereferenced.
                                objSvc_Gateway_Response.ResultsObj = clsMngStat_GatewayDB.AutoLogin(prmGatewayRequestObj.ParamsObj.UserName);


                                // Both conditions are needed. A null result skips the session
                                // step, and any result code other than RESULT_OK leaves the result
                                // exactly as AutoLogin returned it, so the client can read the
                                // failure code from ResultsObj.
                                if (objSvc_Gateway_Response.ResultsObj != null && objSvc_Gateway_Response.ResultsObj.ResultCode == eCheckLoginResultCode.RESULT_OK)
                                {

                                    // A FarmUser sent with the request takes precedence and
                                    // replaces the one AutoLogin returned, token included. Without
                                    // one, the looked-up user is kept and only the request's
                                    // UserToken is written onto it. Either way, the user that goes
                                    // to the session holds data from this request.
                                    if (prmGatewayRequestObj.ParamsObj.FarmUser != null) {

                                        objSvc_Gateway_Response.ResultsObj.FarmUser = prmGatewayRequestObj.ParamsObj.FarmUser;
                                    }
                                    else { 

                                        objSvc_Gateway_Response.ResultsObj.FarmUser.UserToken = prmGatewayRequestObj.ParamsObj.UserToken;
                                    }

                                    // SetUserSession is called last, after the user and token have
                                    // been settled, and it receives the same object that goes back
                                    // to the client in ResultsObj.FarmUser. It is reached only on
                                    // RESULT_OK in the auto-login branch.
                                    clsFarmUser.SetUserSession(objSvc_Gateway_Response.ResultsObj.FarmUser);

                                }

                            }
                        }
                        catch (Exception ex)
                        {

                            // ex.ToString() puts the exception type, message, inner exceptions and
                            // stack trace into ErrorMessage, so the client receives the full
                            // exception text. Every catch in this method that fills ErrorObj does
                            // the same.
                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString()};
                            
                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway Login - exception", eLogActionType.GATEWAY_LOGIN_EXCEPTION, objSvc_Gateway_Response);
                        }

                        // The before-reply entry is written on both paths, success and failure,
                        // and records the response as it is about to be sent.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Login - before set response", eLogActionType.GATEWAY_LOGIN_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the login response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetLoginReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        // Reached only for failures outside the inner try, such as building the
                        // response, logging, or starting the Invoke call. No reply is sent from
                        // here. Invoke returns a task that is not waited on, so a failure during
                        // the send itself ends on that task and does not land in this catch.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> Login");
                    }
                });
            });

            #endregion


            #region "Logout"

            // Handles a logout request whose string parameter is used as a key into the ASP.NET
            // HttpRuntime cache; the matching entry, if there is one, is removed. The reply is a
            // save response with code 0 and an empty notification list, whether or not an entry
            // existed.
            gatewaysRequestsHub.On<clsGatewayRequest<string>>("Logout", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Logout - start", eLogActionType.GATEWAY_LOGOUT_START, objSvc_Gateway_Response);

                        try
                        {

                            // The success result is set before the cache is touched, so a blank
                            // key or an unknown key still gets the code-0 result. If Remove
                            // throws, ResultsObj stays set and ErrorObj is added next to it, so
                            // the client has to check ErrorObj and not only the result.
                            objSvc_Gateway_Response.ResultsObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());

                            // Each condition guards the next. HttpRuntime.Cache is checked for
                            // null first. A null or whitespace key is skipped, because the cache
                            // indexer and Remove reject a null key. Presence is checked before
                            // removal. Example: ParamsObj "" stops at the second check and nothing
                            // is removed; "abc" with no cached entry stops at the third.
                            if (System.Web.HttpRuntime.Cache != null && !string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj) && System.Web.HttpRuntime.Cache[prmGatewayRequestObj.ParamsObj] != null)
                            {
                                System.Web.HttpRuntime.Cache.Remove(prmGatewayRequestObj.ParamsObj);
                            }

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway Logout - exception", eLogActionType.GATEWAY_LOGOUT_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Logout - before set response", eLogActionType.GATEWAY_LOGOUT_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetLogoutReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> Logout");
                    }
                });
            });

            #endregion


            #region "InitializeVelvonoNet"

            // Runs this class's InitializeVelvonoNet with the user language, the maximum number of
            // houses to scan and the list of houses to rescan from the parameters, and replies
            // with the string it returns.
            gatewaysRequestsHub.On<clsGatewayRequest<clsInitializeVelvonoNetParams>>("InitializeVelvonoNet", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<string> objSvc_Gateway_Response = new clsGatewayResponse<string>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway InitializeVelvonoNet - start", eLogActionType.GATEWAY_INITIALIZE_VELVONO_NET_START, objSvc_Gateway_Response);

                        try
                        {

                            // The call runs inside this task, so the reply is sent only after
                            // InitializeVelvonoNet returns. A long initialization delays this
                            // reply by the same amount, while other requests keep being handled on
                            // their own tasks.
                            objSvc_Gateway_Response.ResultsObj = InitializeVelvonoNet(prmGatewayRequestObj.ParamsObj.UserLanguage, prmGatewayRequestObj.ParamsObj.MaxHousesToScan, prmGatewayRequestObj.ParamsObj.ListOfHousesToRescan);

                          
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway InitializeVelvonoNet - exception", eLogActionType.GATEWAY_INITIALIZE_VELVONO_NET_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway InitializeVelvonoNet - before set response", eLogActionType.GATEWAY_INITIALIZE_VELVONO_NET_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetInitializeVelvonoNetReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> InitializeVelvonoNet");
                    }
                });
            });

            #endregion


            #region "GetHouseScanStatus"

            // Replies with the scan results currently held in this instance's GatewayScanResults
            // property.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGatewayScanResults>>("GetHouseScanStatus", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsGatewayScanResults> objSvc_Gateway_Response = new clsGatewayResponse<clsGatewayScanResults>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetHouseScanStatus - start", eLogActionType.GATEWAY_SCAN_STATUS_START, objSvc_Gateway_Response);

                        try
                        {

                            // The value is read once, when this line runs, so a scan still in
                            // progress is reported in whatever state it has at that moment.
                            objSvc_Gateway_Response.ResultsObj = GatewayScanResults ;

             
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetHouseScanStatus - exception", eLogActionType.GATEWAY_SCAN_STATUS_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetHouseScanStatus - before set response", eLogActionType.GATEWAY_SCAN_STATUS_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetHouseScanStatusReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetHouseScanStatus");
                    }
                });
            });

            #endregion


            #region "GetFarmInfo"

            // Replies with the gateway information taken from this.GatewayData. SaveGatewayInfo
            // below replaces that field after a save, so a GetFarmInfo that follows a successful
            // SaveGatewayInfo sees the saved data. One that overlaps the save may see either the
            // old or the new data.
            gatewaysRequestsHub.On<clsGatewayRequest<string>>("GetFarmInfo", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsGatewayInfo> objSvc_Gateway_Response = new clsGatewayResponse<clsGatewayInfo>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetFarmInfo - start", eLogActionType.GATEWAY_GET_FARM_INFO_START, objSvc_Gateway_Response);

                        try
                        {

                            // GatewayData is read through the field at call time. If the field is
                            // null, the call throws, and the reply carries the exception text in
                            // ErrorObj.
                            objSvc_Gateway_Response.ResultsObj = this.GatewayData.GetGatewayInfo(false); ;


                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetFarmInfo - exception", eLogActionType.GATEWAY_GET_FARM_INFO_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetFarmInfo - before set response", eLogActionType.GATEWAY_GET_FARM_INFO_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetFarmInfoReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetFarmInfo");
                    }
                });
            });

            #endregion


            #region "AddUserConnection"

            // Passes the clsUserConnection from the request to this class's AddUserConnection. No
            // result object is produced: ResultsObj stays null, and the client can tell success
            // from failure only by whether ErrorObj is null.
            gatewaysRequestsHub.On<clsGatewayRequest<clsUserConnection>>("AddUserConnection", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway AddUserConnection - start", eLogActionType.GATEWAY_ADD_USER_CONNECTION_START, objSvc_Gateway_Response);

                        try
                        {

                            AddUserConnection(prmGatewayRequestObj.ParamsObj);
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway AddUserConnection - exception", eLogActionType.GATEWAY_ADD_USER_CONNECTION_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway AddUserConnection - before set response", eLogActionType.GATEWAY_ADD_USER_CONNECTION_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetAddUserConnectionReponse", objSvc_Gateway_Response);



                       

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> AddUserConnection");
                    }
                });
            });

            #endregion


            #region "RemoveUserConnection"

            // Passes the string parameter to this class's RemoveUserConnection. As with
            // AddUserConnection, ResultsObj is never set, so only a null or non-null ErrorObj
            // separates success from failure in the reply.
            gatewaysRequestsHub.On<clsGatewayRequest<string>>("RemoveUserConnection", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway RemoveUserConnection - start", eLogActionType.GATEWAY_REMOVE_USER_CONNECTION_START, objSvc_Gateway_Response);

                        try
                        {

                            RemoveUserConnection(prmGatewayRequestObj.ParamsObj);
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway RemoveUserConnection - exception", eLogActionType.GATEWAY_REMOVE_USER_CONNECTION_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway RemoveUserConnection - before set response", eLogActionType.GATEWAY_REMOVE_USER_CONNECTION_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetRemoveUserConnectionReponse", objSvc_Gateway_Response);



                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> RemoveUserConnection");
                    }
                });
            });

            #endregion


            #region "SaveGatewayInfo"

            // Saves new gateway information and then brings the in-memory copies in line with it.
            // The order of steps matters: the database save first, then the GatewayData field,
            // then the command helpers' GatewayInfo.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGatewayInfo>>("SaveGatewayInfo", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveGatewayInfo - start", eLogActionType.GATEWAY_SAVE_GATEWAY_INFO_START, objSvc_Gateway_Response);

                        try
                        {


                            // The save runs first. If it throws, neither this.GatewayData nor the
                            // command helpers' GatewayInfo changes, and the reply carries the
                            // error with ResultsObj null.
                            clsMngStat_GatewayDB.SaveGateway(prmGatewayRequestObj.ParamsObj);
                            // this.GatewayData is replaced with the instance held by
                            // clsMngStat_GatewayDB after the save, so the user settings copied on
                            // the next line, and later GetFarmInfo requests, both read what was
                            // just saved. Running the copy before this assignment would copy the
                            // previous settings.
                            this.GatewayData = clsMngStat_GatewayDB.GatewayData;

                            // Set farm info.
                            clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.CopyFromUserSettings(this.GatewayData.GatewayData_UserSettings);

                            // ResultsObj is set only after all three steps succeed. If the copy
                            // step throws, the data is already saved and GatewayData already
                            // replaced, yet the reply reports an error and has no result.
                            objSvc_Gateway_Response.ResultsObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway SaveGatewayInfo - exception", eLogActionType.GATEWAY_SAVE_GATEWAY_INFO_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveGatewayInfo - before set response", eLogActionType.GATEWAY_SAVE_GATEWAY_INFO_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetSaveGatewayInfoReponse", objSvc_Gateway_Response);



                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> SaveGatewayInfo");
                    }
                });
            });

            #endregion


            #region "GetSpecificRequestEventLogs"

            // Returns, as a clsResponseDataTable, the event log entries stored for one request ID,
            // with their text in the language named in the parameters.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetSpecificRequestEventLogsParams>>("GetSpecificRequestEventLogs", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsResponseDataTable> objSvc_Gateway_Response = new clsGatewayResponse<clsResponseDataTable>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetSpecificRequestEventLogs - start", eLogActionType.GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_START, objSvc_Gateway_Response);

                        try
                        {

                            // Both values are passed exactly as sent. This call takes the language
                            // name itself, so there is no name-to-index lookup here, unlike the
                            // menu and command handlers.
                            objSvc_Gateway_Response.ResultsObj = clsMngStat_GatewayDB.GetSpecificRequestEventLogs(prmGatewayRequestObj.ParamsObj.SpecificRequestID, prmGatewayRequestObj.ParamsObj.LanguageName);

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetSpecificRequestEventLogs - exception", eLogActionType.GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetSpecificRequestEventLogs - before set response", eLogActionType.GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetSpecificRequestEventLogsReponse", objSvc_Gateway_Response);



                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetSpecificRequestEventLogs");
                    }
                });
            });

            #endregion


            #region "GetFarmUsers"

            // Replies with the list of farm users read from the gateway database. The request is
            // registered with an untyped object parameter.
            gatewaysRequestsHub.On<clsGatewayRequest<object>>("GetFarmUsers", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<List<clsFarmUser>> objSvc_Gateway_Response = new clsGatewayResponse<List<clsFarmUser>>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetFarmUsers - start", eLogActionType.GATEWAY_GET_FARM_USERS_START, objSvc_Gateway_Response);

                        try
                        {

                            // Whatever GetFarmUsers returns, including an empty list or null, goes
                            // back unchanged; nothing here substitutes a default.
                            objSvc_Gateway_Response.ResultsObj = clsMngStat_GatewayDB.GetFarmUsers();

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetFarmUsers - exception", eLogActionType.GATEWAY_GET_FARM_USERS_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetFarmUsers - before set response", eLogActionType.GATEWAY_GET_FARM_USERS_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetFarmUsersReponse", objSvc_Gateway_Response);



                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetFarmUsers");
                    }
                });
            });

            #endregion


            #region "SaveFarmUser"

            // Hands the farm user to the alarm system through clsMngStat_Communicator instead of
            // calling clsMngStat_GatewayDB. The reply reports only whether that notification
            // succeeded.
            gatewaysRequestsHub.On<clsGatewayRequest<clsFarmUser>>("SaveFarmUser", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveFarmUser - start", eLogActionType.GATEWAY_SAVE_FARM_USER_START, objSvc_Gateway_Response);

                        try
                        {

                            // Actions async to tables.
                            string strData = clsMngStat_Communicator
                                .GetDataEncryptedForComm(eAlarmSystemDataTypes.tbl_User_Farm, prmGatewayRequestObj.ParamsObj);
                            
                            // Send request to AlarmSystem to get responses.
                            var objResponse = clsMngStat_Communicator.SetAlarmSystemNotification(
                                eAlarmSystemDataTypes.User_AddOrUpdate,
                                strData);


                            // A response with IsSuccess false produces a fixed error text, not the
                            // alarm system's own detail. This handler never sets ResultsObj, so a
                            // successful reply holds only the metadata and a null ErrorObj.
                            if (!objResponse.IsSuccess)
                            {
                                objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = "failed to update alarm system." };
                            }

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway SaveFarmUser - exception", eLogActionType.GATEWAY_SAVE_FARM_USER_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveFarmUser - before set response", eLogActionType.GATEWAY_SAVE_FARM_USER_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetSaveFarmUserReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> SaveFarmUser");
                    }
                });
            });

            #endregion


            #region "DeleteFarmUser"

            // Deletes the farm user whose integer ID is the request parameter, and replies with
            // the save response that clsMngStat_GatewayDB.DeleteFarmUser returns.
            gatewaysRequestsHub.On<clsGatewayRequest<int>>("DeleteFarmUser", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway DeleteFarmUser - start", eLogActionType.GATEWAY_DELETE_FARM_USER_START, objSvc_Gateway_Response);

                        try
                        {

                            // The ID has no range check here. For zero, a negative or an unknown
                            // ID, the reply is whatever DeleteFarmUser returns or throws.
                            objSvc_Gateway_Response.ResultsObj = clsMngStat_GatewayDB.DeleteFarmUser(prmGatewayRequestObj.ParamsObj);

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway DeleteFarmUser - exception", eLogActionType.GATEWAY_DELETE_FARM_USER_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway DeleteFarmUser - before set response", eLogActionType.GATEWAY_DELETE_FARM_USER_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetDeleteFarmUserReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> DeleteFarmUser");
                    }
                });
            });

            #endregion


            #region "GetHouseData"

            // Builds menu-layout call arguments for one house and room from the parameters, and
            // replies with the house data that clsSvc_RNBL_Gateway.GetHouseData produces from
            // them.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetMenuParams>>("GetHouseData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsHouseData> objSvc_Gateway_Response = new clsGatewayResponse<clsHouseData>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetHouseData - start", eLogActionType.GATEWAY_GET_HOUSE_DATA_START, objSvc_Gateway_Response);

                        try
                        {

                            // When a language name is given, it overrides any ClientLanguageIndex
                            // the client sent: the index is overwritten with the one looked up
                            // from the name. With a null or blank name, the index stays as sent.
                            // The lookup writes into this request's own ParamsObj, which the
                            // arguments below then read.
                            if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                            {

                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex = clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName); ;
                            }

                            // Create menu call args object.
                            Velvono.Interfaces.Models.GetControllerMenuLayoutCallArguments objMenuLayoutCallArguments = new Velvono.Interfaces.Models.GetControllerMenuLayoutCallArguments(
                                null,
                                prmGatewayRequestObj.ParamsObj.UserToken,
                                prmGatewayRequestObj.ParamsObj.HouseNumber,
                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex,
                                null);               

                            // The room is set through TargetRoomNumber after construction, because
                            // this constructor receives the house number but no room.
                            objMenuLayoutCallArguments.TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber;

                            // The response object is passed to GetHouseData together with the call
                            // arguments, and it is also where the returned data is stored.
                            objSvc_Gateway_Response.ResultsObj = clsSvc_RNBL_Gateway.GetHouseData(objMenuLayoutCallArguments, objSvc_Gateway_Response);

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetHouseData - exception", eLogActionType.GATEWAY_GET_HOUSE_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetHouseData - before set response", eLogActionType.GATEWAY_GET_HOUSE_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetHouseDataReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetHouseData");
                    }
                });
            });

            #endregion


            #region "GetSiteControllersInfo"

            // Passes the parameters object straight to clsSvc_RNBL_Gateway.GetSiteControllersInfo
            // and replies with its result. There is no language lookup or argument building in
            // this handler.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetSiteControllersInfoParams>>("GetSiteControllersInfo", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsSiteControllersInfoResponse> objSvc_Gateway_Response = new clsGatewayResponse<clsSiteControllersInfoResponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetSiteControllersInfo - start", eLogActionType.GATEWAY_GET_SITE_CONTROLLERS_INFO_START, objSvc_Gateway_Response);

                        try
                        {

                       
                            objSvc_Gateway_Response.ResultsObj = clsSvc_RNBL_Gateway.GetSiteControllersInfo(prmGatewayRequestObj.ParamsObj);


                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetSiteControllersInfo - exception", eLogActionType.GATEWAY_GET_SITE_CONTROLLERS_INFO_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetSiteControllersInfo - before set response", eLogActionType.GATEWAY_GET_SITE_CONTROLLERS_INFO_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetSiteControllersInfoReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetSiteControllersInfo");
                    }
                });
            });

            #endregion


            #region "GetMenu"

            // Builds the arguments the same way as GetHouseData, but asks
            // clsSvc_RNBL_Gateway.GetMenu and replies with the clsMenuItem it returns.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetMenuParams>>("GetMenu", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<Velvono.Interfaces.Models.clsMenuItem> objSvc_Gateway_Response = new clsGatewayResponse<Velvono.Interfaces.Models.clsMenuItem>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetMenu - start", eLogActionType.GATEWAY_GET_MENU_START, objSvc_Gateway_Response);

                        try
                        {

                            // Same language rule as GetHouseData: a non-blank name replaces the
                            // sent index, and a blank name keeps it.
                            if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                            {

                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex = clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName); ;
                            }

                            Velvono.Interfaces.Models.GetControllerMenuLayoutCallArguments objMenuLayoutCallArguments = 
                                new Velvono.Interfaces.Models.GetControllerMenuLayoutCallArguments(null,
                                prmGatewayRequestObj.ParamsObj.UserToken, prmGatewayRequestObj.ParamsObj.HouseNumber, prmGatewayRequestObj.ParamsObj.ClientLanguageIndex, null);

                            // TargetRoomNumber again comes from RoomNumber after construction.
                            // Without this assignment, the arguments would keep whatever room
                            // value the constructor leaves.
                            objMenuLayoutCallArguments.TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber;

                            Velvono.Interfaces.Models.clsMenuItem objResults = clsSvc_RNBL_Gateway.GetMenu(objMenuLayoutCallArguments);

                            objSvc_Gateway_Response.ResultsObj = objResults;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetMenu - exception", eLogActionType.GATEWAY_GET_MENU_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetMenu - before set response", eLogActionType.GATEWAY_GET_MENU_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the menu response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetMenuReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetMenu");
                    }
                });
            });

            #endregion


            #region "SaveCommandData"

            // Saves changed grid values for one command of a house and room, with flags for
            // set-point commands and for sending to several houses. Replies with the save data and
            // any error the service reports.
            gatewaysRequestsHub.On<clsGatewayRequest<clsSaveCommandDataParams>>("SaveCommandData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        
                        // objError receives the service's own error through the out parameter. It
                        // starts as null, so a call that reports no error leaves ErrorObj null.
                        clsResponseError objError = null; 
                        clsGatewayResponse<clsResponseSaveData> objSvc_Gateway_Response = new clsGatewayResponse<clsResponseSaveData>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveCommandData - start", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_START, objSvc_Gateway_Response);

                        try
                        {

                            if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                            {

                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex = clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName); ;
                            }


                          
                            // RoomNumber is passed twice: once as the constructor's room argument
                            // and once as TargetRoomNumber. DicGridDataChanges, IsSetPointCommand,
                            // IsSendToAll, LstHouseNumbers and UserUnitSettings are passed through
                            // unchanged, so any choice of which houses receive the save is made
                            // inside SaveCommandData.
                            clsResponseSaveData objResults = clsSvc_RNBL_Gateway.SaveCommandData(
                                new Velvono.Interfaces.Models.SaveCallArguments(null,
                                    prmGatewayRequestObj.ParamsObj.UserToken,
                                    prmGatewayRequestObj.ParamsObj.HouseNumber,
                                    prmGatewayRequestObj.ParamsObj.RoomNumber,
                                    prmGatewayRequestObj.ParamsObj.CommandID,
                                    null,
                                    prmGatewayRequestObj.ParamsObj.ClientLanguageIndex,
                                    null)
                                {
                                    TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber

                                },
                                prmGatewayRequestObj.ParamsObj.DicGridDataChanges,
                                prmGatewayRequestObj.ParamsObj.IsSetPointCommand,
                                prmGatewayRequestObj.ParamsObj.IsSendToAll,
                                prmGatewayRequestObj.ParamsObj.LstHouseNumbers,
                                prmGatewayRequestObj.ParamsObj.UserUnitSettings,
                                out objError,
                                objSvc_Gateway_Response
                                
                                );

                            // ErrorObj and ResultsObj are both assigned, so a reply can carry a
                            // result and a service-reported error at the same time. The client has
                            // to check ErrorObj even when ResultsObj is present.
                            objSvc_Gateway_Response.ErrorObj = objError;

                            objSvc_Gateway_Response.ResultsObj = objResults ;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway SaveCommandData - exception", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway SaveCommandData - before set response", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the SaveCommandData response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetSaveCommandDataReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> SaveCommandData");
                    }
                });
            });

            #endregion
            

            #region "Communicator_GetData"

            // Reads data from the alarm system through clsMngStat_Communicator and reshapes it
            // according to the requested data type. Unlike most handlers, it waits for the reply
            // to be delivered and sends a second, error-only reply if delivery failed.
            gatewaysRequestsHub.On<clsGatewayRequest<clsCommunicator_GetDataParams>>("Communicator_GetData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        // objError is never changed in this handler, so a successful reply always
                        // has a null ErrorObj.
                        clsResponseError objError = null;
                        clsGatewayResponse<clsAlarmSystemResponseExtended> objSvc_Gateway_Response = new clsGatewayResponse<clsAlarmSystemResponseExtended>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_GetData - start", eLogActionType.NONE, objSvc_Gateway_Response);

                        // The inner try shapes the alarm system result before it is sent. A
                        // key-value data type has its table converted, a farm-user data type gets
                        // its contact list, and when this block completes neither lstContacts nor
                        // DsData is null.
                        try
                        {

                            #region "Get the response object extended"
                            
                            // Get the response object which might contain some problems...
                            clsAlarmSystemResponseExtended objConnectionAlarmSystemResponse = 
                                new clsAlarmSystemResponseExtended(clsMngStat_Communicator.GetAlarmSystemNotification(
                                    prmGatewayRequestObj.ParamsObj.prmAlarmSystemDataType,
                                    prmGatewayRequestObj.ParamsObj.prmDicParams));

                            // Try to break the object for its fields (such as IQueryable - that might be null).
                            if (eAlarmSystemDataTypes.SELECT_COMPLEX_KEY_VALUE == 
                                prmGatewayRequestObj.ParamsObj.prmAlarmSystemDataType)
                            {
                                // break the inner IComm list to a normal one (IEnumerable<KeyValueViewModel>).
                                objConnectionAlarmSystemResponse.DsData = clsMngStat_Communicator.ConvertCommIItable2KeyValueTable(
                                    objConnectionAlarmSystemResponse.DsData);
                            }

                            // Set the farms list.
                            if (eAlarmSystemDataTypes.tbl_User_Farm == 
                                prmGatewayRequestObj.ParamsObj.prmAlarmSystemDataType)
                            {
                                // For a farm-user request, the first table of the data set becomes
                                // the lstContacts list. A missing data set, or one with no tables,
                                // yields an empty list instead, so the client always sees a list
                                // for this data type. Example: a data set with two tables uses
                                // only Tables[0].
                                if (objConnectionAlarmSystemResponse.DsData != null && objConnectionAlarmSystemResponse.DsData.Tables.Count >= 1)
                                {
                                    objConnectionAlarmSystemResponse.lstContacts =
                                        clsMngStat_Communicator.
                                        ExportDataSetToUsers(
                                            objConnectionAlarmSystemResponse.DsData.Tables[0]);
                                }
                                else {
                                    objConnectionAlarmSystemResponse.lstContacts = new List<object>();
                                }
                            }

                            // Verify the values ...
                            if (objConnectionAlarmSystemResponse.lstContacts == null)
                            {
                                // For other data types, lstContacts may still be null at this
                                // point; it is replaced by an empty list, so the reply never
                                // carries a null list once this block has run.
                                objConnectionAlarmSystemResponse.lstContacts = new List<object>();
                            }

                            // A null DsData likewise becomes an empty DataSet. The key-value
                            // conversion above runs before this check, so a null result from that
                            // conversion is covered too.
                            if(objConnectionAlarmSystemResponse.DsData == null)
                            {
                                objConnectionAlarmSystemResponse.DsData = new DataSet();
                            }


                            #endregion

                            // Compile the response.
                            objSvc_Gateway_Response.ErrorObj = objError;
                            // ResultsObj is assigned only after all reshaping has finished. If any
                            // step above throws, the reply has ErrorObj set and no result.
                            objSvc_Gateway_Response.ResultsObj = objConnectionAlarmSystemResponse;
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway Communicator_GetData - exception", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_GetData - before set response", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the result.
                        Task<clsGatewayResponse<clsAlarmSystemResponseExtended>> ignored = gatewaysRequestsHub.Invoke<clsGatewayResponse<clsAlarmSystemResponseExtended>>("SetCommunicator_GetDataReponse", 
                            objSvc_Gateway_Response);
                        // The send is waited on here, so a failure to deliver the reply, or an
                        // error raised by the hub call, is caught below instead of being lost on
                        // the task. Wait wraps such failures in an AggregateException, and its
                        // ToString includes the inner exception.
                        try
                        {
                            // Wait until a complete response is sent.
                            ignored.Wait();
                        }
                        catch (Exception ex)
                        {
                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, 
                                "clsMngIns_WebServerRequests_Gateway --> Communicator_GetData");

                            // The second attempt builds a new response instead of reusing the one
                            // that failed. It keeps the metadata but leaves ResultsObj null, so
                            // the data set from the first attempt is not sent again. ErrorObj
                            // holds code 999 with the exception text.
                            objSvc_Gateway_Response = new clsGatewayResponse<clsAlarmSystemResponseExtended>();
                            objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;
                            objSvc_Gateway_Response.ErrorObj = 
                                new clsResponseError(999, ex.ToString());

                            // The second Invoke is not waited on, so its outcome is not checked in
                            // this handler.
                            gatewaysRequestsHub.Invoke("SetCommunicator_GetDataReponse",
                                objSvc_Gateway_Response);
                        }


                    }
                    catch (Exception ex)
                    {

                        // Reached for failures before the inner try, or when the second Invoke
                        // throws before returning its task. Only a log entry is written.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> Communicator_GetData");
                    }
                });
            });
            #endregion


            #region "Communicator_SetData"

            // Writes the data set from the parameters to the alarm system for the given data type,
            // and replies with the alarm system's response as returned. There is no reshaping or
            // null replacement, and the reply is sent without waiting.
            gatewaysRequestsHub.On<clsGatewayRequest<clsCommunicator_SetDataParams>>("Communicator_SetData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        clsResponseError objError = null;
                        clsGatewayResponse<clsAlarmSystemResponse> objSvc_Gateway_Response = new clsGatewayResponse<clsAlarmSystemResponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_SetData - start", eLogActionType.NONE, objSvc_Gateway_Response);

                        try
                        {

                            // Here SetAlarmSystemNotification receives the data set directly,
                            // while SaveFarmUser passes a prepared string to the same method name.
                            clsAlarmSystemResponse objAlarmSystemResponse = clsMngStat_Communicator.SetAlarmSystemNotification(
                                prmGatewayRequestObj.ParamsObj.prmAlarmSystemDataType,
                                prmGatewayRequestObj.ParamsObj.prmDsData);

                            // Compile the response.
                            objSvc_Gateway_Response.ErrorObj = objError;
                            // The alarm system response is sent back as is, so whether the write
                            // succeeded is read from its own fields; ErrorObj is set only when the
                            // call throws.
                            objSvc_Gateway_Response.ResultsObj = objAlarmSystemResponse;
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway Communicator_SetData - exception", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_SetData - before set response", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the result.
                        gatewaysRequestsHub.Invoke("SetCommunicator_SetDataReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> Communicator_SetData");
                    }
                });
            });
            #endregion


            #region "SaveAlarmSettings"

            // Saves alarm settings through clsMngStat_Communicator and replies with a save
            // response that wraps the returned validation notifications. The reply uses the same
            // wait-and-resend pattern as Communicator_GetData.
            gatewaysRequestsHub.On<clsGatewayRequest<clsAlarmSettings>>("SaveAlarmSettings", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        clsResponseError objError = null;
                        clsGatewayResponse<clsHelper_ServiceSaveReponse> objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_GetData - start", eLogActionType.NONE, objSvc_Gateway_Response);

                        try
                        {
                            clsHelper_ServiceSaveReponse objAlarmSystemResponse = null;

                            // The notifications returned by SaveAlarmSettings become the list in a
                            // save response with code 0. Code 0 is used whatever the list holds,
                            // so the client reads problems from the notifications and from
                            // ErrorObj, not from the code.
                            List<clsValidationNotification> objValidationResults = null;

                            // Save alarm settings.
                            objValidationResults = clsMngStat_Communicator.SaveAlarmSettings(
                                    prmGatewayRequestObj.ParamsObj);

                            // Compile the response.
                            objAlarmSystemResponse = new clsHelper_ServiceSaveReponse(0, objValidationResults);


                            // Compile the response.
                            objSvc_Gateway_Response.ErrorObj = objError;
                            // ResultsObj is set only when SaveAlarmSettings returns without
                            // throwing; on an exception the reply has ErrorObj filled and
                            // ResultsObj null.
                            objSvc_Gateway_Response.ResultsObj = objAlarmSystemResponse;
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway Communicator_GetData - exception", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway Communicator_GetData - before set response", eLogActionType.GATEWAY_SAVE_COMMAND_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the result.
                        Task<clsGatewayResponse<clsAlarmSettings>> ignored = gatewaysRequestsHub.Invoke<clsGatewayResponse<clsAlarmSettings>>("SetSaveAlarmSettingsReponse", 
                            objSvc_Gateway_Response);
                        // The send is waited on so that a failed delivery surfaces here. The type
                        // argument of Invoke is the type the hub's return value is read into; the
                        // argument actually sent is the response built above.
                        try
                        {
                            // Wait until a complete response is sent.
                            ignored.Wait();
                        }
                        catch (Exception ex)
                        {
                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, 
                                "clsMngIns_WebServerRequests_Gateway --> Communicator_GetData");

                            // As in Communicator_GetData, the second reply is a new response with
                            // only the metadata plus error code 999 and the exception text, and
                            // its Invoke is not waited on.
                            objSvc_Gateway_Response = new clsGatewayResponse<clsHelper_ServiceSaveReponse>();
                            objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;
                            objSvc_Gateway_Response.ErrorObj = 
                                new clsResponseError(999, ex.ToString());

                            gatewaysRequestsHub.Invoke("SetSaveAlarmSettingsReponse",
                                objSvc_Gateway_Response);
                        }


                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> Communicator_GetData");
                    }
                });
            });
            #endregion
            
            
            #region "Collect_DownloadFile"

            // Responds to a download-file request: it builds the response, writes a start entry to
            // the collect log, and sends the reply with ResultsObj and ErrorObj both null.
            gatewaysRequestsHub.On<clsGatewayRequest<string>>("Collect_DownloadFile", (prmGatewayRequestObj) =>
            {
                // The collect handlers build the response outside any try and wrap only the work
                // in one. The reply is therefore sent after both success and failure, but an
                // exception while building the response or from Invoke is not caught and ends the
                // started task.
                Task.Factory.StartNew(() =>
                {
                    // Prepare the response object.
                    clsGatewayResponse<List<clsValidationNotification>> objSvc_Gateway_Response = 
                        new clsGatewayResponse<List<clsValidationNotification>>();

                    objSvc_Gateway_Response.GatewayRequestMetadata = 
                        prmGatewayRequestObj.GatewayRequestMetadata;

                    try
                    {

                        
                        // Collect handlers log through clsSvc_Collect's logger with
                        // AddCommandDataMessageToLog, not through clsSvc_RNBL_Gateway's logger
                        // used by the gateway handlers above.
                        clsSvc_Collect.LogManagerObj.AddCommandDataMessageToLog("Gateway Collect_DownloadFile - start",
                            eLogActionType.COLLECT_DOWNLOAD_FILE_START_BEFORE_USER_INFO, objSvc_Gateway_Response);


                    }
                    catch (Exception ex)
                    {

                        // On an exception, only the log entry is written. ErrorObj is left null,
                        // so the reply looks the same as on success.
                        clsSvc_Collect.LogManagerObj.AddExceptionMessageToLog(
                            ex, "clsMngIns_WebServerRequests_Gateway --> Collect_DownloadFile",
                            eLogActionType.COLLECT_DOWNLOAD_FILE_EXCEPTION,
                            objSvc_Gateway_Response);
                    }

                    // Send the response to the user (hub/gateway).
                    gatewaysRequestsHub.Invoke("Collect_DownloadFile_Response",
                        objSvc_Gateway_Response);
                });
            });
            #endregion


            #region "Collect_SaveCollect"

            // Saves the collect settings from the request through clsSvc_Collect.SaveCollect,
            // passing IsValidateConnection along, and replies with the validation notifications it
            // returns.
            gatewaysRequestsHub.On<clsGatewayRequest<clsSaveCollectParams>>("Collect_SaveCollect", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    // Prepare the response object.
                    clsGatewayResponse<List<clsValidationNotification>> objSvc_Gateway_Response =
                        new clsGatewayResponse<List<clsValidationNotification>>();

                    objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;

                    try
                    {
                        clsSvc_Collect.LogManagerObj.AddCommandDataMessageToLog("Gateway Collect_SaveCollect - start",
                            eLogActionType.COLLECT_SAVE_COLLECT_START_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Save the collect object - also set it as the current collect data.
                        objSvc_Gateway_Response.ResultsObj = clsSvc_Collect.SaveCollect(prmGatewayRequestObj.ParamsObj.SettingsObj,
                            prmGatewayRequestObj.ParamsObj.IsValidateConnection);


                    }
                    catch (Exception ex)
                    {

                        // Unlike Collect_DownloadFile, the exception text goes into ErrorObj here,
                        // so the client can tell a failed save from one that returned
                        // notifications.
                        objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                        clsSvc_Collect.LogManagerObj.AddExceptionMessageToLog(
                            ex, "clsMngIns_WebServerRequests_Gateway --> Collect_SaveCollect",
                            eLogActionType.COLLECT_SAVE_COLLECT_EXCEPTION,
                            objSvc_Gateway_Response);
                    }

                    // Send the response to the user (hub/gateway).
                    gatewaysRequestsHub.Invoke("Collect_SaveCollect_Response",
                        objSvc_Gateway_Response);
                });
            });
            #endregion
            
            
            #region "Collect_GetLogRecords"

            // Replies with the collect log records held in clsSvc_Collect.QueLogRecords at the
            // moment of the request.
            gatewaysRequestsHub.On<clsGatewayRequest<List<clsDataCollectLogRecord>>>("Collect_GetLogRecords", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {

                    // Prepare the response object.
                    clsGatewayResponse<List<clsDataCollectLogRecord>> objSvc_Gateway_Response = 
                        new clsGatewayResponse<List<clsDataCollectLogRecord>>();
                    objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                   
                    // The only work is reading one property, so the reply reflects the records
                    // present when that read happens; records added later arrive only with a later
                    // request.
                    try
                    {
                        clsSvc_Collect.LogManagerObj.AddCommandDataMessageToLog("Gateway Collect_GetLogRecords - start",
                            eLogActionType.COLLECT_GET_LOG_RECORDS_START_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Retrieve log records.
                        objSvc_Gateway_Response.ResultsObj = clsSvc_Collect.QueLogRecords;
                      

                    }
                    catch (Exception ex)
                    {

                        // A failure here is only logged. ErrorObj stays null, and ResultsObj is
                        // still null if the property read threw.
                        clsSvc_Collect.LogManagerObj.AddExceptionMessageToLog(
                            ex, "clsMngIns_WebServerRequests_Gateway --> Collect_GetLogRecords",
                            eLogActionType.COLLECT_GET_LOG_RECORDS_EXCEPTION,
                            objSvc_Gateway_Response);
                    }

                    // Send the response to the user (hub/gateway).
                    gatewaysRequestsHub.Invoke("Collect_GetLogRecords_Response",
                        objSvc_Gateway_Response);
                });
            });

            #endregion


            #region "Collect_GetCollectData"

            // Replies with the current collect settings from clsSvc_RNBL_Gateway.GetCollectData.
            // The reply goes to the hub method Collect_GetCollect_Response, whose name differs
            // from this request name, so the hub side must listen for that name.
            gatewaysRequestsHub.On<clsGatewayRequest<clsCollectSettings>>("Collect_GetCollectData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {

                    // Prepare the response object.
                    clsGatewayResponse<clsCollectSettings> objSvc_Gateway_Response =
                        new clsGatewayResponse<clsCollectSettings>();
                    objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;



                    try
                    {
                        clsSvc_Collect.LogManagerObj.AddCommandDataMessageToLog("Gateway GetCollectData - start",
                            eLogActionType.COLLECT_GET_COLLECT_START_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Retrieve collect data.
                        objSvc_Gateway_Response.ResultsObj = clsSvc_RNBL_Gateway.GetCollectData();


                    }
                    catch (Exception ex)
                    {

                        // A failed read puts the exception text into ErrorObj, and the reply is
                        // still sent with a null result.
                        objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                        clsSvc_Collect.LogManagerObj.AddExceptionMessageToLog(
                            ex, "clsMngIns_WebServerRequests_Gateway --> Collect_GetCollect",
                            eLogActionType.COLLECT_GET_COLLECT_EXCEPTION,
                            objSvc_Gateway_Response);
                    }

                    // Send the response to the user (hub/gateway).
                    gatewaysRequestsHub.Invoke("Collect_GetCollect_Response",
                        objSvc_Gateway_Response);
                });
            });

            #endregion


            #region "GetCommandData"

            // Reads one command's table data for a house and room, with page, cache and set-point
            // options, and replies with the command data and any service error.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetCommandDataParams>>("GetCommandData", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsResponseError objError = null;
                        clsGatewayResponse<clsResponseCommandData> objSvc_Gateway_Response = new clsGatewayResponse<clsResponseCommandData>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;

                        // Here the language lookup, the first log entry and the building of the
                        // call arguments all run before the inner try. An exception in any of them
                        // reaches only the outer catch, so the client gets no reply at all. A
                        // failure inside GetCommandData, by contrast, still produces an error
                        // reply.
                        if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                        {

                            prmGatewayRequestObj.ParamsObj.ClientLanguageIndex = clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName); ;
                        }

                        // Logged with AddCommandDataMessageToLog, as is the before-reply entry,
                        // where most gateway handlers use AddRequestInfoMessageToLog.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddCommandDataMessageToLog("Gateway GetCommandData - start", eLogActionType.GATEWAY_GET_COMMAND_DATA_START,
                            objSvc_Gateway_Response);

                        // IsIgnoreCache goes into the call arguments, while PageNumber and
                        // IsLoadPageFromCache are passed to GetCommandData as separate parameters.
                        // RoomNumber is used both as the room argument and as TargetRoomNumber.
                        Velvono.Interfaces.Models.GetTableCallArguments objMenuCallArguments = new Velvono.Interfaces.Models.GetTableCallArguments(
                                    null,
                                    prmGatewayRequestObj.ParamsObj.UserToken,
                                    prmGatewayRequestObj.ParamsObj.HouseNumber,
                                    prmGatewayRequestObj.ParamsObj.RoomNumber,
                                    prmGatewayRequestObj.ParamsObj.CommandID,
                                    prmGatewayRequestObj.ParamsObj.ClientLanguageIndex,
                                    null,
                                    prmGatewayRequestObj.ParamsObj.IsIgnoreCache)
                                {
                                    TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber

                                };

                        try
                        {

                            clsResponseCommandData objResults = clsSvc_RNBL_Gateway.GetCommandData(objMenuCallArguments,
                                prmGatewayRequestObj.ParamsObj.IsSetPointCommand, prmGatewayRequestObj.ParamsObj.PageNumber,
                                prmGatewayRequestObj.ParamsObj.IsLoadPageFromCache, prmGatewayRequestObj.ParamsObj.UserUnitSettings, out objError, objSvc_Gateway_Response);

                            // As in SaveCommandData, the out error and the result are both copied
                            // onto the response, so one reply may hold both.
                            objSvc_Gateway_Response.ErrorObj = objError;

                            objSvc_Gateway_Response.ResultsObj = objResults;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetCommandData - exception", eLogActionType.GATEWAY_GET_COMMAND_DATA_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddCommandDataMessageToLog("Gateway GetCommandData - before set response", eLogActionType.GATEWAY_GET_COMMAND_DATA_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetCommandDataReponse", objSvc_Gateway_Response);

                     

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetCommandData");
                    }
                });
            });

            #endregion


            #region "GetMinMaxValue"

            // Asks clsSvc_RNBL_Gateway.GetMinMaxValue for one field of a command row and replies
            // with the clsNumricMinMaxValueObject it returns.
            gatewaysRequestsHub.On<clsGatewayRequest<clsGetMinMaxValueParams>>("GetMinMaxValue", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<Velvono.Interfaces.Models.clsNumricMinMaxValueObject> objSvc_Gateway_Response = new clsGatewayResponse<Velvono.Interfaces.Models.clsNumricMinMaxValueObject>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetMinMaxValue - start", eLogActionType.GATEWAY_GET_MIN_MAX_VALUE_START, objSvc_Gateway_Response);

                        try
                        {

                            // Same language rule as the menu handlers: a non-blank name replaces
                            // the sent ClientLanguageIndex. This lookup sits inside the inner try,
                            // so a failed lookup still gets an error reply.
                            if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                            {

                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex =
                                clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName);
                            }


                            // Create the call args object.
                            Velvono.Interfaces.Models.GetMinMaxCallArguments objCallArguments =
                                new Velvono.Interfaces.Models.GetMinMaxCallArguments(
                                    prmGatewayRequestObj.ParamsObj.UserToken,
                                    prmGatewayRequestObj.ParamsObj.HouseNumber,
                                    prmGatewayRequestObj.ParamsObj.CommandID,
                                    prmGatewayRequestObj.ParamsObj.RowNum, 0, null,
                                    prmGatewayRequestObj.ParamsObj.ClientLanguageIndex)
                                {
                                    TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber

                                };

                            // Invoke web service method.
                            Velvono.Interfaces.Models.clsNumricMinMaxValueObject objResults = clsSvc_RNBL_Gateway
                                .GetMinMaxValue(objCallArguments,
                                prmGatewayRequestObj.ParamsObj.FieldName,
                                prmGatewayRequestObj.ParamsObj.UserUnitSettings, objSvc_Gateway_Response);

                            // The result is stored only when GetMinMaxValue returns; an exception
                            // leaves ResultsObj unset and ErrorObj filled.
                            objSvc_Gateway_Response.ResultsObj = objResults;
                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway GetMinMaxValue - exception", eLogActionType.GATEWAY_GET_MIN_MAX_VALUE_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway GetMinMaxValue - before set response", eLogActionType.GATEWAY_GET_MIN_MAX_VALUE_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetGetMinMaxValueReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> GetMinMaxValue");
                    }
                });
            });
            #endregion


            #region "CheckValidition"

            // Sends one value for one field of a command row to
            // clsSvc_RNBL_Gateway.CheckValidition, and replies with the clsResponseCommandData it
            // returns. The value is passed exactly as received.
            gatewaysRequestsHub.On<clsGatewayRequest<clsCheckValiditionParams>>("CheckValidition", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<clsResponseCommandData> objSvc_Gateway_Response = new clsGatewayResponse<clsResponseCommandData>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway CheckValidition - start", eLogActionType.GATEWAY_CHECK_VALIDITION_START, objSvc_Gateway_Response);

                        try
                        {

                            // A non-blank language name replaces the sent index before the
                            // arguments are built. A blank name keeps the index the client sent.
                            if (!string.IsNullOrWhiteSpace(prmGatewayRequestObj.ParamsObj.LanguageName))
                            {

                                prmGatewayRequestObj.ParamsObj.ClientLanguageIndex = clsRNBLAPI.GetLanguageIdByLanguageName(prmGatewayRequestObj.ParamsObj.LanguageName); ;
                            }

                            clsResponseCommandData objResults = clsSvc_RNBL_Gateway.CheckValidition(new Velvono.Interfaces.Models.CheckValidationCallArguments(
                                    prmGatewayRequestObj.ParamsObj.UserToken,
                                    prmGatewayRequestObj.ParamsObj.HouseNumber,
                                    prmGatewayRequestObj.ParamsObj.CommandID,
                                    prmGatewayRequestObj.ParamsObj.Value,
                                    prmGatewayRequestObj.ParamsObj.RowNum, 0,
                                    null,
                                    prmGatewayRequestObj.ParamsObj.ClientLanguageIndex)
                                {
                                    TargetRoomNumber = prmGatewayRequestObj.ParamsObj.RoomNumber

                                },
                                prmGatewayRequestObj.ParamsObj.FieldName, prmGatewayRequestObj.ParamsObj.UserUnitSettings, objSvc_Gateway_Response);

                            // Whatever CheckValidition returns is the reply's result. This handler
                            // adds no error of its own for a value the service rejects, so any
                            // such outcome is carried inside the returned object.
                            objSvc_Gateway_Response.ResultsObj = objResults;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway CheckValidition - exception", eLogActionType.GATEWAY_CHECK_VALIDITION_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway CheckValidition - before set response", eLogActionType.GATEWAY_CHECK_VALIDITION_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the CheckValidition response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetCheckValiditionReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> CheckValidition");
                    }
                });
            });
            #endregion


            #region "ConfirmTempReminder"

            // Passes the integer from the request to clsSvc_RNBL_Gateway.ConfirmTempReminder and
            // replies with the bool it returns. A set ErrorObj marks an exception, while a false
            // result with no ErrorObj comes from the service itself.
            gatewaysRequestsHub.On<clsGatewayRequest<int>>("ConfirmTempReminder", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<bool> objSvc_Gateway_Response = new clsGatewayResponse<bool>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ConfirmTempReminder - start", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_START, objSvc_Gateway_Response);

                        try
                        {

                            objSvc_Gateway_Response.ResultsObj = clsSvc_RNBL_Gateway.ConfirmTempReminder(prmGatewayRequestObj.ParamsObj);

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway ConfirmTempReminder - exception", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ConfirmTempReminder - before set response", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the ConfirmTempReminder response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetConfirmTempReminderReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> ConfirmTempReminder");
                    }
                });
            });
            #endregion


            #region "ConfirmWarning"

            // Passes the integer from the request to clsSvc_RNBL_Gateway.ConfirmWarning and
            // replies with the bool it returns. A thrown exception sets ErrorObj instead of a
            // result.
            gatewaysRequestsHub.On<clsGatewayRequest<int>>("ConfirmWarning", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<bool> objSvc_Gateway_Response = new clsGatewayResponse<bool>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ConfirmWarning - start", eLogActionType.GATEWAY_CONFIRM_WARNING_START, objSvc_Gateway_Response);

                        try
                        {

                            objSvc_Gateway_Response.ResultsObj = clsSvc_RNBL_Gateway.ConfirmWarning(prmGatewayRequestObj.ParamsObj);

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway ConfirmWarning - exception", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ConfirmWarning - before set response", eLogActionType.GATEWAY_CONFIRM_TEMP_REMINDER_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the ConfirmWarning response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetConfirmWarningReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> ConfirmWarning");
                    }
                });
            });
            #endregion


            #region "CancelSendToAll"

            // Cancels a send-to-all operation for a house and command, using the token ID and
            // language index from the parameters. The service call returns nothing, so ResultsObj
            // is set to true only when it finishes without throwing.
            gatewaysRequestsHub.On<clsGatewayRequest<clsCancelSendToAllParams>>("CancelSendToAll", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<bool> objSvc_Gateway_Response = new clsGatewayResponse<bool>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway CancelSendToAll - start", eLogActionType.GATEWAY_CANCEL_SEND_TO_ALL_START, objSvc_Gateway_Response);

                        try
                        {


                            // The language index is used exactly as sent; there is no
                            // language-name lookup in this handler.
                            clsSvc_RNBL_Gateway.CancelSendToAll(new Velvono.Interfaces.Models.CancelSendToAllCallArguments(
                                prmGatewayRequestObj.ParamsObj.TokenID, prmGatewayRequestObj.ParamsObj.HouseNumber,
                                prmGatewayRequestObj.ParamsObj.CommandID, prmGatewayRequestObj.ParamsObj.ClientLanguageIndex),
                                objSvc_Gateway_Response);

                            // Set results to true.
                            objSvc_Gateway_Response.ResultsObj = true;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway CancelSendToAll - exception", eLogActionType.GATEWAY_CANCEL_SEND_TO_ALL_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway CancelSendToAll - before set response", eLogActionType.GATEWAY_CANCEL_SEND_TO_ALL_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the CancelSendToAll response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetCancelSendToAllReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> CancelSendToAll");
                    }
                });
            });
            #endregion


            #region "RestartComputer"

            // Calls clsSvc_RNBL_Gateway.RestartComputer and replies with true once that call
            // returns. The reply is sent only after the call completes, not before it starts.
            gatewaysRequestsHub.On<clsGatewayRequest<string>>("RestartComputer", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<bool> objSvc_Gateway_Response = new clsGatewayResponse<bool>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway RestartComputer - start", eLogActionType.GATEWAY_RESTART_COMPUTER_START, objSvc_Gateway_Response);

                        try
                        {
                            // Restart computer.
                            clsSvc_RNBL_Gateway.RestartComputer();

                            // Set results to true.
                            objSvc_Gateway_Response.ResultsObj = true;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway RestartComputer - exception", eLogActionType.GATEWAY_RESTART_COMPUTER_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway RestartComputer - before set response", eLogActionType.GATEWAY_RESTART_COMPUTER_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the RestartComputer response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetRestartComputerReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> RestartComputer");
                    }
                });
            });
            #endregion


            #region "ResetCommbox"

            // Passes the request's bool to clsSvc_RNBL_Gateway.ResetCommbox and replies with true
            // once the call returns without throwing. An exception produces an error reply
            // instead.
            gatewaysRequestsHub.On<clsGatewayRequest<bool>>("ResetCommbox", (prmGatewayRequestObj) =>
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {

                        clsGatewayResponse<bool> objSvc_Gateway_Response = new clsGatewayResponse<bool>();
                        objSvc_Gateway_Response.GatewayRequestMetadata = prmGatewayRequestObj.GatewayRequestMetadata;


                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ResetCommbox - start", eLogActionType.GATEWAY_RESET_COMMBOX_START, objSvc_Gateway_Response);

                        try
                        {
                            // Restart communication dlls and Touch Gateway dlls.
                            clsSvc_RNBL_Gateway.ResetCommbox(prmGatewayRequestObj.ParamsObj);

                            // Set results to true.
                            objSvc_Gateway_Response.ResultsObj = true;

                        }
                        catch (Exception ex)
                        {

                            objSvc_Gateway_Response.ErrorObj = new clsResponseError() { ErrorMessage = ex.ToString() };

                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "Gateway ResetCommbox - exception", eLogActionType.GATEWAY_RESET_COMMBOX_EXCEPTION, objSvc_Gateway_Response);
                        }

                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway ResetCommbox - before set response", eLogActionType.GATEWAY_RESET_COMMBOX_BEFORE_USER_INFO, objSvc_Gateway_Response);

                        // Send the ResetCommbox response to the user (hub/gateway).
                        gatewaysRequestsHub.Invoke("SetResetCommboxReponse", objSvc_Gateway_Response);

                    }
                    catch (Exception ex)
                    {

                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> ResetCommbox");
                    }
                });
            });
            #endregion
        }
    }
}
