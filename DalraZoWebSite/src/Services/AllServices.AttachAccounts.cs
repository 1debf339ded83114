/*
 * Exposes POST service operations for linking users to accounts and accounts to sub-accounts,
 * looking up users by email, checking native app membership, saving pending invitations, and
 * requesting RNBL controller command data. Each method branches on
 * clsMngStat_AppSettings.RuntimeMode. Most do work only in Web mode: they read the session user
 * from clsMngIns_GatewaysRequests_Web.Instace.CurrUser, call clsGlobals.WebDBObj and wrap the
 * result with a per-method response factory. Any exception is logged through
 * clsGlobals.LogManagerObj, and the returned log text becomes an exception response.
 * RNBL_GetCommandData can run the RNBL service locally, call the gateway service, or forward the
 * request to a connected gateway client and wait for its reply.
 */
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using System;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.GatewayBL;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        /// <summary>
        /// Removes the session user's link to prmAccountID. Only Web mode does any work. In
        /// TouchController, AgroApp or any other mode, tmpCurrUser stays null, so the caller gets a
        /// not-in-session response even though nothing failed.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]      
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> DeAttachUserFromAccount(int prmAccountID)
        {
            var respFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> resp = null;
            clsHelper_ServiceSaveReponse results = null;
            // tmpCurrUser doubles as the session flag. It is set only when a Web session user
            // exists, and the branch after the switch uses it to choose between a normal response
            // and a not-in-session response.
            clsFarmUser tmpCurrUser = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:

                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            tmpCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            // The session user's ID is passed twice, as the first and the last
                            // argument. The validation codes that come back are passed unchanged
                            // into the save response, with 0 as its first constructor value.
                            var lstValidationsCode = clsGlobals.WebDBObj.DeAttachUserFromAccount(tmpCurrUser.ID, prmAccountID, tmpCurrUser.ID);
                            results = new clsHelper_ServiceSaveReponse(0, lstValidationsCode);
                        }
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    case eRuntimeModes.AgroApp:
                        break;

                    default:
                        break;
                }

                // For example, Web mode with a logged-in user produces CreateResponse(results).
                // Web mode with no user, or any other runtime mode, produces
                // CreateNotInSessionResponse with an empty message.
                if (tmpCurrUser != null)
                {
                    resp = respFactory.CreateResponse(results);
                }
                else
                {
                    resp = respFactory.CreateNotInSessionResponse(string.Empty);
                }

            }
            catch (Exception ex)
            {
                // The logger returns the error text used as the exception response's content. The
                // method-name string only tags the log entry. Every catch block in this class
                // works the same way.
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.DeAttachUserFromAccount");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Links the session user to prmAccountID. The session handling and response choice are the
        /// same as in DeAttachUserFromAccount: a not-in-session response is returned outside Web
        /// mode or when no user is logged in.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> AttachUserToAccount(int prmAccountID)
        {
            var respFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> resp = null;
            clsHelper_ServiceSaveReponse results = null;
            clsFarmUser tmpCurrUser = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            tmpCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;                           

                            // The third argument is fixed at 1 for every link created here, so
                            // callers cannot choose it. The session user's ID is again passed as
                            // both the first and the last argument.
                            var lstValidationsCode = clsGlobals.WebDBObj.AttachUserToAccount(tmpCurrUser.ID, prmAccountID, 1, tmpCurrUser.ID);
                            results = new clsHelper_ServiceSaveReponse(0, lstValidationsCode);
                        }
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    case eRuntimeModes.AgroApp:
                        break;

                    default:
                        break;
                }

                if (tmpCurrUser != null)
                {
                    resp = respFactory.CreateResponse(results);
                }
                else
                {
                    resp = respFactory.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.AttachUserToAccount");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Unlinks prmSubAccountID from prmAccountID. Unlike the user methods, the session check
        /// returns early from inside the Web case. Outside Web mode nothing returns early, so
        /// results stays null and is wrapped as a normal response.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> DeAttachAccountFromSubAccount(int prmAccountID, int prmSubAccountID)
        {
            var respFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> resp = null;
            clsHelper_ServiceSaveReponse results = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        //======================================================
                        //I did not use NEW object because the main Issue that need to be handled, is
                        //  to be able to see the Sub Account.
                        //  All the other settings do not matter!
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser == null)
                        {
                            return respFactory.CreateNotInSessionResponse(string.Empty);
                        }
                        // The session user only gates access to this call. The database call
                        // receives just the two account IDs and not the user's ID.
                        var lstValidationsCode = clsGlobals.WebDBObj.DeAttachAccountFromSubAccount(prmAccountID, prmSubAccountID);
                        results = new clsHelper_ServiceSaveReponse(0, lstValidationsCode);
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    case eRuntimeModes.AgroApp:
                        break;
                    default:
                        break;
                }

                // This line is reached only if the Web case did not return early. In any other
                // mode, results is still null at this point and is passed to CreateResponse as is.
                resp = respFactory.CreateResponse(results);

            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.DeAttachAccountFromSubAccount");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Links prmSubAccountID under prmAccountID. The caller-supplied prmAccessTypeID goes
        /// straight to the database layer, unlike AttachUserToAccount, which always sends a fixed
        /// value. The session gating and null-result behaviour match DeAttachAccountFromSubAccount.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> AttachAccountToSubAccount(int prmAccountID, int prmSubAccountID, int prmAccessTypeID)
        {
            var respFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> resp = null;
            clsHelper_ServiceSaveReponse results = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        //======================================================
                        //I did not use NEW object because the main Issue that need to be handled, is
                        //  to be able to see the Sub Account.
                        //  All the other settings do not matter!
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser == null)
                        {
                            return respFactory.CreateNotInSessionResponse(string.Empty);
                        }
                        // The validation codes from the database layer become the save response's
                        // content, with 0 as the first constructor value, as in the other save
                        // methods.
                        var lstValidationsCode = clsGlobals.WebDBObj.AttachAccountToSubAccount(prmAccountID, prmSubAccountID, prmAccessTypeID);
                        results = new clsHelper_ServiceSaveReponse(0, lstValidationsCode);
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    case eRuntimeModes.AgroApp:
                        break;
                    default:
                        break;
                }

                resp = respFactory.CreateResponse(results);
            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.AttachAccountToSubAccount");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Looks up a user record by email address and requires a Web session user. Whatever
        /// GetUserByEmail returns is wrapped without any check. Outside Web mode the response
        /// carries a null user.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<Users> GetUserByMail(string prmUserEmail)
        {
            var respFactory = new clsHelper_ServiceResponse<Users>.Factory();
            clsHelper_ServiceResponse<Users> resp = null;
            Users results = null;            

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser == null)
                        {
                            return respFactory.CreateNotInSessionResponse(string.Empty);
                        }
                        results = clsGlobals.WebDBObj.GetUserByEmail(prmUserEmail);
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    case eRuntimeModes.AgroApp:
                        break;
                    default:
                        break;
                }

                resp = respFactory.CreateResponse(results);
            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetUserByMail");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Check If User/UserEmail/Mail exists on the Native App
        /// </summary>
        /// <param name="prmUserEmail">User/UserEmail/Mail (To Be checked)</param>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseIsNativeAppUser> IsNativeAppUser(string prmUserEmail)
        {
            var respFactory = new clsHelper_ServiceResponse<clsResponseIsNativeAppUser>.Factory();
            clsHelper_ServiceResponse<clsResponseIsNativeAppUser> resp = null;            
            // Starting at false means TouchController and any unknown mode report the email as not
            // a native app user instead of raising an error.
            bool isNativeAppUser = false;

            try
            {
                // Unlike the other account methods, this check needs no session user. AgroApp asks
                // the gateway business layer, while Web asks the web database.
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.AgroApp:

                        isNativeAppUser = clsSvc_RNBL_Gateway.IsNativeAppUser(prmUserEmail);
                        break;

                    case eRuntimeModes.Web:
                        isNativeAppUser = clsGlobals.WebDBObj.IsNativeAppUser(prmUserEmail);
                        break;

                    case eRuntimeModes.TouchController:
                        break;

                    default:
                        break;
                }

                // The checked email is echoed back so the caller can tell which address the flag
                // refers to when several checks are in flight.
                resp = respFactory.CreateResponse(new clsResponseIsNativeAppUser()
                {                    
                    CheckedEmailAddress = prmUserEmail,
                    IsNativeAppUser = isNativeAppUser
                });
            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.IsNativeAppUser");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Sends the whole list of sub-account rows for prmAccountID to the database in one call.
        /// When no Web session user exists, results stays null and is still wrapped by
        /// CreateResponse, not by CreateNotInSessionResponse.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> UpdateSubAccountsAccessType(int prmAccountID, System.Collections.Generic.List<tb_Accounts> prmLstSubAccounts)
        {
            var respFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
            clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> resp = null;
            clsHelper_ServiceSaveReponse results = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        {
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                var lstValidationsCode = clsGlobals.WebDBObj.UpdateSubAccountsAccessType(prmAccountID, prmLstSubAccounts);
                                results = new clsHelper_ServiceSaveReponse(0, lstValidationsCode);
                            }
                        }
                        break;

                    case eRuntimeModes.TouchController:
                        break;
                    case eRuntimeModes.AgroApp:
                        break;
                    default:
                        break;
                }


                resp = respFactory.CreateResponse(results);


            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.UpdateSubAccountsAccessType");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Saves a batch of pending invitations on behalf of the Web session user. The boolean
        /// result is true only when the save call returned without throwing. It is false when there
        /// is no session user or the mode is not Web.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> SavePendingInvitations(System.Collections.Generic.List<tb_PendingInvitations> prmLstPendingInvitations)
        {
            var respFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> resp = null;
            bool results = false;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        clsFarmUser tmpCurrUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                        if (tmpCurrUser != null)
                        {
                            // The session user's ID is recorded with the saved invitations.
                            clsGlobals.WebDBObj.SavePendingInvitations(prmLstPendingInvitations, tmpCurrUser.ID);
                            results = true;

                            // After saving, the invitation list cached on the session user object
                            // is reloaded by email address, so later reads on that object see the
                            // new data. If the reload throws, the save has already happened but
                            // the caller still gets an exception response.
                            tmpCurrUser.LstPendingInvitations = clsGlobals.WebDBObj.GetUserPendingInvitations(tmpCurrUser.EmailAddress);
                        }
                        break;

                    case eRuntimeModes.TouchController:
                        break;
                    case eRuntimeModes.AgroApp:
                        break;
                    default:
                        break;
                }


                resp = respFactory.CreateResponse(results);


            }
            catch (Exception ex)
            {
                var error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SavePendingInvitations");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }


        //=====================================================
        //RNBL Services
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<int> RNBL_InitController()
        {
            // Initializes the RNBL controller from clsGlobals.DicRNBLAppSettings, but only in
            // TouchController mode. In every other mode nothing happens and the caller still
            // receives a normal response carrying 0.
            var respFactory = new clsHelper_ServiceResponse<int>.Factory();
            clsHelper_ServiceResponse<int> resp;
            // error is assigned only in the catch block, where it receives the logged exception
            // text.
            string error = "";

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.TouchController:
                        clsSvc_RNBL.InitializeController(clsGlobals.DicRNBLAppSettings);
                        break;

                    case eRuntimeModes.AgroApp:
                        break;

                    case eRuntimeModes.Web:
                        break;

                    default:
                        break;
                }
                resp = respFactory.CreateResponse(0);
            }
            catch (Exception ex)
            {
                error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.RNBL_InitController");
                resp = respFactory.CreateExceptionResponse(202, error);
            }
            return resp;
        }

        /// <summary>
        /// Get Command Data
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsResponseCommandData> RNBL_GetCommandData(clsGetCommandDataParams prmGetCommandDataParams)
        {            
            // Fetches RNBL command data for a house, room and command. It picks one of three paths
            // by runtime mode, then applies a shared session check and GUI preparation before
            // building the response. A TouchController request for the LorviNor menu is handed off
            // entirely to LorviNor_ExecuteLorviNor.
            var respFactory = new clsHelper_ServiceResponse<clsResponseCommandData>.Factory();
            clsHelper_ServiceResponse<clsResponseCommandData> resp;
            string error = "";
            // results can stay null on every path that finds no session user, no connected gateway
            // or no gateway reply. The shared check after the switch then decides between a normal
            // response and a not-in-session response.
            clsResponseCommandData results = null;            

            try
            {

                // err and currUser are filled inside the switch and read after it. currUser being
                // non-null is what marks AgroApp and Web requests as being in session.
                clsResponseError err = null;
                clsFarmUser currUser = null;
                
                // The call arguments are built before the switch so every mode shares them. The
                // room number is passed both to the constructor and to TargetRoomNumber.
                GetTableCallArguments getCmdArgs = new GetTableCallArguments(                    
                    null,
                    "controller",
                    prmGetCommandDataParams.HouseNumber,
                    prmGetCommandDataParams.RoomNumber,
                    prmGetCommandDataParams.CommandID,
                    prmGetCommandDataParams.ClientLanguageIndex,
                    null,
                    prmGetCommandDataParams.IsIgnoreCache,
                    false)
                {
                    TargetRoomNumber = prmGetCommandDataParams.RoomNumber
                };

                // Each link in the chain is tested because HttpContext.Current is null when no
                // HTTP request context exists. When a connectionId header is present it becomes
                // the token. Otherwise TokenID keeps whatever the constructor set.
                if (System.Web.HttpContext.Current != null && System.Web.HttpContext.Current.Request != null && System.Web.HttpContext.Current.Request.Headers["connectionId"] != null)
                {
                    getCmdArgs.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }
                
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.TouchController:
                        // TouchController mode overwrites the client's requested language index
                        // and the touch user's language with the global settings before the
                        // command is read.
                        getCmdArgs.ClientLanguageIndex = clsGlobals.ClientLanguageIndex; //Set Language for Command HTML text
                        clsRNBLAPI.TouchUser.Language = clsGlobals.ClientLanguageName;
                        
                                                //We check prior to allowing calling RNBL, if we actually got a specific MenuID request
                                                //that we execute by LorviNor service.
                                                if (getCmdArgs.MenuID == clsRNBLAPI.C_LorviNorMenuID)
                                                {                                                    
                                                    // The LorviNor response is returned directly. It
                                                    // bypasses PrepareDataForGUI and the error wiring
                                                    // below.
                                                    return LorviNor_ExecuteLorviNor();
                                                }
                                                else
                                                {
                                                    //Normal Procedure
                                                    results = clsSvc_RNBL.GetCommandData(getCmdArgs, prmGetCommandDataParams.IsSetPointCommand, prmGetCommandDataParams.PageNumber, prmGetCommandDataParams.IsLoadPageFromCache, out err);
                                                }
                        break;

                    case eRuntimeModes.AgroApp:
                        // AgroApp mode needs a user on the gateway requests manager. A request
                        // object named "GetCommandData" is built from the parameters, house,
                        // command and that user's name. It is passed to the gateway service
                        // together with the user's unit converter settings.
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            clsGatewayRequest<clsGetCommandDataParams> request = clsGlobals.GatewayRequestsManagerObj.CreateNewGatewayRequestObj<clsGetCommandDataParams>

                                                                                                           (
                                                                                                                "GetCommandData",
                                                                                                                prmGetCommandDataParams,
                                                                                                                prmGetCommandDataParams.HouseNumber,
                                                                                                                prmGetCommandDataParams.CommandID,
                                                                                                                clsGlobals.GatewayRequestsManagerObj.CurrUser.UserName
                                                                                                           );

                            currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            // As in TouchController mode, the client's language index is replaced
                            // by the global one before the gateway call.
                            getCmdArgs.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;

                            //Execute the Gateway/Client Method
                            results = clsSvc_RNBL_Gateway.GetCommandData(getCmdArgs, prmGetCommandDataParams.IsSetPointCommand, prmGetCommandDataParams.PageNumber, prmGetCommandDataParams.IsLoadPageFromCache, clsGlobals.GatewayRequestsManagerObj.CurrUser.UnitConverterSettings, out err, request);
                        }
                        break;

                    case eRuntimeModes.Web:
                        if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            // Setting currUser here makes the request count as in session after
                            // the switch, even if the gateway turns out to be offline.
                            currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                            //connectionId
                            prmGetCommandDataParams.UserToken = getCmdArgs.TokenID;
                            // The token, unit settings and language are written onto the caller's
                            // parameter object before it is wrapped into the gateway request, so
                            // they travel to the gateway with it.
                            prmGetCommandDataParams.UserUnitSettings = currUser.UnitConverterSettings;
                            prmGetCommandDataParams.LanguageName = clsGlobals.ClientLanguageName;

                            // The request is forwarded only when a gateway object exists, reports
                            // IsConnected and has a client. Otherwise a console line is written,
                            // err and results stay null, and the caller gets a normal response
                            // with no data.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected && clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                            {
                                //Gateway is online
                                clsGatewayRequest<clsGetCommandDataParams> request = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<clsGetCommandDataParams>

                                                                             (
                                                                                  "GetCommandData",
                                                                                  prmGetCommandDataParams,
                                                                                  prmGetCommandDataParams.HouseNumber,
                                                                                  prmGetCommandDataParams.CommandID,
                                                                                  null
                                                                             );

                                //Execute the Gateway/Client Method
                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetCommandData(request);

                                //Wait for Response
                                clsGatewayResponse<clsResponseCommandData> gatewayResponse = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsResponseCommandData>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, request.GatewayRequestMetadata.SpecificGatewayRequestID);

                                // If the wait produces no response, err and results both stay
                                // null. When a response arrives, its error and results are copied
                                // out separately.
                                if (gatewayResponse != null)
                                {
                                    err = gatewayResponse.ErrorObj;
                                    results = gatewayResponse.ResultsObj;
                                }
                            }
                            else
                            {
                                //Connection Offline..
                                Console.WriteLine("Gateway is Not Connected " + (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null ? clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.GatewayName : ""));

                            }


                        }
                        break;
                }

                // TouchController mode passes this check without a user, while the other modes
                // need currUser. For example, AgroApp with no gateway user leaves currUser null
                // and yields a not-in-session response. An unknown mode does the same.
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.TouchController || currUser != null)
                {
                    //Separated logic by Runtime Mode
                    if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.TouchController)
                    {
                        //Additional security measure
                        if (clsGlobals.CurrCommandHelpers != null)
                        {
                            // The helper receives results by ref, so it may replace the object. It
                            // runs only outside TouchController mode and only when
                            // CurrCommandHelpers is set.
                            clsGlobals.CurrCommandHelpers.PrepareDataForGUI(prmGetCommandDataParams.HouseNumber, prmGetCommandDataParams.CommandID, prmGetCommandDataParams.IsSetPointCommand, ref results, currUser);
                        }
                    }

                    resp = respFactory.CreateResponse(results);
                    // The error is attached after the response is built, so an RNBL or gateway
                    // error is returned alongside whatever results exist.
                    resp.ErrorObj = err;
                }
                else
                {
                    resp = respFactory.CreateNotInSessionResponse(string.Empty);
                }
            }
            catch (Exception ex)
            {
                error = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.RNBL_GetCommandData");
                // This catch passes 0 as the code, unlike the 202 used by every other method in
                // this class.
                resp = respFactory.CreateExceptionResponse(0, error);
            }
            return resp;
        }
    }
}
