/*
 * Exposes two POST web operations: one saves collect settings and the other reads collect log
 * records, and each behaves differently depending on the runtime mode. Inside the gateway service,
 * a request from a user whose IsFarmAdmin is true is served locally through clsSvc_Collect. As web
 * services, the request is wrapped as a named gateway request and sent to the current user's
 * connected gateway client. The method then blocks in WaitForGatewayReponse until the reply
 * carrying the matching SpecificGatewayRequestID arrives. Both methods wrap the outcome with the
 * response type's nested Factory, and any exception is logged and returned as an exception
 * response instead of propagating.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Collect;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.GatewayBL;
using DalraZo.GatewayBL.Collect;
using DalraZo.WebSite;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region Collect


        /// <summary>
        /// Saves collect settings, passing prmIsValidateConnection through unchanged whether the
        /// save runs locally or on the gateway; the result is the list of validation notifications
        /// from the save.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> Collect_SaveCollect(clsCollectSettings prmSettingsObj, bool prmIsValidateConnection)
        {
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory ResponseFactoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> retObj = null;
            // Stays null when the permission or connection checks fail, and that null is still
            // wrapped in a normal response below.
            List<clsValidationNotification> ret = null;

            try
            {
                // A runtime mode other than these two leaves ret null and falls through to the
                // response creation.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.IN_GateWayService:
                        // Only users with IsFarmAdmin may save in gateway mode; anyone else gets a
                        // response with no notifications.
                        if ((clsGlobals.GatewayRequestsManagerObj.CurrUser != null) && clsGlobals.GatewayRequestsManagerObj.CurrUser.IsFarmAdmin)
                        {
                            ret = clsSvc_Collect.SaveCollect(prmSettingsObj, prmIsValidateConnection);
                        }

                        break;

                    case eRuntimeModes.IN_WebServices:
                        if (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            var currUserObj = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // All three conditions must hold before anything is sent: the gateway
                            // object exists, reports IsConnected, and has a client. Otherwise
                            // nothing is forwarded and ret stays null.
                            if ((DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) && (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected) && (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                            {
                                // Both arguments are packed into one object because
                                // CreateNewWebRequestObj takes a single payload.
                                var paramsObj = new clsSaveCollectParams()
                                {
                                    SettingsObj = prmSettingsObj,
                                    IsValidateConnection = prmIsValidateConnection
                                };

                                // The string names the operation the gateway should run; it
                                // matches this method's own name.
                                var curGatewayRequest = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsSaveCollectParams>("Collect_SaveCollect", paramsObj);

                                #region Log
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_SaveCollect -> Before call gateway method", eLogActionType.DPA_WEB_COLLECT_ADDREQUEST_COLLECT_BEFORE_CALL, curGatewayRequest);
                                #endregion

                                // The request is sent before the wait begins, and the wait below
                                // finds the reply through the ID stored in curGatewayRequest's
                                // metadata.
                                DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Collect_SaveCollect(curGatewayRequest);

                                // Blocks on the same connected gateway object until the response
                                // for this request ID is returned; only its ResultsObj is kept.
                                var retObj1 = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<List<clsValidationNotification>>(DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, curGatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                ret = retObj1.ResultsObj;

                                #region Log
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_SaveCollect -> Complete Process", eLogActionType.DPA_WEB_COLLECT_ADDREQUEST_COLLECT_AFTER_CALL, retObj1);
                                #endregion
                            }
                        }
                        break;
                }

                // ret is wrapped in a save response, whether it holds notifications or is null.
                retObj = ResponseFactoryObj.CreateResponse(new clsHelper_ServiceSaveReponse(0, ret));
            }
            catch (Exception ex)
            {
                // The exception is logged under this method's name, and the message returned by
                // the logger becomes the error text of the response.
                var errMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Collect_SaveCollect");
                retObj = ResponseFactoryObj.CreateExceptionResponse(0, errMsg);
            }

            return retObj;
        }

        /// <summary>
        /// Returns the collect log records, read from clsSvc_Collect in gateway mode or fetched
        /// from the connected gateway in web mode; the payload is null when the checks fail.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<clsDataCollectLogRecord>> Collect_GetLogRecords()
        {
            clsHelper_ServiceResponse<List<clsDataCollectLogRecord>>.Factory ResponseFactoryObj = new clsHelper_ServiceResponse<List<clsDataCollectLogRecord>>.Factory();
            clsHelper_ServiceResponse<List<clsDataCollectLogRecord>> retObj = null;
            List<clsDataCollectLogRecord> ret = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.IN_GateWayService:
                        //Check perms
                        if ((clsGlobals.GatewayRequestsManagerObj.CurrUser != null) && (clsGlobals.GatewayRequestsManagerObj.CurrUser.IsFarmAdmin))
                        {
                            // Log records are read only once gateway data is loaded; otherwise ret
                            // stays null.
                            if (clsMngStat_GatewayDB.GatewayData != null)
                            {
                                // Hands back the QueLogRecords list exposed by clsSvc_Collect.
                                ret = clsSvc_Collect.QueLogRecords;
                            }
                        }

                        break;

                    case eRuntimeModes.IN_WebServices:
                        if (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            var currUserObj = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // Uses the same three-part connection check as the save operation:
                            // gateway object present, connected, and with a client.
                            if ((DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) && (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected) && (DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null))
                            {

                                // This request carries no parameters, so the payload is null; the
                                // type argument is clsCollectSettings.
                                var curGatewayRequest = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsCollectSettings>("Collect_GetLogRecords", null);

                                #region Log
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_GetLogRecords -> Before call gateway method", eLogActionType.DPA_WEB_COLLECT_GETLOGRECORD_BEFORE_CALL, curGatewayRequest);
                                #endregion

                                // As in the save path, the call is made first and the wait that
                                // follows matches the reply by the request ID.
                                DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Collect_GetLogRecords(curGatewayRequest);

                                var retObj1 = DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<List<clsDataCollectLogRecord>>(DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, curGatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);

                                ret = retObj1.ResultsObj;

                                #region Log
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_GetLogRecords -> Complete Process", eLogActionType.DPA_WEB_COLLECT_GETLOGRECORD_AFTER_CALL, retObj1);
                                #endregion
                            }
                        }
                        break;
                }

                // The record list is returned as the payload directly, null included.
                retObj = ResponseFactoryObj.CreateResponse(ret);
            }
            catch (Exception ex)
            {
                // Logs the exception under this method's name and turns the logged message into an
                // exception response.
                var errMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Collect_GetLogRecords");
                retObj = ResponseFactoryObj.CreateExceptionResponse(0, errMsg);
            }

            return retObj;
        }

        #endregion Collect


    }
}
