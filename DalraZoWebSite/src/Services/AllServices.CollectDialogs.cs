/*
 * Exposes web service operations, marked with WCF attributes, for collect settings, cancelling a
 * collect, version info, available LorviNors and their log, gateway licenses, comparison fields,
 * external devices and push users. Every operation reads the static RuntimeMode and switches on
 * it, and a mode with no case does nothing. In that case the response wraps whatever the method
 * started with: null, an empty default object, or an empty validation list. Any exception is
 * logged, and its log reference is sent back in an exception response with code 0. In Web mode,
 * Collect_GetCollect sends the request to the connected gateway and then blocks until the reply
 * with the matching request ID arrives.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers;
using DalraZo.GatewayBL;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using DalraZo.TestCommbox.BL;
using DalraZo.Contract;
using DalraZo.Core.GatewayDB;
using LorviNor.Contract;
using DalraZo.Core.Enums;
using System.Data;
using DalraZo.Core.Collect;
using System.ServiceModel.Activation;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region Collect

        /// <summary>
        /// מביא את נתוני הדאטה
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCollectSettings> Collect_GetCollect()
        {
            // The factory builds both the normal and the exception response for the same result
            // type, so either path returns the same shape to the client.
            var resFactory=new clsHelper_ServiceResponse<clsCollectSettings>.Factory();
            clsHelper_ServiceResponse<clsCollectSettings> res = null;
            clsFarmUser lastAuthenticatedUser;
            // Stays null unless one of the branches below fills it, so an unknown mode, a missing
            // user or a non-admin user all produce a normal response wrapping null rather than an
            // error.
            clsCollectSettings lst = null;

            try
            {
                // RemoteGateway reads the collect data locally on the gateway, while Web has no
                // local data and must relay the request over the user's gateway connection.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        // With no current user nothing is fetched, and the call still succeeds
                        // with a null result.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            lastAuthenticatedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                            // Only a farm admin gets the data; other users fall through to the
                            // null result without any error.
                            if (lastAuthenticatedUser.IsFarmAdmin)
                                lst = clsSvc_RNBL_Gateway.GetCollectData();
                        }
                        break;
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            lastAuthenticatedUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // All four checks must pass before a request is built: a connected
                            // gateway object, a live client to send through, and an admin user. If
                            // any one fails, nothing is sent or logged.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null &&
                            clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected &&
                            clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null &&
                            lastAuthenticatedUser.IsFarmAdmin)
                            {
                                // The connected gateway object creates the request, and its
                                // metadata carries the SpecificGatewayRequestID that later pairs
                                // the gateway's reply with this call; the string names the gateway
                                // operation to run.
                                clsGatewayRequest<clsCollectSettings> requestObj =
                            clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsCollectSettings>("Collect_GetCollectData");

                                // The request object is logged before the send, so a request that
                                // never gets answered still leaves a trace.
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_GetCollect -> Before call gateway method", DalraZo.Contract.eLogActionType.Process, requestObj);

                                // Sending returns no data; the result arrives separately and is
                                // picked up by the wait below.
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Collect_GetCollectData(requestObj);

                                // Blocks this service call until the gateway response tagged with
                                // the same request ID arrives. Any exception thrown while waiting,
                                // or while reading the result, is handled by the catch below as an
                                // exception response.
                                clsGatewayResponse<clsCollectSettings> responseObj = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsCollectSettings>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, requestObj.GatewayRequestMetadata.SpecificGatewayRequestID);
                                lst = responseObj.ResultsObj;

                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_GetCollect -> Complete Process", DalraZo.Contract.eLogActionType.ProcessComplete, responseObj);
                            }
                        }
                        break;
                    default:
                        break;
                }

                // Reached on every non-exception path, including those where lst is still null.
                res = resFactory.CreateResponse(lst);
            }
            catch (Exception ex)
            {
                // AddExceptionMessageToLog returns a string that identifies the logged entry; it
                // becomes the error text in the response so the client's error can be matched to
                // the log.
                string errPref = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Collect_GetCollect");

                // Code 0 is used for every exception response in this class; the log reference is
                // what tells errors apart.
                res = resFactory.CreateExceptionResponse(0, errPref);
            }

            return res;
        }

        /// <summary>
        /// ביטול פעולת איסוף
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> Collect_CancelCollect()
        {
            var resFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> res = null;

            // Nothing adds to this list, so the save response always carries an empty validation
            // list.
            List<clsValidationNotification> lstValidationErrors = new List<clsValidationNotification>();

            try
            {
                // Only RemoteGateway actually cancels; in every other mode the method skips the
                // cancel and still returns the same save response.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        DalraZo.GatewayBL.Collect.clsSvc_Collect.CancelCollect();
                        break;
                }

                // Built after the switch, so cancelling and skipping give the client identical
                // responses with 0 and the empty list.
                res = resFactory.CreateResponse(new clsHelper_ServiceSaveReponse(0, lstValidationErrors));
            }
            catch (Exception ex)
            {
                string errPref = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Collect_CancelCollect");

                res = resFactory.CreateExceptionResponse(0, errPref);
            }

            return res;
        }

        #endregion

        #region After Collect Dialogs

        #region clsVersionInfo

        /// <summary>
        /// קבלת פרטיי הגרסה של מערכת ראשית
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "GET", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsVersionInfo> GetLastVersionInfo()
        {
            var resFactory = new clsHelper_ServiceResponse<clsVersionInfo>.Factory();
            clsHelper_ServiceResponse<clsVersionInfo> res;
            string errID = "";
            clsVersionInfo objVersionInfoobj = null;
            try
            {
                // errorObj is never assigned, so ErrorObj is set to null on every successful path
                // here and in the methods below that use the same pattern.
                clsResponseError errorObj = null;
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    // Only Web mode reads version info, from the web database; the other modes
                    // return a response wrapping null.
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        objVersionInfoobj = clsGlobals.WebDBObj.GetLastVersionInfo();
                        break;
                }

                // Created even when objVersionInfoobj is null, so a client cannot tell "no version
                // info" from "mode not handled".
                res = resFactory.CreateResponse(objVersionInfoobj);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetLastVersionInfo");

                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        #endregion

        #region clsUpgradeRunSystemDataView

        /// <summary>
        /// קבלת רשימת יכולות לעדכון מערכת
        /// </summary>
        /// <param name="prmProductTypeID"></param>
        /// <param name="prmInstalledVersion"></param>
        /// <param name="prmLstConrollersTypeInfo"></param>
        /// <param name="prmDeviceTypeID"></param>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsAvailableLorviNors> GetAvailableLorviNors(int prmProductTypeID, string prmInstalledVersion,
                                                                         List<clsControllerTypeInfo> prmLstConrollersTypeInfo, int? prmDeviceTypeID = 1)
        {
            var resFactory = new clsHelper_ServiceResponse<clsAvailableLorviNors>.Factory();
            clsHelper_ServiceResponse<clsAvailableLorviNors> res;
            string errID = "";
            clsAvailableLorviNors lst = null;
            try
            {
                clsResponseError errorObj = null;
                // Main and RemoteGateway ignore every parameter and pass true to their own
                // business layers; only Web uses the product type, installed version, controller
                // list and device type.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.Main:
                        lst = clsSvc_RNBL.GetAvailableLorviNors(true);
                        break;
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        lst = clsSvc_RNBL_Gateway.GetAvailableLorviNors(true);
                        break;
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        // The default of 1 applies only when the argument is left out, and a
                        // request can still pass null explicitly; for example, prmDeviceTypeID =
                        // null becomes 1 here before the database call.
                        if (prmDeviceTypeID == null)
                            prmDeviceTypeID = 1;

                        lst = clsGlobals.WebDBObj.GetAvailableLorviNors(prmProductTypeID, prmInstalledVersion, prmLstConrollersTypeInfo, prmDeviceTypeID);
                        break;
                }

                // Any mode with no case returns a response wrapping null.
                res = resFactory.CreateResponse(lst);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAvailableLorviNors");

                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        /// <summary>
        /// הוספת רשומה ללוג
        /// </summary>
        /// <param name="prmOnlineLorviNorLogItem"></param>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public bool AddLorviNorLogRecord(clsOnlineLorviNorLogItem prmOnlineLorviNorLogItem)
        {
            // Unlike the other operations, this one returns a plain bool with no response wrapper
            // or error object.
            try
            {
                // Only Web mode writes the record to the web database; other modes write nothing.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        clsGlobals.WebDBObj.AddLorviNorLogRecord(prmOnlineLorviNorLogItem);
                        break;
                }
            }
            catch (Exception ex)
            {
                // The exception is only logged and not rethrown, so the caller still gets true
                // below.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.AddLorviNorLogRecord");
            }
            // True is returned in every case, whether the record was written, skipped by mode, or
            // failed, so callers cannot learn the outcome from it.
            return true;
        }

        #endregion

        #region clsLicenseInfo

        /// <summary>
        /// הפעלת רשיון
        /// </summary>
        /// <param name="prmDicLicenseParams"></param>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsLicenseInfo> ActivateGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams)
        {
            var resFactory = new clsHelper_ServiceResponse<clsLicenseInfo>.Factory();
            clsHelper_ServiceResponse<clsLicenseInfo> res;
            string errID = "";
            clsLicenseInfo objLicenseInfo = null;
            try
            {
                clsResponseError errorObj = null;
                // RemoteGateway activates without using prmDicLicenseParams, while Web passes the
                // dictionary to the web gateway requests manager.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        objLicenseInfo = clsSvc_RNBL_Gateway.ActivateGatewayLicense();
                        break;
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        objLicenseInfo = clsMngIns_GatewaysRequests_Web.Instace.ActivateGatewayLicense(prmDicLicenseParams);
                        break;
                }

                // Modes other than RemoteGateway and Web return a response wrapping null.
                res = resFactory.CreateResponse(objLicenseInfo);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ActivateGatewayLicense");

                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        /// <summary>
        /// בדיקת רשיון פעיל
        /// </summary>
        /// <param name="prmDicLicenseParams"></param>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsLicenseInfo> CheckActiveGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams)
        {
            var resFactory = new clsHelper_ServiceResponse<clsLicenseInfo>.Factory();
            clsHelper_ServiceResponse<clsLicenseInfo> res;
            string errID = "";
            clsLicenseInfo objLicenseInfo = null;
            try
            {
                clsResponseError errorObj = null;
                // Only Web mode checks the license; the other modes return a null license with no
                // error.
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        objLicenseInfo = clsMngIns_GatewaysRequests_Web.Instace.CheckActiveGatewayLicense(prmDicLicenseParams);
                        break;
                }

                res = resFactory.CreateResponse(objLicenseInfo);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.CheckActiveGatewayLicense");
                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        #endregion

        #region clsCommandHelpers

        /// <summary>
        /// קבלת שדות להשוואה
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<DataTable> GetComparisonDisplayFields()
        {
            var resFactory = new clsHelper_ServiceResponse<DataTable>.Factory();
            clsHelper_ServiceResponse<DataTable> res;
            string errID = "";

            try
            {
                // Stays null in modes other than the two below, so those modes return a response
                // wrapping a null table.
                DataTable res1=null;
                clsResponseError errorObj = null;
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    // Both case labels share one body, so RemoteGateway and Web return the same
                    // ComparisonDisplayFields table.
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                    case DalraZo.Contract.Enums.eRuntimeModes.Web:
                        
                        // The table is read from the static ComparisonDisplayFields property of
                        // clsMngIns_CommandHelpers, so every caller gets that one value rather
                        // than a table built per request.
                        res1 = clsMngIns_CommandHelpers.ComparisonDisplayFields;
                        
                        
                        break;
                }

                res = resFactory.CreateResponse(res1);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetComparisonDisplayFields");

                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        #endregion

        #region External Devices

        /// <summary>
        /// קריאת דאטה
        /// </summary>
        /// <param name="prmDicParams"></param>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Dictionary<string, string>> ReadExternalDevice(Dictionary<string, string> prmDicParams)
        {
            var resFactory = new clsHelper_ServiceResponse<Dictionary<string, string>>.Factory();
            clsHelper_ServiceResponse<Dictionary<string, string>> res;
            string errID = "";

            try
            {
                // Starts as an empty dictionary, so modes other than RemoteGateway return an empty
                // dictionary rather than null, unlike most operations here.
                Dictionary<string, string> dic = new Dictionary<string, string>();

                clsResponseError errorObj = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        // prmDicParams is passed to the external devices manager as is, and its
                        // result replaces the empty default.
                        dic = GatewayBL.ExternalDevices.clsMngStat_ExternalDevicesManager.ReadExternalDevice(prmDicParams);
                        break;
                }

                res = resFactory.CreateResponse(dic);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ReadExternalDevice");
                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        /// <summary>
        /// קבלת רשימת מכשירים
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsGatewayData_ExternalDevices> GetExternalDevices()
        {
            var resFactory = new clsHelper_ServiceResponse<clsGatewayData_ExternalDevices>.Factory();
            clsHelper_ServiceResponse<clsGatewayData_ExternalDevices> res;
            string errID = "";

            try
            {
                // Starts as an empty object, so non-RemoteGateway modes return an empty device
                // list instead of null.
                clsGatewayData_ExternalDevices objExternalDevicesList = new clsGatewayData_ExternalDevices();
                clsResponseError errorObj = null;
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:
                        // The manager's result replaces the empty default object in RemoteGateway
                        // mode.
                        objExternalDevicesList = GatewayBL.ExternalDevices.clsMngStat_ExternalDevicesManager.GetExternalDevices();
                        break;
                }

                res = resFactory.CreateResponse(objExternalDevicesList);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetExternalDevices");
                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        /// <summary>
        /// קבלת רשימת משתמשים אליהם אפשר לשלוח פוש
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsGatewayData_PushUsers> GetPushUsersData()
        {
            var resFactory = new clsHelper_ServiceResponse<clsGatewayData_PushUsers>.Factory();
            clsHelper_ServiceResponse<clsGatewayData_PushUsers> res;
            string errID = "";

            try
            {
                // Stays null outside RemoteGateway, so other modes return a response wrapping
                // null.
                clsGatewayData_PushUsers objPushUsersData = null;
                clsResponseError errorObj = null;
                switch (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    case DalraZo.Contract.Enums.eRuntimeModes.RemoteGateway:

                        // The push settings come from the user settings inside the local gateway
                        // data, so this works only where that gateway data exists, which is why
                        // only RemoteGateway has a case.
                        clsGatewayData_UserSettings objGatewayData_UserSettings = clsMngStat_GatewayDB.GetGatewayData().GatewayData_UserSettings;

                        // Only the enabled flag and the push user list are copied into the
                        // returned object; the other user settings are not sent to the client.
                        objPushUsersData = new clsGatewayData_PushUsers(objGatewayData_UserSettings.IsPushEnabled,
                             objGatewayData_UserSettings.LstPushUsers);
                        break;
                }

                // Like the other operations here, a successful response gets a null ErrorObj
                // because errorObj is never assigned.
                res = resFactory.CreateResponse(objPushUsersData);
                res.ErrorObj = errorObj;
            }
            catch (Exception ex)
            {
                errID = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetPushUsersData");
                res = resFactory.CreateExceptionResponse(0, errID);
            }
            return res;
        }

        #endregion

        #endregion
    }
}
