/*
 * Exposes a set of POST web operations that let a browser client read and change the state of the
 * machine the site runs on: server time, available updates, update and download progress,
 * restarts, system time, machine name and Commbox settings. The class holds no fields, so each
 * call is independent and any progress or download state it reports lives behind the static API
 * classes it calls. Nearly every operation has the same shape. It builds a response factory for
 * its payload type, calls one static method, and wraps the result. If that throws, it writes the
 * exception to the shared log manager and returns an error response carrying the text the logger
 * gave back.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Channels;
using LorviNor.Language;
using LorviNor.Helpers;
using LorviNor.Helpers.Services;
using LorviNor.Contract;
using LorviNor.WebSite.BL;


namespace LorviNor.WebSite.Services
{
    /// <summary>
    /// Because ASP.NET compatibility is marked Required, the host must run WCF with ASP.NET
    /// compatibility mode enabled, or activation of this service fails; changing this value also
    /// changes whether HttpContext is available to the methods below.
    /// </summary>
    [ServiceContract]
    [AspNetCompatibilityRequirements(RequirementsMode = AspNetCompatibilityRequirementsMode.Required)]
    public class AllServices
    {
        #region Public Functions
       
        /// <summary>
        /// Unlike the other operations, this one has no try/catch or response wrapper, so the
        /// client receives a bare number rather than a clsHelper_ServiceResponse.
        /// </summary>
        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public long GetServerDate()
        {
            // Ticks counts 100-nanosecond intervals since 0001-01-01 in the server's local time,
            // not UTC; one second is 10,000,000 ticks, so a client comparing clocks must divide
            // accordingly and allow for the server's time zone.
            return DateTime.Now.Ticks;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorInfo> LorviNor_GetLorviNorInfo()
        {
            // A fresh factory is made per call; it produces both the success response and, from
            // the catch block, the error response, so both paths share the same generic payload
            // type.
            clsHelper_ServiceResponse<clsMngIns_LorviNorInfo>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorInfo>.Factory();
            // Starts as null, but every path through the try or catch assigns it before the
            // return.
            clsHelper_ServiceResponse<clsMngIns_LorviNorInfo> objResponse = null;
            clsMngIns_LorviNorInfo objResult = null;
            string lsErrorMsg;
            try
            {
                // Any exception thrown here, including from inside the static API, is caught below
                // rather than reaching WCF as a fault.
                objResult = clsMngStat_LorviNorAPI.GetLorviNorInfo();

                // Whatever GetLorviNorInfo returns, null included, is wrapped as a success; only
                // an exception produces an error response.
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                // The string returned by the log manager, not ex.Message itself, becomes the
                // message the client sees, so the logger decides what detail leaves the server.
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetLorviNorInfo");
                // Every failure is reported with the single code UnkownException, so clients
                // cannot tell failure causes apart by code and must rely on the message text.
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<Classes.clsAvailableUpdate>> LorviNor_GetAvailableOnlineLorviNors()
        {
            clsHelper_ServiceResponse<List<Classes.clsAvailableUpdate>>.Factory objResponseFactory = new clsHelper_ServiceResponse<List<Classes.clsAvailableUpdate>>.Factory();
            clsHelper_ServiceResponse<List<Classes.clsAvailableUpdate>> objResponse = null;
            List<Classes.clsAvailableUpdate> objResult = null;
            string lsErrorMsg;
            try
            {
                // The service method name says "Online" but the call is to GetAvailableLorviNors;
                // the returned list, null or empty, is passed through unchanged as the payload.
                objResult = clsMngStat_LorviNorAPI.GetAvailableLorviNors();

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                // The location tag passed to the log names this service method, so log entries can
                // be traced back to the operation that failed.
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetAvailableOnlineLorviNors");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }


        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> LorviNor_StartLorviNor(Classes.clsAvailableUpdate prmSelectedUpgrade, bool prmIsRollBack,
                bool prmIsFirmwareUpdate, string prmFirmwareType)
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> objResponse = null;
            clsMngIns_LorviNorProgress objResult = null;
            string lsErrorMsg;
            try
            {
                // Only the selected update and the rollback flag reach StartLorviNor; the returned
                // progress object is what the client receives as the initial state of the run.
                objResult = clsMngStat_LorviNorAPI.StartLorviNor(prmSelectedUpgrade, prmIsRollBack);

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                // Failures starting the run are logged and returned as an error response, so the
                // client gets no progress object in that case.
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_StartLorviNor");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> LorviNor_StartFirmwareUpdate(Classes.clsAvailableUpdate prmSelectedUpgrade, string prmFirmwareType)
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> objResponse = null;
            clsMngIns_LorviNorProgress objResult = null;
            string lsErrorMsg;
            try
            {
                // The firmware type string is forwarded as received, with no checking here; any
                // validation of it happens inside StartFirmwareUpdate.
                objResult = clsMngStat_LorviNorAPI.StartFirmwareUpdate(prmSelectedUpgrade, prmFirmwareType);

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_StartFirmwareUpdate");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> LorviNor_StartLorviNorDownload(Classes.clsAvailableUpdate prmSelectedUpgrade)
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> objResponse = null;
            clsMngIns_LorviNorDownload objResult = null;
            string lsErrorMsg;
            try
            {
                // The returned download object is sent back immediately as the first snapshot of
                // the download.
                objResult = clsMngStat_LorviNorAPI.StartLorviNorDownload(prmSelectedUpgrade);

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_StartLorviNorDownload");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> LorviNor_GetCurrentLorviNorDownloadProgress()
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> objResponse = null;
            clsMngIns_LorviNorDownload objResult = null;
            string lsErrorMsg;
            try
            {
                // Takes no arguments, so the download it reports is whichever one the static API
                // is currently tracking, not one identified by the caller.
                objResult = clsMngStat_LorviNorAPI.GetCurrentLorviNorDownloadProgress();

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetCurrentLorviNorDownloadProgress");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }


        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> LorviNor_CancelLorviNorDownload()
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorDownload>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorDownload> objResponse = null;
            clsMngIns_LorviNorDownload objResult = null;
            string lsErrorMsg;
            try
            {
                // The cancel call returns a download object too, so the client receives the
                // download state as the API reports it after cancellation.
                objResult = clsMngStat_LorviNorAPI.CancelLorviNorDownload();

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_CancelLorviNorDownload");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> LorviNor_RestartComputer()
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> objResponse = null;
            clsMngIns_LorviNorProgress objResult = null;
            string lsErrorMsg;
            try
            {
                // The return value of RestartComputer, if any, is not captured, so objResult stays
                // null.
                clsMngStat_LorviNorAPI.RestartComputer();

                // On success the response therefore wraps a null payload; the client learns only
                // that no exception was thrown before the call returned.
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                // If the restart request itself throws, the error is logged and reported like any
                // other failure.
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_RestartComputer");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> LorviNor_GetCurrentLorviNorProgress()
        {
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsMngIns_LorviNorProgress>.Factory();
            clsHelper_ServiceResponse<clsMngIns_LorviNorProgress> objResponse = null;
            clsMngIns_LorviNorProgress objResult = null;
            string lsErrorMsg;
            try
            {
                // Like the download progress getter, this reads state held by the static API;
                // calling it before any run has started returns whatever that API holds in that
                // case.
                objResult = clsMngStat_LorviNorAPI.GetCurrentLorviNorProgress();

                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetCurrentLorviNorProgress");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsSystemTimeInfo> LorviNor_SetSystemTimeInfo(clsSystemTimeInfo prmSystemTimeInfo)
        {
            // The payload type is the same clsSystemTimeInfo that is sent in, so the client gets
            // back the time settings as returned by the helper.
            clsHelper_ServiceResponse<clsSystemTimeInfo>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsSystemTimeInfo>.Factory();
            clsHelper_ServiceResponse<clsSystemTimeInfo> objResponse = null;
            clsSystemTimeInfo objResult = null;
            string lsErrorMsg;
            try
            {
                // This is the only operation that calls clsMngStat_SystemDateTimeHelpers instead
                // of clsMngStat_LorviNorAPI; the input object is passed through unchanged.
                objResult = clsMngStat_SystemDateTimeHelpers.SetSystemTimeInfo(prmSystemTimeInfo);
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_SetSystemTimeInfo");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> LorviNor_SetMachineName(string prmNewMachineName)
        {
            clsHelper_ServiceResponse<bool>.Factory objResponseFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> objResponse = null;
            // Initialised to false because bool cannot be null; if SetMachineName throws, this
            // value is never sent, since the catch builds an error response instead.
            bool objResult = false;
            string lsErrorMsg;
            try
            {
                // The new name string is forwarded without checks here; a true or false result
                // from SetMachineName is sent back as a success response either way.
                objResult = clsMngStat_LorviNorAPI.SetMachineName(prmNewMachineName);
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_SetMachineName");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> LorviNor_ChangeCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
        {
            clsHelper_ServiceResponse<bool>.Factory objResponseFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> objResponse = null;
            bool objResult = false;
            string lsErrorMsg;
            try
            {
                // The whole key/value dictionary is handed over in one call; how individual keys
                // are applied, and what makes the result false, is decided inside
                // ChangeCommboxSettings.
                objResult = clsMngStat_LorviNorAPI.ChangeCommboxSettings(prmDicCommboxSettings);
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_ChangeCommboxSettings");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }

        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Dictionary<string, string>> LorviNor_GetCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
        {
            // The payload is a string-to-string dictionary, matching the shape accepted by the
            // change operation above.
            clsHelper_ServiceResponse<Dictionary<string, string>>.Factory objResponseFactory = new clsHelper_ServiceResponse<Dictionary<string, string>>.Factory();
            clsHelper_ServiceResponse<Dictionary<string, string>> objResponse = null;
            Dictionary<string, string> objResult = null;
            string lsErrorMsg;
            try
            {
                // Although this is a read, it takes a dictionary argument and passes it through as
                // received; the returned dictionary, possibly null, becomes the payload.
                objResult = clsMngStat_LorviNorAPI.GetCommboxSettings(prmDicCommboxSettings);
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.LorviNor_GetCommboxSettings");
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }


        [OperationContract()]
        [System.ServiceModel.Web.WebInvoke(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsJsGlobals_Results> JsGlobals_GetJsGlobals()
        {
            clsHelper_ServiceResponse<clsJsGlobals_Results>.Factory objResponseFactory = new clsHelper_ServiceResponse<clsJsGlobals_Results>.Factory();
            // Not initialised, unlike in the other methods; the compiler still accepts the return
            // below because both the try and the catch assign it.
            clsHelper_ServiceResponse<clsJsGlobals_Results> objResponse;
            clsJsGlobals_Results objResult = null;
            string lsErrorMsg = "";
            try
            {
                // No static API is called here: the payload is a newly constructed
                // clsJsGlobals_Results, so its content comes entirely from that type's
                // constructor, and an exception thrown there is the only way to reach the catch.
                objResult = new clsJsGlobals_Results();
                objResponse = objResponseFactory.CreateResponse(objResult);
            }
            catch (Exception ex)
            {
                lsErrorMsg = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.JsGlobals_GetJsGlobals");
                // An error here is logged and reported with the same code and message scheme as
                // every other operation in the class.
                objResponse = objResponseFactory.CreateExceptionResponse(eResponseErrorCode.UnkownException, lsErrorMsg);
            }
            return objResponse;
        }
        

        #endregion

    }
}
