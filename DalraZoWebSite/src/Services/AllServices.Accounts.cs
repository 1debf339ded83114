/*
 * Exposes account operations as web endpoints that take POST requests with wrapped bodies, and
 * every method follows one pattern. It builds a response factory for its result type and switches
 * on the configured runtime mode. Real work happens only in the WCF_Local branch, which reads the
 * signed-in user from the shared gateway-requests instance and calls the matching
 * clsGlobals.WebDBObj method with that user's ID. Exceptions are logged through
 * clsGlobals.LogManagerObj, and the returned log text goes into an exception response.
 * GetGatewayAccounts differs: it finds the user by a cache token and returns a bare list.
 */
namespace DalraZo.WebSite.Services {
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    
    
    public partial class AllServices
    {
        
        //-----------------------------------------------------------
        // GetAccountActiveUsers
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser>> GetAccountActiveUsers(int prmAccountID)
        {
            // Returns the active users of prmAccountID as the signed-in user sees them. The
            // response factory is generic over the payload type, so each method builds its own
            // factory for its own result type.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser>>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser>>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser>> svcRes = null;

            // This initial empty list is never sent. A response carries the list only when
            // currFarmUser is set, and by then the database result has already replaced it.
            List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser> lstAccountActiveUsers
                = new List<Core.VelvonoUsers.ServiceContract.clsAccountActiveUser>();

            // Declared outside the switch because the response step below uses it as the session
            // test. It stays null in the Jenkins and Customer modes, so those modes always get a
            // not-in-session response from this method.
            Core.clsFarmUser currFarmUser = null;

            try
            {
                // RuntimeMode is read from static app settings on every call. A mode value with no
                // matching case falls through the switch with currFarmUser still null, which gives
                // the same not-in-session result as the empty cases.
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        // CurrUser comes from the shared Instace object. Null means this request
                        // has no signed-in user, and the database is then not queried.
                        currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // The signed-in user's ID goes first and prmAccountID second.
                            // prmAccountID is passed through without any check here, so an unknown
                            // or foreign account ID is left to the database layer to handle.
                            lstAccountActiveUsers = clsGlobals.WebDBObj.GetAccountActiveUsers(currFarmUser.ID, prmAccountID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        // Does no work in this mode; control reaches the response step with
                        // currFarmUser null.
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        // Same as the Jenkins case: nothing is loaded, and the caller gets a
                        // not-in-session response.
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                if (currFarmUser != null)
                    svcRes = svcResponseFactory.CreateResponse(lstAccountActiveUsers);
                else
                    svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
            }
            catch (Exception ex)
            {
                // AddExceptionMessageToLog returns the text that is placed in the exception
                // response. The first argument, 0, is the same in every method here except
                // GetUserPendingInvitations.
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAccountActiveUsers");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            // svcRes is assigned on the success path and on the catch path, so a response object
            // comes back even when the database call throws.
            return svcRes;
        }

        //-----------------------------------------------------------
        // AddNewAccounts
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<ServiceResults.clsNewAccountsResponse> AddNewAccounts(List<string> prmLstNewAccountsNames)
        {
            // Creates one account per name for the signed-in user. It returns the per-account
            // validation notifications together with a freshly loaded list of the user's accounts.
            // Unlike the read methods, svcRes is assigned only inside the local branch. In the
            // Jenkins and Customer modes it stays null, and the method returns null.
            Helpers.Services.clsHelper_ServiceResponse<ServiceResults.clsNewAccountsResponse>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<ServiceResults.clsNewAccountsResponse>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<ServiceResults.clsNewAccountsResponse> svcRes = null;
            // One response object collects the notifications from every CreateAccount call. It
            // reaches the caller only when the local branch runs to its end with a signed-in user.
            ServiceResults.clsNewAccountsResponse newACcountsResponse = new ServiceResults.clsNewAccountsResponse();
            try
            {
                // The mode is copied once into a local, so the switch works on a single read of
                // the setting.
                Contract.Enums.eRuntimeModes currRunMode = Contract.clsMngStat_AppSettings.RuntimeMode;

                switch (currRunMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        // Scoped to this case block. A missing user ends the branch at once with a
                        // not-in-session response, and no accounts are created.
                        Core.clsFarmUser currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser == null)
                        {
                            svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
                            break;
                        }
                        // A null name list throws here, and the catch turns that into an exception
                        // response. An empty list creates nothing but still reloads and returns
                        // the account list. This method does no trimming or duplicate check on the
                        // names, and each name gets the same literal as its third argument.
                        foreach (string accountName in prmLstNewAccountsNames)
                        {
                            // Each call returns a key/value map, which the loop below turns into
                            // notifications. If a later call throws, the notifications already
                            // gathered are dropped, because the catch builds a fresh exception
                            // response that does not include them.
                            Dictionary<string, string> newAccountResponse = clsGlobals.WebDBObj.CreateAccount(currFarmUser.ID,
                                                                                        accountName, "123456");

                            // Each map entry becomes one notification, with its key and value.
                            // Example: for two names where the first map has one entry and the
                            // second has two, the response ends with three notifications, grouped
                            // by name.
                            foreach (string rsltKeyResult in newAccountResponse.Keys)
                            {
                                newACcountsResponse.clsHelper_ServiceSaveReponse.lstValidationNotifications.Add(
                                    new Helpers.Validation.clsValidationNotification(rsltKeyResult, newAccountResponse[rsltKeyResult]));
                            }
                        }

                        // Loaded after the loop, so the list reflects the database after every
                        // CreateAccount call. The true here sits in the same second position that
                        // GetUserAccounts fills from prmIsOnlyAdminAccounts.
                        newACcountsResponse.lstAccounts = clsGlobals.WebDBObj.GetUserAccounts(currFarmUser.ID, true);
                        // The success response is built only here, after every name has been
                        // processed and the list reloaded.
                        svcRes = svcResponseFactory.CreateResponse(newACcountsResponse);
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        // No work and no response in this mode, so svcRes stays null and null is
                        // returned.
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

               

            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.AddNewAccounts");

                // Replaces any response built earlier in the try, including a not-in-session
                // response, with an exception response carrying the log text.
                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }
        //-----------------------------------------------------------
        // GetAccessTypes
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tbPrm_AccessTypes>> GetAccessTypes()
        {
            // Returns the list of access types. The result does not depend on the user: the user
            // is checked only to choose between a data response and a not-in-session response.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tbPrm_AccessTypes>>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tbPrm_AccessTypes>>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tbPrm_AccessTypes>> svcRes = null;

            // Receives the access types. It stays null unless the local branch runs with a user,
            // and in every other case it is never sent.
            List<Core.VelvonoUsers.ServiceContract.tbPrm_AccessTypes> lstFarms = null;

            Core.clsFarmUser currFarmUser = null;

            try
            {
                // Same mode switch as the other methods; only WCF_Local loads data.
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // GetAccessTypes takes no arguments, so the signed-in user affects
                            // only whether the call is made.
                            lstFarms = clsGlobals.WebDBObj.GetAccessTypes();
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                if (currFarmUser != null)
                    svcRes = svcResponseFactory.CreateResponse(lstFarms);
                else
                    svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAccessTypes");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }

        //-----------------------------------------------------------
        // GetFarmAccessType
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<Contract.VelvonoUsers.Enums.eAccessType> GetFarmAccessType(string prmGatewayCode)
        {
            // Looks up the signed-in user's access type for the gateway identified by
            // prmGatewayCode.
            Helpers.Services.clsHelper_ServiceResponse<Contract.VelvonoUsers.Enums.eAccessType>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<Contract.VelvonoUsers.Enums.eAccessType>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<Contract.VelvonoUsers.Enums.eAccessType> svcRes = null;

            // Defaults to General, but the default is never sent. With no user the response is
            // not-in-session, and with a user this value is replaced by the database result.
            Contract.VelvonoUsers.Enums.eAccessType reqAccessType = Contract.VelvonoUsers.Enums.eAccessType.General;

            Core.clsFarmUser currFarmUser = null;

            try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // prmGatewayCode is passed through unchecked, so a null or unknown
                            // code is left to the database layer. If that layer throws, the caller
                            // gets an exception response.
                            reqAccessType = clsGlobals.WebDBObj.GetFarmAccessType(currFarmUser.ID, prmGatewayCode);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                if (currFarmUser != null)
                    svcRes = svcResponseFactory.CreateResponse(reqAccessType);
                else
                    svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetFarmAccessType");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }
        //-----------------------------------------------------------
        // GetAccountDetails
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<Core.VelvonoUsers.ServiceContract.tb_Accounts> 
                                                                                GetAccountDetails(int prmAccountID)
        {
            // Returns one account's details for the signed-in user. This method has no
            // not-in-session branch. With no user, or outside local mode, it returns a normal
            // response that wraps a null account.
            Helpers.Services.clsHelper_ServiceResponse<Core.VelvonoUsers.ServiceContract.tb_Accounts>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<Core.VelvonoUsers.ServiceContract.tb_Accounts>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<Core.VelvonoUsers.ServiceContract.tb_Accounts> svcRes = null;

            // Stays null unless the local branch finds a user. Callers must therefore read a null
            // payload as "nothing loaded", since there is no separate session error.
            Core.VelvonoUsers.ServiceContract.tb_Accounts accountObj = null;

            try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        // Declared inside the case, so the response step cannot see it and makes
                        // no session test.
                        Core.clsFarmUser currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null )
                        {
                            // The user ID goes first and prmAccountID second, the same order used
                            // by GetAccountActiveUsers.
                            accountObj = clsGlobals.WebDBObj.GetAccountDetails(currFarmUser.ID, prmAccountID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(accountObj);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAccountDetails");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }

        //--------------------------------------------
        // DeAttachFarmFromAccount
        //--------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>
                                                                            DeAttachFarmFromAccount(int prmAccountID, int prmFarmIdToRemove)
        {
            // Detaches a farm from an account on behalf of the signed-in user. The database
            // layer's save result is passed straight through in the response.
            Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse> svcRes = null;
            // Null unless the local branch runs with a user. Otherwise the response wraps null
            // rather than reporting a missing session.
            Helpers.Services.clsHelper_ServiceSaveReponse svcSaveRes = null;

             try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        Core.clsFarmUser currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // The database call's argument order differs from this method's
                            // parameters: user ID, then farm ID, then account ID. Example:
                            // prmAccountID 7 and prmFarmIdToRemove 3 for user 12 calls
                            // DeAttachFarmFromAccount(12, 3, 7).
                            svcSaveRes = clsGlobals.WebDBObj.DeAttachFarmFromAccount(currFarmUser.ID, prmFarmIdToRemove, prmAccountID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(svcSaveRes);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.DeAttachFarmFromAccount");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }
        //-----------------------------------------------------------
        // SaveAccountDetails
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>
                                                                SaveAccountDetails(Core.VelvonoUsers.ServiceContract.tb_Accounts prmAccountObj)
        {
            // Saves an edited account object for the signed-in user. The validation notifications
            // from the database layer come back inside a save response.
            Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<Helpers.Services.clsHelper_ServiceSaveReponse> svcRes = null;
            // Stays null with no user or outside local mode, so those cases return a normal
            // response wrapping null.
            Helpers.Services.clsHelper_ServiceSaveReponse svcSaveRes = null;

             try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        Core.clsFarmUser currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // prmAccountObj is the object deserialized from the request body and
                            // is passed on exactly as received. Any checks on its fields happen in
                            // the database layer and come back as notifications.
                            List<Helpers.Validation.clsValidationNotification> lstValidationNotifications = 
                                                            clsGlobals.WebDBObj.SaveAccountDetails(currFarmUser.ID, prmAccountObj);

                            // Wraps the notification list in a save response, with 0 as the first
                            // argument. The list is not inspected here, so an empty or null list
                            // is passed to the constructor as is.
                            svcSaveRes = new Helpers.Services.clsHelper_ServiceSaveReponse(0, lstValidationNotifications);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(svcSaveRes);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveAccountDetails");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }

        //-----------------------------------------------------------
        // GetAccountAdminSubAccounts
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>
                                                                            GetAccountAdminSubAccounts(int prmAccountID)
        {
            // Returns the list produced by the database method GetAccountAdminSubAccounts for the
            // signed-in user and prmAccountID. Apart from that call, it follows the same flow as
            // GetAccountSubAccounts below.
            Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory svcResponseFactory =
                    new Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory();

            Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> svcRes = null;

            // Starts empty. With no user, or outside local mode, the caller gets an empty list in
            // a normal response rather than a not-in-session response.
            List<Core.VelvonoUsers.ServiceContract.tb_Accounts> lstAccounts =
                                        new List<Core.VelvonoUsers.ServiceContract.tb_Accounts>();

            try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        // CurrUser is read straight from the shared instance, once for the null
                        // test and again for the ID, instead of through a local variable.
                        if (Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            // The user ID goes first and prmAccountID second.
                            lstAccounts = clsGlobals.WebDBObj.GetAccountAdminSubAccounts(
                                Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser.ID, prmAccountID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(lstAccounts);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAccountAdminSubAccounts");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }


        //-----------------------------------------------------------
        // GetAccountSubAccounts
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method = "POST", BodyStyle = System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>
                                                                            GetAccountSubAccounts(int prmAccountID)
        {
            // Returns the list from GetAccountSubAccounts for the signed-in user and prmAccountID.
            // It uses the same empty-list default and has no not-in-session branch.
            Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory svcResponseFactory =
                    new Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory();

            Helpers.Services.clsHelper_ServiceResponse
                <List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> svcRes = null;

            // Starts empty, so when no user is found, or the mode is not local, an empty list goes
            // back in a normal response.
            List<Core.VelvonoUsers.ServiceContract.tb_Accounts> lstAccounts =
                                        new List<Core.VelvonoUsers.ServiceContract.tb_Accounts>();

            try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        if (Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            // The user ID goes first and prmAccountID second, in the same order as
                            // the admin variant above.
                            lstAccounts = clsGlobals.WebDBObj.GetAccountSubAccounts(
                                Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser.ID, prmAccountID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(lstAccounts);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetAccountAdminSubAccounts");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }
        //-----------------------------------------------------------
        // GetUserAccountsHierarchy
        //-----------------------------------------------------------
        /// <summary>
        /// Returns the whole farm users accounts hierarchy. 
        /// </summary>
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> GetUserAccountsHierarchy(bool prmIsActive)
        {
            // Returns the signed-in user's account hierarchy from the database layer, passing
            // prmIsActive through. Unlike the sub-account methods, it answers not-in-session when
            // there is no user.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory svcResponseFactory = 
                new Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory();
            // Declared without a value. The compiler accepts this because both the try path and
            // the catch path assign it before the return.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> svcRes;

            string strLogError = "";
            try
            {
                // No statement after this declaration assigns it, so ErrorObj is set to null on
                // the success path.
                Helpers.Services.clsResponseError clsResponseError = null;
                List<Core.VelvonoUsers.ServiceContract.tb_Accounts> lstRootAccounts = null;
                Core.clsFarmUser currFarmUser  = null;
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        if (Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            // currFarmUser is set only when CurrUser is non-null, so it also
                            // serves as the session flag for the response step below.
                            currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            // The user ID goes first and prmIsActive second.
                            lstRootAccounts = clsGlobals.WebDBObj.GetUserAccountsHierarchy(currFarmUser.ID, prmIsActive);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                if (currFarmUser != null)
                {
                    svcRes = svcResponseFactory.CreateResponse(lstRootAccounts);
                    // Assigned after CreateResponse, so this value replaces any ErrorObj the
                    // factory may have set.
                    svcRes.ErrorObj = clsResponseError;
                }
                else
                    svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
            }
            catch (Exception ex)
            {
                strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetUserAccountsHierarchy");

                // The log text from the line above is both kept in strLogError and passed to the
                // exception response.
                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }

        //-----------------------------------------------------------
        // GetUserAccounts
        //-----------------------------------------------------------
        /// <summary>
        /// Returns the farm user's accounts. 
        /// </summary>
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> GetUserAccounts(
                                                                bool prmForceLoadingFromDb, bool prmIsOnlyAdminAccounts)
        {
            // Returns the signed-in user's accounts using the same session-flag pattern as
            // GetUserAccountsHierarchy. With no user, the response is not-in-session.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory svcResponseFactory = 
                new Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_Accounts>> svcRes;

            string strLogError = "";
            try
            {
                Helpers.Services.clsResponseError clsResponseError = null;
                List<Core.VelvonoUsers.ServiceContract.tb_Accounts> lstAccounts = null;
                Core.clsFarmUser currFarmUser  = null;
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        if (Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                        {
                            currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            // prmIsOnlyAdminAccounts becomes the second argument, the same
                            // position that AddNewAccounts fills with true when it reloads
                            // accounts.
                            lstAccounts = clsGlobals.WebDBObj.GetUserAccounts(currFarmUser.ID, prmIsOnlyAdminAccounts);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                if (currFarmUser != null)
                {
                    svcRes = svcResponseFactory.CreateResponse(lstAccounts);
                    // As in GetUserAccountsHierarchy, this overwrites the factory's ErrorObj with
                    // the local clsResponseError, which nothing assigns.
                    svcRes.ErrorObj = clsResponseError;
                }
                else
                    svcRes = svcResponseFactory.CreateNotInSessionResponse(string.Empty);
            }
            catch (Exception ex)
            {
                strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetUserAccountsHierarchy");

                svcRes = svcResponseFactory.CreateExceptionResponse(0, strLogError);
            }

            return svcRes;
        }
        //-----------------------------------------------------------
        // GetGatewayAccounts
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public List<Core.VelvonoUsers.ServiceContract.tb_Accounts> GetGatewayAccounts(int prmGatewayID, string prmActivationUserToken)
        {
            // Returns a bare list instead of a wrapped response. A missing or unknown token, a
            // non-local mode and a logged exception all produce null, so the caller cannot tell
            // them apart.
            List<Core.VelvonoUsers.ServiceContract.tb_Accounts> lstAccounts = null;

            try
            {
                // Set only from the cache entry below; it is never taken from CurrUser in this
                // method.
                Core.clsFarmUser currFarmUser = null;

                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        // The user is found by using prmActivationUserToken as a key into the
                        // process-wide HttpRuntime cache, not through the session. A null, empty
                        // or whitespace token, or a token not in the cache, leaves the list null.
                        if (!string.IsNullOrWhiteSpace(prmActivationUserToken) &&
                            System.Web.HttpRuntime.Cache[prmActivationUserToken] != null)
                        {
                            // The cached entry must be a clsFarmUser. Any other type throws
                            // InvalidCastException, which the catch logs before null is returned.
                            currFarmUser = (Core.clsFarmUser)System.Web.HttpRuntime.Cache[prmActivationUserToken];
                            // The user ID goes first and prmGatewayID second.
                            lstAccounts = clsGlobals.WebDBObj.GetGatewayAccounts(currFarmUser.ID, prmGatewayID);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }
            }
            catch (Exception ex)
            {
                // The returned log text is discarded here, because there is no response object to
                // carry it.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetGatewayAccounts");
            }

            return lstAccounts;
        }
        //-----------------------------------------------------------
        // GetUserPendingInvitations
        //-----------------------------------------------------------
        [System.ServiceModel.OperationContractAttribute()]
        [System.ServiceModel.Web.WebInvokeAttribute(Method="POST", BodyStyle=System.ServiceModel.Web.WebMessageBodyStyle.WrappedRequest)]
        public Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations>>
            GetUserPendingInvitations()
        {
            // Returns the invitations for the signed-in user, looked up by the user's email
            // address rather than by user ID.
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations>>.Factory svcResponseFactory =
                new Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations>>.Factory();
            Helpers.Services.clsHelper_ServiceResponse<List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations>> svcRes;
            // Starts empty, so with no user, or outside local mode, the caller gets an empty list
            // in a normal response rather than a not-in-session response.
            List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations> lstPendingInvitations = 
            new List<Core.VelvonoUsers.ServiceContract.tb_PendingInvitations>();
            try
            {
                switch (Contract.clsMngStat_AppSettings.RuntimeMode)
                {
                    //-----------------------------
                    // Run in Local Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Local:
                        Core.clsFarmUser currFarmUser = Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                        if (currFarmUser != null)
                        {
                            // EmailAddress is the only lookup key. Matching depends on the address
                            // stored on the user object and on how the database layer compares it.
                            lstPendingInvitations = clsGlobals.WebDBObj.GetUserPendingInvitations(currFarmUser.EmailAddress);
                        }
                        break;

                    //-----------------------------
                    // Run in Jenkins Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Jenkin:
                        break;

                    //-----------------------------
                    // Run on Customer Mode
                    //-----------------------------
                    case Contract.Enums.eRuntimeModes.WCF_Customer:
                        break;
                }

                //------------------------
                // Send response
                //------------------------
                svcRes = svcResponseFactory.CreateResponse(lstPendingInvitations);
            }
            catch (Exception ex)
            {
                string strLogError =
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetUserPendingInvitations");

                // Passes 202 as the first argument where the other methods here pass 0. The value
                // goes to the factory unchanged.
                svcRes = svcResponseFactory.CreateExceptionResponse(202, strLogError);
            }

            return svcRes;
        }
    }
}
