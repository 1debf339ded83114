/*
 * Exposes WCF web operations on the shared service class: deleting a farm user, querying event
 * logs and event types, reading a cached dashboard activity value, and test-runner operations for
 * registering a combox, logging in and running tests. Most operations switch on
 * clsMngStat_AppSettings.RuntimeMode. In DoubleServiceAPI_ClassicManager mode they take the user
 * from clsGlobals.GatewayRequestsManagerObj and call static managers directly. In
 * TripleService_WebData mode they take the user from clsMngIns_GatewaysRequests_Web.Instace and
 * use clsGlobals.WebDBObj, or forward the request to the user's connected gateway and wait for its
 * reply. Admin-gated operations build their reply after the switch: no user gives a not-in-session
 * response, a non-admin gets a not-authorized one, and an admin gets the result. Caught exceptions
 * are logged, and the key the log manager returns is placed in an exception response.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using System.Web;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.GatewayBL;
using DalraZo.Contract;
using DalraZo.Helpers.Logger;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.Services;
using ClosedXML.Excel;
using DalraZo.Helpers;
using DalraZo.WebSite.Services;
using System.Diagnostics;
using LorviNor.Contract;
using Element.Common.Std;
using DalraZo.Helpers.Validation;
using DalraZo.TestCommbox.BL;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        /// <summary>
        /// Deletes a farm user for a farm admin. Classic mode deletes through the gateway database
        /// manager. Web mode sends the request to the connected gateway and blocks until the
        /// matching reply arrives. The switch only gathers the user and the result; the response
        /// type is decided after it.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> DeleteFarmUser(int prmUserID)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory factoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsResponseError error = new clsResponseError();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> response;
            // Stays null when the runtime mode matches neither case, when the user is missing or
            // not an admin, or when the web-mode gateway check fails.
            clsHelper_ServiceSaveReponse serviceResult = null;
            string exceptionKey = "";
            try
            {
                clsFarmUser currUser = null;
                // Any other runtime mode leaves currUser null, so the method falls through to a
                // not-in-session response.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (currUser != null)
                        {
                            if (currUser.IsFarmAdmin)
                            {
                                serviceResult = clsMngStat_GatewayDB.DeleteFarmUser(prmUserID);
                            }
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        // The lambda does not use its argument. It checks the singleton's
                        // connected gateway object, that object's IsConnected flag and the gateway
                        // client, all three of which the forwarding steps below dereference.
                        Func<dynamic, bool> fnCheckGatewayObj = new Func<dynamic, bool>((c) => clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null);

                        // The gateway check runs before the IsFarmAdmin test. An admin whose
                        // gateway is not connected skips forwarding, leaving serviceResult null,
                        // and still reaches the admin branch below, which wraps that null in a
                        // normal response.
                        if (currUser != null && fnCheckGatewayObj(currUser) && currUser.IsFarmAdmin)
                        {
                            // The connection object is kept in a local so the same instance
                            // creates the request and is passed to the wait below.
                            clsGatewayConnections currUserGatewayObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;

                            // Builds the gateway request from the operation name "DeleteFarmUser"
                            // and the user id. Its metadata carries the SpecificGatewayRequestID
                            // that later pairs the reply with this request.
                            clsGatewayRequest<int> reqObj = currUserGatewayObj.CreateNewWebRequestObj("DeleteFarmUser", prmUserID);

                            // Logged before the send, so the log shows the request even if the
                            // gateway call throws.
                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> DeleteFarmUser -> Before call gateway method", eLogActionType.Web_Service_DeleteFarmUser_BeforeCallGatewayMethod, reqObj);
                            // The outcome is not read from this call; it is collected by the wait
                            // on the next step.
                            clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.DeleteFarmUser(reqObj);

                            // Waits for the reply whose request id matches the one just sent. Its
                            // ResultsObj becomes the service result.
                            clsGatewayResponse<clsHelper_ServiceSaveReponse> resObj = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(currUserGatewayObj, reqObj.GatewayRequestMetadata.SpecificGatewayRequestID);
                            serviceResult = resObj.ResultsObj;
                            // The completion entry logs the response object, not the request.
                            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> DeleteFarmUser -> Complete Process", eLogActionType.Web_Service_DeleteFarmUser_CompleteProcess, resObj);
                        }


                        break;
                }


                // Authorization is decided here from the user captured in the switch, separately
                // from whether a result was produced.
                if (currUser != null)
                {
                    if (currUser.IsFarmAdmin)
                    {
                        response = factoryObj.CreateResponse(serviceResult);
                    }
                    else
                    {
                        // Non-admin users get this fixed English message; nothing was deleted for
                        // them because every call in the switch is behind IsFarmAdmin.
                        response = factoryObj.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                    }
                }
                else
                {
                    // No logged-in user, or a runtime mode outside the switch, gives a
                    // not-in-session response with an empty message.
                    response = factoryObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                // The function name tags the log entry, and the returned key goes to the client so
                // the logged exception can be found.
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.DeleteFarmUser");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Returns one page of log events for a farm admin. The paging, sorting and filter
        /// arguments are passed unchanged to the data layer, together with the client's language
        /// name. Classic mode queries through the gateway database manager and web mode through
        /// clsGlobals.WebDBObj. Nullable timestamps and the other filters reach the data layer as
        /// given, without checks here.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponsePageData> GetLogEvents(int prmPageNumber, int prmPageSize, string prmSortDirection, string prmSortColumn,
                                string prmGatewayName, DateTime? prmTimeStampFrom, DateTime? prmTimeStampTo, int prmEventID, int prmSubEventID, string prmUserName, string prmCommandID)
        {
            clsHelper_ServiceResponse<clsResponsePageData>.Factory factoryObj = new clsHelper_ServiceResponse<clsResponsePageData>.Factory();
            clsResponseError error = new clsResponseError();
            clsHelper_ServiceResponse<clsResponsePageData> response;
            clsResponsePageData serviceResult = null;
            string exceptionKey = "";
            try
            {
                clsFarmUser currUser = null;
                // Read once before the switch so both branches pass the same language to the
                // query.
                string currentLanguageName = clsGlobals.ClientLanguageName;

                // Only the data source differs between the two cases; the admin gate is the same.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (currUser != null)
                        {
                            if (currUser.IsFarmAdmin)
                            {
                                serviceResult = clsMngStat_GatewayDB.GetLogEvents(prmPageNumber, prmPageSize, prmSortDirection, prmSortColumn, prmGatewayName, prmTimeStampFrom, prmTimeStampTo, prmEventID, prmSubEventID, prmUserName, prmCommandID, currentLanguageName);
                            }
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currUser != null)
                        {
                            if (currUser.IsFarmAdmin)
                            {
                                serviceResult = clsGlobals.WebDBObj.GetLogEvents(prmPageNumber, prmPageSize, prmSortDirection, prmSortColumn, prmGatewayName, prmTimeStampFrom, prmTimeStampTo, prmEventID, prmSubEventID, prmUserName, prmCommandID, currentLanguageName);
                            }

                        }
                        break;
                }


                // The same three-way outcome as the other admin operations: no user, non-admin, or
                // admin with the result. An admin gets the result even if it is null.
                if (currUser != null)
                {
                    if (currUser.IsFarmAdmin)
                    {
                        response = factoryObj.CreateResponse(serviceResult);
                    }
                    else
                    {
                        response = factoryObj.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                    }
                }
                else
                {
                    response = factoryObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.GetLogEvents");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;

        }

        /// <summary>
        /// Returns the event log rows for one request id string, in the client's language, to farm
        /// admins only. Classic mode reads through the gateway database manager and web mode
        /// through clsGlobals.WebDBObj.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseDataTable> GetSpecificRequestEventLogs(string prmSpecificRequestID)
        {
            clsHelper_ServiceResponse<clsResponseDataTable>.Factory factoryObj = new clsHelper_ServiceResponse<clsResponseDataTable>.Factory();
            clsResponseError error = new clsResponseError();
            clsHelper_ServiceResponse<clsResponseDataTable> response;
            clsResponseDataTable serviceResult = null;
            string exceptionKey = "";
            try
            {
                clsFarmUser currUser = null;
                // The language is passed with the id, so the rows come back in the client's
                // current language.
                string currentLanguageName = clsGlobals.ClientLanguageName;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (currUser != null)
                        {
                            if (currUser.IsFarmAdmin)
                            {
                                serviceResult = clsMngStat_GatewayDB.GetSpecificRequestEventLogs(prmSpecificRequestID, currentLanguageName);
                            }
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currUser != null)
                        {
                            if (currUser.IsFarmAdmin)
                            {
                                serviceResult = clsGlobals.WebDBObj.GetSpecificRequestEventLogs(prmSpecificRequestID, currentLanguageName);
                            }
                        }
                        break;
                }


                // As in the other admin operations, a missing user gives not-in-session and a
                // non-admin gives not-authorized.
                if (currUser != null)
                {
                    if (currUser.IsFarmAdmin)
                    {
                        response = factoryObj.CreateResponse(serviceResult);
                    }
                    else
                    {
                        response = factoryObj.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                    }
                }
                else
                {
                    response = factoryObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.GetSpecificRequestEventLogs");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;

        }

        /// <summary>
        /// Returns the event type list in the client's language to farm admins. Both runtime modes
        /// call the same clsMngStat_LogActions.GetEventTypes; the switch only decides where the
        /// current user comes from.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseEventTypes> GetEventTypes()
        {
            clsHelper_ServiceResponse<clsResponseEventTypes>.Factory factoryObj = new clsHelper_ServiceResponse<clsResponseEventTypes>.Factory();
            clsResponseError error = new clsResponseError();
            clsHelper_ServiceResponse<clsResponseEventTypes> response;
            clsResponseEventTypes serviceResult = null;
            string exceptionKey = "";
            try
            {
                string currentLanguageName = clsGlobals.ClientLanguageName;

                // Named userObj here, but it serves the same role as currUser in the operations
                // above.
                clsFarmUser userObj = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        userObj = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                        if (userObj != null)
                        {
                            if (userObj.IsFarmAdmin)
                            {
                                serviceResult = clsMngStat_LogActions.GetEventTypes(currentLanguageName);
                            }
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        userObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (userObj != null)
                        {
                            if (userObj.IsFarmAdmin)
                            {
                                serviceResult = clsMngStat_LogActions.GetEventTypes(currentLanguageName);
                            }
                        }
                        break;
                }

                // A runtime mode outside the switch leaves userObj null, which gives a
                // not-in-session response.
                if (userObj != null)
                {
                    if (userObj.IsFarmAdmin)
                    {
                        response = factoryObj.CreateResponse(serviceResult);
                    }
                    else
                    {
                        response = factoryObj.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                    }
                }
                else
                {
                    response = factoryObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.GetEventTypes");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// A GET operation that returns a plain double instead of a wrapped response. It reads the
        /// dashboard activity value from the ASP.NET cache and does no user or mode check.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "GET", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public double CheckDashboardActivity()
        {
            // Zero is returned when the cache entry is missing, holds another type, or reading it
            // throws.
            double result = 0;
            try
            {
                // The "as" cast yields null for a missing entry or one of another type, so both
                // cases fall through to the default of zero.
                clsCheckDashboardActivity_Results resObj = HttpRuntime.Cache["DashboardActivityObj"] as clsCheckDashboardActivity_Results;
                if (resObj != null)
                {
                    result = resObj.InDashboardDT;
                }
            }
            catch (Exception ex)
            {
                // The exception is logged but not reported to the caller, who just gets zero.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.CheckDashboardActivity");
            }

            return result;
        }

        /// <summary>
        /// Checks whether a combox serial number can be registered and reports the outcome as a
        /// save response. No user or admin check is made. When the check fails, one validation
        /// notification is added instead of an error.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> TestRunner_IsRegisterComboxValid(string prmSerialNumber)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory factoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> response = null;
            // Stays false for a runtime mode outside the switch, so such modes always add the
            // notification below.
            bool result = false;
            clsHelper_ServiceSaveReponse saveResult = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        {
                            result = clsMngStat_TestsRunner.IsRegisterComboxValid(prmSerialNumber);
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        {
                            result = clsGlobals.WebDBObj.IsRegisterComboxValid(prmSerialNumber);
                        }
                        break;
                }

                List<clsValidationNotification> lstValidationNotifications = new List<clsValidationNotification>();
                // A false result, or a mode that never set it, adds a notification under the
                // language key "AP_TestCommbox_Commbox_Exists".
                if (result == false)
                {
                    lstValidationNotifications.Add(new clsValidationNotification
                    {
                        MessageLanguageKey = "AP_TestCommbox_Commbox_Exists"
                    });
                }

                // The save response is built from 0 and the notification list, which is empty when
                // the serial number passed the check.
                saveResult = new clsHelper_ServiceSaveReponse(0, lstValidationNotifications);
                response = factoryObj.CreateResponse(saveResult);
            }
            catch (Exception ex)
            {
                string exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestRunner_IsRegisterComboxValid");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Registers a combox with a comment, serial number and version for the current user.
        /// Classic mode uses the logged-in user, replaces the client's version with the running
        /// system version, and after a valid registration reloads the gateway data and logs the
        /// user out. Web mode registers through clsGlobals.WebDBObj with the version as sent.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> TestRunner_RegisterCombox(string prmComments, string prmSerialNumber, string prmVersionNumber)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory factoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> response = null;
            clsFarmUser userObj = null;
            clsHelper_ServiceSaveReponse saveResult = null;

            try
            {
                var runtimeMode = clsMngStat_AppSettings.RuntimeMode;

                switch (runtimeMode)
                {
                    case eRuntimeModes.DoubleServiceAPI_ClassicManager:
                        {
                            // Classic mode looks up the logged-in user through clsFarmUser, not
                            // through the gateway requests manager used by the other operations.
                            userObj = clsFarmUser.GetLoggedInUser();

                            if (userObj != null)
                            {
                                // The client's version argument is overwritten, so in classic mode
                                // the stored version always comes from
                                // clsGlobals.CurrentSystemVersion.
                                prmVersionNumber = clsGlobals.CurrentSystemVersion.Version;

                                saveResult = clsMngStat_TestsRunner.RegisterCombox(userObj, prmComments, prmSerialNumber, prmVersionNumber);
                                // The follow-up steps run only when the registration result is
                                // valid.
                                if (saveResult.isValid == true)
                                {
                                    // Gateway data is reloaded before the logout, using the data
                                    // just registered. Logout uses the token of the user who
                                    // registered.
                                    clsGlobals.GatewayRequestsManagerObj.InitializeGatewayData();
                                    clsFarmUser.Logout(userObj.UserToken);
                                }
                            }
                            else
                            {
                                // Without a logged-in user nothing is registered. A notification
                                // under "AP_TestCommbox_Login_Required" is returned in an
                                // otherwise empty save response.
                                saveResult = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
                                saveResult.lstValidationNotifications.Add(new clsValidationNotification
                                {
                                    MessageLanguageKey = "AP_TestCommbox_Login_Required"
                                });
                            }
                        }
                        break;
                    case eRuntimeModes.TripleService_WebData:
                        {
                            // A fresh list per call; it stays empty when registration succeeds.
                            List<clsValidationNotification> lstValidationNotifications = new List<clsValidationNotification>();

                            // In web mode a missing user adds no notification, so the response
                            // carries an empty list even though nothing was registered.
                            userObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            if (userObj != null)
                            {
                                bool result = clsGlobals.WebDBObj.RegisterCombox(userObj, prmComments, prmSerialNumber, prmVersionNumber);
                                // A false result from the web data layer is reported under
                                // "AP_TestCommbox_Combox_Already_Registered".
                                if (result == false)
                                {
                                    lstValidationNotifications.Add(new clsValidationNotification
                                    {
                                        MessageLanguageKey = "AP_TestCommbox_Combox_Already_Registered"
                                    });
                                }
                            }

                            saveResult = new clsHelper_ServiceSaveReponse(0, lstValidationNotifications);
                        }
                        break;
                }

                // For a runtime mode outside the switch, saveResult is still null and is wrapped
                // as is.
                response = factoryObj.CreateResponse(saveResult);
            }
            catch (Exception ex)
            {
                string exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestRunner_RegisterCombox");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Returns the latest product version string for a product type id. Only web mode queries
        /// the data layer.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<string> TestRunner_GetLatestProductVersion(int prmProductTypeID)
        {
            clsHelper_ServiceResponse<string>.Factory factoryObj = new clsHelper_ServiceResponse<string>.Factory();
            // In any mode other than TripleService_WebData this stays null, and null is returned
            // to the caller instead of a wrapped response.
            clsHelper_ServiceResponse<string> response = null;

            try
            {
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.TripleService_WebData)
                {
                    string result = clsGlobals.WebDBObj.GetLatestWebProductVersion(prmProductTypeID);
                    response = factoryObj.CreateResponse(result);
                }
            }
            catch (Exception ex)
            {
                string exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestRunner_GetLatestProductVersion");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Logs a test-runner user in. The call goes to clsMngStat_TestsRunner.Login in every
        /// runtime mode, and the login result is wrapped without further checks here.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> TestRunner_Login(string prmUsername, string prmPassword)
        {
            clsHelper_ServiceResponse<clsCheckLoginResult>.Factory factoryObj = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            clsHelper_ServiceResponse<clsCheckLoginResult> response = null;

            try
            {
                clsCheckLoginResult loginResult = clsMngStat_TestsRunner.Login(prmUsername, prmPassword);
                response = factoryObj.CreateResponse(loginResult);
            }
            catch (Exception ex)
            {
                string exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestRunner_Login");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Runs one test by id on a serial number, with a confirmation serial number and a
        /// diagnostic-mode flag. The test runs only in classic mode when
        /// clsGlobals.TestsRunnerManager exists. Otherwise null results are wrapped in a normal
        /// response.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsRunTestsResults> TestsRunner_RunTest(int prmTestID, string prmSerialNumber, string prmConfirmSerialNumber, bool prmIsDiagnosticMode)
        {
            clsHelper_ServiceResponse<clsRunTestsResults>.Factory factoryObj = new clsHelper_ServiceResponse<clsRunTestsResults>.Factory();
            clsHelper_ServiceResponse<clsRunTestsResults> response;
            string exceptionKey = "";

            clsRunTestsResults results = null;

            try
            {
                // Never assigned after this line, so ErrorObj is always set to null below.
                clsResponseError error = null;
                // The manager null check guards the call, so a missing manager yields null results
                // instead of an exception.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.DoubleServiceAPI_ClassicManager && clsGlobals.TestsRunnerManager != null)
                {
                    results = clsGlobals.TestsRunnerManager.RunTest(prmTestID, prmSerialNumber, prmConfirmSerialNumber, prmIsDiagnosticMode);
                }


                // The response is created even when no test ran, so callers must handle null
                // results.
                response = factoryObj.CreateResponse(results);
                // Assigned after creation, this replaces whatever ErrorObj the factory set.
                response.ErrorObj = error;
            }
            catch (Exception ex)
            {
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestsRunner_RunAllTests()");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }

        /// <summary>
        /// Runs the full test set through clsGlobals.TestsRunnerManager, but only in classic mode
        /// with a non-null manager. In other cases the response wraps null results.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsRunTestsResults> TestsRunner_RunAllTests()
        {
            clsHelper_ServiceResponse<clsRunTestsResults>.Factory factoryObj = new clsHelper_ServiceResponse<clsRunTestsResults>.Factory();
            clsHelper_ServiceResponse<clsRunTestsResults> response;
            string exceptionKey = "";

            clsRunTestsResults results = null;

            try
            {
                clsResponseError error = null;
                // The same mode and manager guard as the single-test operation.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.DoubleServiceAPI_ClassicManager && clsGlobals.TestsRunnerManager != null)
                {
                    results = clsGlobals.TestsRunnerManager.RunAllTests();
                }


                response = factoryObj.CreateResponse(results);
                // error is never reassigned, so ErrorObj is always set to null here as well.
                response.ErrorObj = error;
            }
            catch (Exception ex)
            {
                exceptionKey = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, functionName: "AllServices.TestsRunner_RunAllTests()");
                response = factoryObj.CreateExceptionResponse(0, exceptionKey);
            }

            return response;
        }
    }
}
