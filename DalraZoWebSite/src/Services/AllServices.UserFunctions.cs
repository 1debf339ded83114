/*
 * Exposes account, login and gateway operations as WCF POST endpoints with wrapped JSON-style
 * parameters, each returning a clsHelper_ServiceResponse built from a per-call factory. Every
 * method has the same shape: build the factory, switch on clsMngStat_AppSettings.RuntimeMode to do
 * the work, wrap the result (or a not-in-session response), and turn any exception into a logged
 * exception response. Every operation except Login does work only in Web mode; Login also handles
 * WCF_Gateway_BL_Simulation. The shared state is the session user in
 * clsMngIns_GatewaysRequests_Web.Instace.CurrUser, the data layer in clsGlobals.WebDBObj, and the
 * per-username suspension tracking in clsGlobals.FailedLoginAttemptManager.
 */
using System;
using System.Collections.Generic;
using System.Web;

using System.ServiceModel;
using System.ServiceModel.Web;
using System.ServiceModel.Activation;

using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;

using DalraZo.Contract;
using DalraZo.Contract.Enums;

using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.VelvonoUsers.ServiceContract;

using DalraZo.GatewayBL;
using DalraZo.TestCommbox.BL;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region Gateway Functions

        /// <summary>
        /// Forwards a GetFarmInfo command to the gateway the session user is connected to, then
        /// blocks for the matching reply and returns its result and error. With no session user, it
        /// returns a not-in-session response, except in GatewaySimulation mode, where it returns a
        /// normal response with a null result.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsGatewayInfo> GetFarmInfo()
        {
            // The factory is created outside the try so the catch block can still use it to build
            // the exception response.
            var lclResponseObj = new clsHelper_ServiceResponse<clsGatewayInfo>.Factory();
            // Starts as null; each path through the try or the catch assigns it before the single
            // return.
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsGatewayInfo>)null;

            var lclErrorDescription = "";

            try
            {
                var lclFarmInfoRes = (clsGatewayInfo)null;
                var lclCheckLoginRes = (clsResponseError)null;

                var lclClientLanguage = clsGlobals.ClientLanguageName;
                var lclCurrUser = (clsFarmUser)null;

                // Only the Web case does anything. In every other mode lclCurrUser and both
                // results stay null, and the check after the switch then decides between a
                // null-result response and not-in-session.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        // A non-null CurrUser marks a logged-in session. Assigning it to
                        // lclCurrUser is what later selects a normal response, even when the
                        // gateway checks below fail.
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;


                            // All three conditions must hold: the gateway object exists, it
                            // reports connected, and a client proxy exists. If any fails, nothing
                            // is sent and the caller gets a normal response whose result and
                            // ErrorObj are both null.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                                // Builds a request envelope for the command name with an empty
                                // string payload. Its metadata carries the
                                // SpecificGatewayRequestID used below to pick out this request's
                                // reply.
                                var lclReqObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<string>("GetFarmInfo", string.Empty);

                                // The request is logged as sent before the call, so the log shows
                                // the attempt even if the send throws.
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> GetFarmInfo -> Before call gateway method", eLogActionType.CommRequestSent, lclReqObj);
                                // The reply does not come back from this call; it is collected by
                                // the wait on the next step.
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetFarmInfo(lclReqObj);

                                // Waits for the reply tagged with this request's own ID on the
                                // same gateway object, so it is not confused with replies to other
                                // requests.
                                var lclResponseObj2 = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsGatewayInfo>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, lclReqObj.GatewayRequestMetadata.SpecificGatewayRequestID);
                                // The gateway's error object is copied into the response's
                                // ErrorObj later. A gateway-side failure therefore reaches the
                                // client inside a normal response rather than through the catch
                                // block.
                                lclCheckLoginRes = lclResponseObj2.ErrorObj;
                                lclFarmInfoRes = lclResponseObj2.ResultsObj;
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> GetFarmInfo -> Complete Process", eLogActionType.CommResponseReceived, lclResponseObj2);
                            }

                        }
                        break;
                    case eRuntimeModes.GatewayRealHardware:
                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:
                        break;
                }

                // For example, in Web mode with no CurrUser this goes to not-in-session. In
                // GatewaySimulation with no user it still calls CreateResponse(null).
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.GatewaySimulation || lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclFarmInfoRes);
                    lclRetResponseObj.ErrorObj = lclCheckLoginRes;
                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                // Any exception, including one raised while waiting on the gateway, is logged. The
                // description returned by the logger becomes the message of an exception response
                // with code 0.
                lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.ConnectToGateway");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);

            }

            return lclRetResponseObj;
        }

        #endregion

        #region User Functions

        /// <summary>
        /// Checks whether the username is suspended before testing credentials. Each
        /// UserAndPasswordNotFound result is recorded as a failed attempt, and suspension is then
        /// re-checked. If that attempt crossed the manager's limit, the result is replaced with
        /// UserSuspended, so the caller learns of the suspension on the attempt that caused it.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> Login(String prmUsername, string prmPassword, bool prmIsNativeAppLogin)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsCheckLoginResult>)null;

            var lclErrorDescription = "";

            try
            {
                // In modes other than the two handled below this stays null, and the response
                // wraps a null result.
                var lclUserCheckLoginResults = (clsCheckLoginResult)null;
                var lclCheckLoginRes = (clsResponseError)null;

                var lclClientLanguage = clsGlobals.ClientLanguageName;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        // The suspension check runs before any credential lookup. A suspended
                        // user's password is never tested, and their failed count is not raised
                        // further.
                        if (!clsGlobals.FailedLoginAttemptManager.IsUserSuspended(prmUsername))
                        {
                            // The last-activity time is updated only for non-suspended users,
                            // before the login call and regardless of its outcome.
                            clsGlobals.LastUserActivityDT = DateTime.Now;

                            // In this mode login goes straight to the gateway business layer, with
                            // no session token and no native-app flag.
                            lclUserCheckLoginResults = clsSvc_RNBL_Gateway.Login(prmUsername, prmPassword, lclClientLanguage);

                            // Only this result code counts as a failed attempt; any other
                            // non-success code leaves the counter unchanged.
                            if (lclUserCheckLoginResults.ResultCode == eCheckLoginResultCode.UserAndPasswordNotFound)
                            {
                                clsGlobals.FailedLoginAttemptManager.AddFailedUserLoginAttempt(prmUsername);

                                // The check is repeated after recording, so the attempt that
                                // reaches the limit is itself reported as UserSuspended.
                                if (clsGlobals.FailedLoginAttemptManager.IsUserSuspended(prmUsername))
                                {
                                    // A fresh result object replaces the one returned by the login
                                    // call, so none of its other fields carry over.
                                    lclUserCheckLoginResults = new clsCheckLoginResult();

                                    lclUserCheckLoginResults.ResultCode = eCheckLoginResultCode.UserSuspended;
                                }
                            }
                        }
                        else
                        {
                            // An already-suspended user gets UserSuspended plus a message, without
                            // the login call being made.
                            lclUserCheckLoginResults = new clsCheckLoginResult();
                            lclUserCheckLoginResults.ResultCode = eCheckLoginResultCode.UserSuspended;
                            lclUserCheckLoginResults.ResultMessage = "User Suspended For Several Minutes!";
                        }

                        break;
                    case eRuntimeModes.Web:

                        // Same suspension flow as the simulation branch. Here the message is set
                        // when this attempt triggers the suspension, but not when the user was
                        // already suspended.
                        if (!clsGlobals.FailedLoginAttemptManager.IsUserSuspended(prmUsername))
                        {
                            var lclSessionToken = (String)null;
                            // Reads the _ga cookie from the current HTTP request and passes its
                            // value on as the session token; when the cookie is absent the token
                            // stays null. HttpContext.Current is null outside an ASP.NET request,
                            // and dereferencing it would throw into the catch block.
                            var lclGA = HttpContext.Current.Request.Cookies["_ga"];

                            if (lclGA != null)
                                lclSessionToken = lclGA.Value;

                            // prmIsNativeAppLogin is used only on this path; the Web request
                            // manager receives it along with the cookie token.
                            lclUserCheckLoginResults =
                                clsMngIns_GatewaysRequests_Web.Instace.Login(prmUsername, prmPassword, lclClientLanguage, lclSessionToken, prmIsNativeAppLogin);

                            if (lclUserCheckLoginResults.ResultCode == eCheckLoginResultCode.UserAndPasswordNotFound)
                            {
                                clsGlobals.FailedLoginAttemptManager.AddFailedUserLoginAttempt(prmUsername);

                                if (clsGlobals.FailedLoginAttemptManager.IsUserSuspended(prmUsername))
                                {
                                    lclUserCheckLoginResults = new clsCheckLoginResult();

                                    lclUserCheckLoginResults.ResultCode = eCheckLoginResultCode.UserSuspended;
                                    lclUserCheckLoginResults.ResultMessage = "User Suspended For Several Minutes!";
                                }
                            }
                        }
                        else
                        {
                            lclUserCheckLoginResults = new clsCheckLoginResult();
                            lclUserCheckLoginResults.ResultCode = eCheckLoginResultCode.UserSuspended;
                        }

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:
                        break;
                    default:
                        break;
                }

                // No branch assigns lclCheckLoginRes, so ErrorObj is null here. Login outcomes
                // travel in the result's ResultCode, not in ErrorObj.
                lclRetResponseObj = lclResponseObj.CreateResponse(lclUserCheckLoginResults);
                lclRetResponseObj.ErrorObj = lclCheckLoginRes;
            }
            catch (Exception exp)
            {
                // Exceptions become a logged exception response with code 0, with the log's
                // description as the message.
                lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.Login");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        /// <summary>
        /// Starts a password reset for the given email in Web mode, passing the reset URL through
        /// to the data layer. It does not check for a session user, so it works for logged-out
        /// callers. In other modes the response wraps a null save object.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ForgotPassword(string prmEmail, string prmResetPasswordURL)
        {
            var lcleResponseObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>)null;
            var lclRetSaveReponseObj = (clsHelper_ServiceSaveReponse)null;
            try
            {
                var lclRuntimeMode = clsMngStat_AppSettings.RuntimeMode;

                switch (lclRuntimeMode)
                {
                    case eRuntimeModes.Web:
                        var lclRes = clsGlobals.WebDBObj.ForgotPassword(prmEmail, prmResetPasswordURL);
                        // The data-layer result is wrapped with a first argument of 0, as in every
                        // save response built in this file.
                        lclRetSaveReponseObj = new clsHelper_ServiceSaveReponse(0, lclRes);
                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                // In non-Web modes lclRetSaveReponseObj is still null here and is wrapped as is.
                lclRetResponseObj = lcleResponseObj.CreateResponse(lclRetSaveReponseObj);
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.ForgotPassword");

                lclRetResponseObj = lcleResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        /// <summary>
        /// Hands both passwords and the token unchanged to WebDBObj.ResetPassword. This method
        /// neither compares the two passwords nor looks at the token, and it needs no session user.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> ResetPassword(string prmNewPassword, string prmNewPasswordConfirm,
                                                                                    string prmToken)
        {
            var lcleResponseObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>)null;

            var lclRetSaveReponseObj = (clsHelper_ServiceSaveReponse)null;
            try
            {
                var lclRuntimeMode = clsMngStat_AppSettings.RuntimeMode;

                switch (lclRuntimeMode)
                {
                    case eRuntimeModes.Web:
                        var lclRes = clsGlobals.WebDBObj.ResetPassword(prmNewPassword, prmNewPasswordConfirm, prmToken);

                        lclRetSaveReponseObj = new clsHelper_ServiceSaveReponse(0, lclRes);
                        break;
                    // The default case covers every non-Web mode and leaves the save object null.
                    default:
                        break;
                }

                lclRetResponseObj = lcleResponseObj.CreateResponse(lclRetSaveReponseObj);
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.ResetPassword");

                lclRetResponseObj = lcleResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }


            return lclRetResponseObj;
        }


        /// <summary>
        /// Creates a web user in Web mode and returns the same clsCheckLoginResult type that Login
        /// returns. No session is required, and no failed-attempt or suspension tracking applies
        /// here.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> Signup(String prmUserName, String prmUserEmail, string prmPassword)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsCheckLoginResult>)null;

            var lclErrorDescription = "";

            try
            {
                var lclUser = (clsCheckLoginResult)null;
                var lclCheckLoginRes = (clsResponseError)null;

                var lclClientLanguage = clsGlobals.ClientLanguageName;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        // Name, email and password go to CreateWebUser unchanged; any validation
                        // or duplicate handling happens there, not in this method.
                        lclUser = clsGlobals.WebDBObj.CreateWebUser(prmUserName, prmUserEmail, prmPassword);
                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                // As in Login, lclCheckLoginRes is never assigned, so ErrorObj ends up null and
                // the outcome lies in the returned result.
                lclRetResponseObj = lclResponseObj.CreateResponse(lclUser);
                lclRetResponseObj.ErrorObj = lclCheckLoginRes;
            }
            catch (Exception exp)
            {
                lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.Signup");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }


        /// <summary>
        /// Creates an account owned by the logged-in user and returns the data layer's string
        /// dictionary. Callers without a session get a not-in-session response.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Dictionary<string, string>> CreateAccount(string prmAccountName, string prmAccountPassword)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<Dictionary<string, string>>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<Dictionary<string, string>>)null;

            try
            {
                var lclCreateAccountRes = (Dictionary<string, string>)null;
                var lclCheckLoginRes = (clsResponseError)null;
                var lclCurrUser = (clsFarmUser)null;

                var lclClientLanguage = clsGlobals.ClientLanguageName;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        // The account is tied to the session user's ID, not to any ID supplied by
                        // the caller.
                        lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        if (lclCurrUser != null)
                        {
                            lclCreateAccountRes = clsGlobals.WebDBObj.CreateAccount(lclCurrUser.ID, prmAccountName, prmAccountPassword);
                        }

                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                // Every non-Web mode leaves lclCurrUser null, so in those modes this method always
                // returns not-in-session.
                if (lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclCreateAccountRes);
                    lclRetResponseObj.ErrorObj = lclCheckLoginRes;

                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.Signup");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        #endregion

        #region VelvonoUser Functions

        /// <summary>
        /// Returns an account's invited users only if there is a session user and GetAccountDetails
        /// finds the account for that user. A logged-in user without such a match gets a normal
        /// response containing an empty list, not an error.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<clsAccountInvitedUser>> GetAccountInvitedUsers(int prmAccountID)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<List<clsAccountInvitedUser>>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<List<clsAccountInvitedUser>>)null;

            // Starting with an empty list makes the no-access case return an empty list rather
            // than null.
            var lclRes = new List<clsAccountInvitedUser>();
            var lclCurrUser = (clsFarmUser)null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        // The && short-circuits, so GetAccountDetails is only called when there is
                        // a session user. A null result from it means the invited users are not
                        // fetched.
                        if (lclCurrUser != null && clsGlobals.WebDBObj.GetAccountDetails(lclCurrUser.ID, prmAccountID) != null)
                        {
                            lclRes = clsGlobals.WebDBObj.GetAccountInvitedUsers(prmAccountID);
                        }

                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                // Session presence alone picks the response kind: a user whose account lookup
                // failed still gets CreateResponse with the empty list.
                if (lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclRes);
                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.GetAccountInvitedUsers");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        /// <summary>
        /// Saves the invited-user list for an account, passing the session user's ID along with the
        /// list and account ID. This method does not call GetAccountDetails before saving, unlike
        /// the two getters in this region.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveAccountInvitedUsers(List<clsAccountInvitedUser> prmLstAccountUsers, int prmAccountID)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>)null;

            // Stays null in non-Web modes, but those modes return not-in-session, so a null save
            // object is never wrapped.
            var lclSaveObj = (clsHelper_ServiceSaveReponse)null;
            var lclCurrUser = (clsFarmUser)null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        if (lclCurrUser != null)
                        {
                            // The data layer's return value is wrapped as the save response with a
                            // first argument of 0.
                            var lclRetNotifications = clsGlobals.WebDBObj.SaveAccountInvitedUsers(prmLstAccountUsers, prmAccountID, lclCurrUser.ID);
                            lclSaveObj = new clsHelper_ServiceSaveReponse(0, lclRetNotifications);
                        }

                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                if (lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclSaveObj);
                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.SaveAccountInvitedUsers");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        /// <summary>
        /// Same flow as SaveAccountInvitedUsers, but for the account's active users, using the
        /// session user's ID and no separate GetAccountDetails check.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveAccountActiveUsers(List<clsAccountActiveUser> prmLstAccountUsers, int prmAccountID)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>)null;

            var lclSaveObj = (clsHelper_ServiceSaveReponse)null;
            var lclCurrUser = (clsFarmUser)null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        if (lclCurrUser != null)
                        {
                            // The list, account ID and current user ID are passed in that order;
                            // the returned value is wrapped with a first argument of 0.
                            var lclRetNotifications = clsGlobals.WebDBObj.SaveAccountActiveUsers(prmLstAccountUsers, prmAccountID, lclCurrUser.ID);
                            lclSaveObj = new clsHelper_ServiceSaveReponse(0, lclRetNotifications);
                        }

                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                // A missing session user, or any non-Web mode, yields not-in-session instead of a
                // null save object.
                if (lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclSaveObj);
                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.SaveAccountActiveUsers");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                        lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        /// <summary>
        /// Returns the account's removed users as clsAccountActiveUser items, gated like
        /// GetAccountInvitedUsers. It needs a session user and a non-null GetAccountDetails result
        /// for that user and account.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<clsAccountActiveUser>> GetAccountRemovedUsers(int prmAccountID)
        {
            var lclResponseObj = new clsHelper_ServiceResponse<List<clsAccountActiveUser>>.Factory();
            var lclRetResponseObj = (clsHelper_ServiceResponse<List<clsAccountActiveUser>>)null;

            // An empty list is returned when the account lookup fails for a logged-in user.
            var lclRes = new List<clsAccountActiveUser>();
            var lclCurrUser = (clsFarmUser)null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        lclCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        // The account check runs only for a logged-in user. A failed check leaves
                        // the empty list in place rather than raising an error.
                        if (lclCurrUser != null && clsGlobals.WebDBObj.GetAccountDetails(lclCurrUser.ID, prmAccountID) != null)
                        {
                            lclRes = clsGlobals.WebDBObj.GetAccountRemovedUsers(prmAccountID);
                        }

                        break;
                    case eRuntimeModes.WCF_Gateway_BL_Simulation:

                        break;
                    case eRuntimeModes.GatewayRealHardware:

                        break;
                    case eRuntimeModes.GatewaySimulation:

                        break;
                    case eRuntimeModes.HardwareSimulation:

                        break;
                }

                if (lclCurrUser != null)
                {
                    lclRetResponseObj = lclResponseObj.CreateResponse(lclRes);
                }
                else
                {
                    lclRetResponseObj = lclResponseObj.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception exp)
            {
                // Failures are logged under this method's name and returned as an exception
                // response with code 0.
                var lclErrorDescription = clsGlobals.LogManagerObj.AddExceptionMessageToLog(exp, "AllServices.GetAccountRemovedUsers");

                lclRetResponseObj = lclResponseObj.CreateExceptionResponse(0,
                                                                           lclErrorDescription);
            }

            return lclRetResponseObj;
        }

        #endregion
    }
}
