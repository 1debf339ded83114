/*
 * Serves as a WCF web-invoked endpoint for session keep-alive, activity-time queries, client
 * logging, the server clock, gateway status and URL lookups, and reading and writing alarm-system
 * data. Most operations branch on the configured runtime mode. Gateway and TouchController modes
 * use in-process global state, Simulator mode answers locally through the communicator helpers,
 * and Web mode either touches the caller's session or forwards the request to the user's connected
 * gateway and then waits for the reply matched by request ID. Results are wrapped by a typed
 * response factory, and any exception is logged and returned as an exception response carrying the
 * logged message. ASP.NET compatibility is required so that HttpContext is available inside
 * operations.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using System.Web;
using System.Xml.Serialization;
using DalraZo.Contract;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.GatewayBL.Communicator;
using DalraZo.Helpers.Services;
using DalraZo.TestCommbox.BL;
using DalraZo.WebSite.GatewayHub;


namespace DalraZo.WebSite.Services
{
    [ServiceContract]
    [AspNetCompatibilityRequirements(RequirementsMode = AspNetCompatibilityRequirementsMode.Required)]
    public partial class AllServices
    {
        /// <summary>
        /// Gateway and TouchController modes stamp the in-process activity time that
        /// GetLastUserActivityDT reads back. Web mode extends the session named by the userToken
        /// header. Any other runtime mode matches no case, so the result stays false, yet it is
        /// still returned as a normal response rather than an exception response.
        /// </summary>
        [OperationContract, WebInvoke(Method= "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//KeepAlive
        public clsHelper_ServiceResponse<bool> KeepAlive()
        {
            // One factory produces both the success response and the exception response for the
            // bool result type.
            clsHelper_ServiceResponse<bool>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> theServiceResponse;
            string theExceptionMessage = "";

            try
            {
                bool vrServiceResponseResults = false;
                clsResponseError vrResponseErrorObj = null;//Initialize

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case (eRuntimeModes.Gateway):
                    case (eRuntimeModes.TouchController):
                        {
                            // This uses local time, not UTC, and GetLastUserActivityDT converts
                            // the same value to an OLE date.
                            clsGlobals.LastUserActivityDT = DateTime.Now;

                            vrServiceResponseResults = true;
                            break;
                        }
                        
                    case (eRuntimeModes.Web):
                        { 
                            // The null checks let the call run outside a live HTTP request without
                            // throwing. When the userToken header is missing or blank, no session
                            // is extended.
                            if(HttpRuntime.Cache != null && HttpContext.Current != null &&  HttpContext.Current.Request != null && 
                                HttpContext.Current.Request.Headers != null && !string.IsNullOrWhiteSpace(HttpContext.Current.Request.Headers["userToken"]))
                                {
                                    clsMngStat_UsersSessions.KeepAliveUserSession(HttpContext.Current.Request.Headers["userToken"]);
                                }

                            // The result is true even when no token was sent, so it reports that
                            // the call reached the server, not that a session was found.
                            vrServiceResponseResults = true;
                            break;
                        }
                        

                }

                theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults);
                // No branch above assigns an error object, so ErrorObj is null on this path.
                theServiceResponse.ErrorObj = vrResponseErrorObj;
            }
            catch (Exception ex)
            {
                // The log manager returns the text it logged, and that text becomes the message of
                // the exception response, which uses code 0.
                theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.KeepAlive");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }
            return theServiceResponse;

        }

        /// <summary>
        /// Returns the last activity time as an OLE Automation date, which is a day count with the
        /// time of day as its fraction. Web mode and any unlisted mode return 0.
        /// </summary>
        [OperationContract, WebInvoke(Method = "GET", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//GetLastUserActivityDT
        public double GetLastUserActivityDT()
        {
            double vrLastUserActivityDT_OleDate = 0D;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case (eRuntimeModes.Gateway):
                    case (eRuntimeModes.TouchController):
                        {
                            // The fractional part encodes the time of day; for example, 6:00 AM
                            // gives a fraction of 0.25 and noon gives 0.5.
                            vrLastUserActivityDT_OleDate = clsGlobals.LastUserActivityDT.ToOADate();
                            break;
                        }

                    case (eRuntimeModes.Web):
                        {
                            break;
                        }


                }
            }
            catch (Exception ex)
            {
                // The exception is only logged, so the caller receives 0, which cannot be told
                // apart from the Web-mode result.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetLastUserActivityDT");
            }

            return vrLastUserActivityDT_OleDate;
        }

        /// <summary>
        /// Writes the client-supplied text as an info entry to all logs, tagged as a client action.
        /// No runtime-mode check is applied.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//WriteLogEntry
        public clsHelper_ServiceResponse<bool> WriteLogEntry(string prmLogMessage)
        {

            clsHelper_ServiceResponse<bool>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> theServiceResponse;

            string theExceptionMessage = "";

            try
            {
                bool vrServiceResponseResults = false;//Default

                    clsResponseError vrResponseErrorObj = null;//Initialize

                    // If this logging call throws, the catch block logs the exception through the
                    // same log manager.
                    clsGlobals.LogManagerObj.AddInfoMessageToAllLogs(prmLogMessage, eLogActionType.Client);

                    vrServiceResponseResults = true;

                
                theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults);  
                // ErrorObj is null here, so a successful call returns true with no error object.
                theServiceResponse.ErrorObj = vrResponseErrorObj;
                
            }
            catch (Exception ex)
            {
                theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.WriteLogEntry");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }



        /// <summary>
        /// Returns the server's local time as ticks, which are 100-nanosecond intervals since 1
        /// January of year 1. Because the value is local rather than UTC, the caller must allow for
        /// the server's time-zone offset.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public long GetServerDate()
        {
            return DateTime.Now.Ticks;
        }

        /// <summary>
        /// Answers only when the application is the central web and the runtime mode is Web. Every
        /// other configuration returns a normal response wrapping null.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//GetGatewayCommunicationStatus
        public clsHelper_ServiceResponse<clsCommunicationStatus> GetGatewayCommunicationStatus(clsCommunicationStatus prmGatewayCommStatusRequest)
        {
            clsHelper_ServiceResponse<clsCommunicationStatus>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<clsCommunicationStatus>.Factory();
            clsHelper_ServiceResponse<clsCommunicationStatus> theServiceResponse = null;

            clsCommunicationStatus vrServiceResponseResults = null;

            try
            {
                if(clsMngStat_AppSettings.IsCentralWeb)//If Central Web
                {
                    switch (clsMngStat_AppSettings.RuntimeMode)
                    {
                        case (eRuntimeModes.Web):
                        {
                            // The lookup is delegated to the web gateway-requests singleton, which
                            // resolves the status from the incoming request object.
                            vrServiceResponseResults = clsMngIns_GatewaysRequests_Web.Instace.GetGatewayCommunicationStatus(prmGatewayCommStatusRequest);
                            break;
                        }
                    }
                }

                theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults);
            }
            catch (Exception ex)
            {
                string theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.GetGatewayServerUrl");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }


        /// <summary>
        /// Uses the same gating as GetGatewayCommunicationStatus, so outside a central web in Web
        /// mode the caller gets a success response with a null URL.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//GetGatewayServerUrl
        public clsHelper_ServiceResponse<string> GetGatewayServerUrl(clsGatewayInfo prmGatewayInfo)
        {
            clsHelper_ServiceResponse<string>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<string>.Factory();
            clsHelper_ServiceResponse<string> theServiceResponse = null;

            string vrServiceResponseResults = null;

            try
            {
                if (clsMngStat_AppSettings.IsCentralWeb)//If Central Web
                {
                    switch (clsMngStat_AppSettings.RuntimeMode)
                    {
                        case (eRuntimeModes.Web):
                        {
                            vrServiceResponseResults = clsMngIns_GatewaysRequests_Web.Instace.GetGatewayServerUrl(prmGatewayInfo);
                            break;
                        }
                    }
                }

                theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults);
            }
            catch (Exception ex)
            {
                string theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.GetGatewayServerUrl");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }



        /// <summary>
        /// Simulator mode builds the data locally from the communicator. Web mode relays the
        /// request to the user's connected gateway and blocks for its reply. Any other mode returns
        /// a success response wrapping null.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//Communicator_GetData
        public clsHelper_ServiceResponse<clsAlarmSystemResponseExtended> Communicator_GetData(eAlarmSystemDataTypes prmAlarmSystemDataType, Dictionary<string, string> prmDicParams)
        {
            clsHelper_ServiceResponse<clsAlarmSystemResponseExtended>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<clsAlarmSystemResponseExtended>.Factory();
            clsHelper_ServiceResponse<clsAlarmSystemResponseExtended> theServiceResponse = null;

            clsAlarmSystemResponseExtended vrServiceResponseResults = null;

            try
            {
                clsResponseError vrResponseErrorObj = null;//Initialize

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case (eRuntimeModes.Simulator):
                    {
                        // The notification returned by the communicator is wrapped in the extended
                        // response type, which adds the DataSet and contacts-list fields used
                        // below.
                        vrServiceResponseResults = new clsAlarmSystemResponseExtended(clsMngStat_Communicator.GetAlarmSystemNotification(prmAlarmSystemDataType, prmDicParams));

                        if (eAlarmSystemDataTypes.Alarm_Call_Log == prmAlarmSystemDataType)
                        {
                            // For call-log data, the DataSet's table is reshaped into a key-value
                            // table before it is returned.
                            vrServiceResponseResults.DsData = clsMngStat_Communicator.ConvertCommIItable2KeyValueTable(vrServiceResponseResults.DsData); //Change CommIItable to KeyValueTable
                        }
                        if (eAlarmSystemDataTypes.GetPagers == prmAlarmSystemDataType)
                        {
                            // For pagers, the first table is converted to a contacts list. An
                            // empty list is substituted when there are no tables, so the list is
                            // not left null. A null DsData would throw and end in the catch block.
                            if (vrServiceResponseResults.DsData.Tables.Count >= 1) { vrServiceResponseResults.lstContacts = clsMngStat_Communicator.ExportDataSetToUsers(vrServiceResponseResults.DsData.Tables[0]); }
                            else { vrServiceResponseResults.lstContacts = new List<object>();}
                        }
                     
                        break;
                    }

                    case (eRuntimeModes.Web):
                    {
                        // All four conditions must hold: a current user, a gateway object, a live
                        // connection and a client proxy. If any one fails, results stay null and
                        // the caller gets a success response with null results, not an error.
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)//If connected
                        {
                            // The operation-name string and the wrapped parameters travel with the
                            // request. The metadata's SpecificGatewayRequestID is what pairs this
                            // request with its reply.
                            var vrGatewayRequestObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsCommunicator_GetDataParams>("Communicator_GetData", new clsCommunicator_GetDataParams(prmAlarmSystemDataType, prmDicParams));

                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Communicator_GetData -> Before call gateway method", eLogActionType.Info_Gateway_Comm, vrGatewayRequestObj);
                            // The return value of this client call is not used; the gateway's
                            // answer is collected by the wait that follows.
                            clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Communicator_GetData(vrGatewayRequestObj);

                            // Waits on the connected gateway object for the reply carrying this
                            // request ID, then extracts the typed result and error from it.
                            var vrProxyResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsAlarmSystemResponseExtended>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, vrGatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);

                            vrResponseErrorObj = vrProxyResponse.ErrorObj;
                            vrServiceResponseResults = vrProxyResponse.ResultsObj;

                            // The reply becomes an exception response only when the gateway sent
                            // an error and no results. When both are present, the results are
                            // returned and the error object is not attached to the response.
                            if (vrResponseErrorObj != null && vrServiceResponseResults == null)
                            {
                                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, vrResponseErrorObj.ErrorMessage);
                            }

                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Communicator_GetData -> Complete Process", eLogActionType.Info_Gateway_Comm_Response, vrProxyResponse);
                        }

                        break;
                    }
                }


                    // A success response is built only if the gateway-error branch did not already
                    // create an exception response.
                    if (theServiceResponse == null) { theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults); }
            }
            catch (Exception ex)
            {
                string theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Communicator_GetData");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }


        /// <summary>
        /// Both modes require the current user to be a farm admin. A missing user, a non-admin
        /// user, or a disconnected gateway yields a success response wrapping null rather than an
        /// error.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//Communicator_SetData
        public clsHelper_ServiceResponse<clsAlarmSystemResponse> Communicator_SetData(eAlarmSystemDataTypes prmAlarmSystemDataType, DataSet prmDsData)
        {
            clsHelper_ServiceResponse<clsAlarmSystemResponse>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<clsAlarmSystemResponse>.Factory();
            clsHelper_ServiceResponse<clsAlarmSystemResponse> theServiceResponse = null;

            clsAlarmSystemResponse vrServiceResponseResults = null;

            try
            {
                clsResponseError vrResponseErrorObj = null;//Initialize
                clsFarmUser vrCurrUser = null;//Initialize

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case (eRuntimeModes.Simulator):
                        {
                            // Simulator mode reads the current user from the global requests
                            // manager, while Web mode reads it from the web gateway-requests
                            // singleton.
                            if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                            {
                                vrCurrUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                                // A non-admin user gets no result and no error, so the client
                                // receives null results.
                                if (vrCurrUser.IsFarmAdmin) { vrServiceResponseResults = clsMngStat_Communicator.SetAlarmSystemNotification(prmAlarmSystemDataType, prmDsData); }
                            }

                            break;
                        }

                    case (eRuntimeModes.Web):
                        {
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                vrCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                                // The admin check is combined with the same connection checks used
                                // in Communicator_GetData, so the data is forwarded only to a
                                // connected gateway.
                                if (vrCurrUser.IsFarmAdmin && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)//If connected
                                {
                                    var vrGatewayRequestObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsCommunicator_SetDataParams>("Communicator_SetData", new clsCommunicator_SetDataParams(prmAlarmSystemDataType, prmDsData));

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Communicator_SetData -> Before call gateway method", eLogActionType.Info_Gateway_Comm, vrGatewayRequestObj);
                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Communicator_SetData(vrGatewayRequestObj);

                                    var vrProxyResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsAlarmSystemResponse>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, vrGatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);

                                    vrResponseErrorObj = vrProxyResponse.ErrorObj;
                                    vrServiceResponseResults = vrProxyResponse.ResultsObj;

                                    // As in Communicator_GetData, an error with no results becomes
                                    // an exception response, and an error alongside results is
                                    // dropped.
                                    if (vrResponseErrorObj != null && vrServiceResponseResults == null)
                                    {
                                        theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, vrResponseErrorObj.ErrorMessage);
                                    }

                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Communicator_SetData -> Complete Process", eLogActionType.Info_Gateway_Comm_Response, vrProxyResponse);
                                }
                            }

                            break;
                        }
                }
                // This is skipped when the gateway-error branch above has already set an exception
                // response.
                if (theServiceResponse == null) { theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults); }
            }
            catch (Exception ex)
            {
                string theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Communicator_SetData");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }


        /// <summary>
        /// Returns fresh default alarm settings only in Simulator mode for a farm-admin user. Every
        /// other mode or user receives a success response wrapping null.
        /// </summary>
        [OperationContract, WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]//GetAlarmSettingsDefaults
        public clsHelper_ServiceResponse<clsAlarmSettings> GetAlarmSettingsDefaults()
        {
            clsHelper_ServiceResponse<clsAlarmSettings>.Factory theServiceResponseFactory = new clsHelper_ServiceResponse<clsAlarmSettings>.Factory();
            clsHelper_ServiceResponse<clsAlarmSettings> theServiceResponse = null;

            try
            {
                clsAlarmSettings vrServiceResponseResults = null;//Initialize

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case (eRuntimeModes.Simulator):
                        {
                            if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                            {
                                if (clsGlobals.GatewayRequestsManagerObj.CurrUser.IsFarmAdmin)
                                {
                                    // The default values are whatever the clsAlarmSettings
                                    // constructor assigns.
                                    vrServiceResponseResults = new clsAlarmSettings();
                                }
                            }

                            break;
                        }
                }

                theServiceResponse = theServiceResponseFactory.CreateResponse(vrServiceResponseResults);
            }
            catch (Exception ex)
            {
                // The log context name passed here differs from the method name, so searches of
                // the log need to use this string.
                string theExceptionMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAlarmSettings");
                theServiceResponse = theServiceResponseFactory.CreateExceptionResponse(0, theExceptionMessage);
            }

            return theServiceResponse;
        }
    }
}
