/*
 * Exposes POST web-service operations with wrapped requests that return house data, the list of
 * houses, and local or farm users, each wrapped in a service response built by a factory for that
 * result type. Each operation branches on the runtime mode read from app settings. In
 * service-business mode it calls business logic directly and checks no session. In
 * gateway-requests-manager mode it uses the global manager's current user, its API or the gateway
 * database. In web-farm mode it forwards a request to the current user's connected gateway client
 * and blocks until the reply with the matching request ID arrives. Any exception is logged and
 * becomes an exception response with code 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using System.Diagnostics;

using System.Web;
using System.Xml.Serialization;
using System.Security.Authentication;
using Velvono.Interfaces.Models;
using DalraZo.GatewayBL;


using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;
using DalraZo.Core;
using DalraZo.Contract;
using DalraZo.Core.BaseClasses;
using DalraZo.Contract.Enums;
using Velvono.Common;


namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
        #region GetHouseData




        /// <summary>
        /// Builds menu-layout arguments from the request, fetches house data in the way the runtime
        /// mode calls for, and wraps the result. In web-farm mode it also writes the connectionId
        /// token and the global language name onto prmGetMenuParams before sending it, so the
        /// caller's object is changed.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsHouseData> GetHouseData(clsGetMenuParams prmGetMenuParams)
        {
            clsHelper_ServiceResponse<clsHouseData>.Factory lobjFactory = new clsHelper_ServiceResponse<clsHouseData>.Factory();
            clsHelper_ServiceResponse<clsHouseData> lobjServiceResponse;
            // Set only in the catch block, where it holds the full text returned by the exception
            // logger.
            String lstrFullLogMessage = "";
            

            try
            {
                // Stays null on every path here, so successful responses carry a null ErrorObj.
                clsResponseError lobjResponseError = null;
                clsHouseData lobjHouseData = null;
                // Set only when a session user is found; after the switch, a null value in a
                // gateway mode means the caller is not in session.
                clsFarmUser lobjCurrentCalltedUser = null;


                // The house number and language index come from the request, but both the
                // service-business and gateway-manager branches later replace the language index
                // with the global one.
                GetControllerMenuLayoutCallArguments lobjMenuLayoutCallArguments = new GetControllerMenuLayoutCallArguments(null,  "controller", prmGetMenuParams.HouseNumber, prmGetMenuParams.ClientLanguageIndex, null);
                lobjMenuLayoutCallArguments.TargetRoomNumber = prmGetMenuParams.RoomNumber;
                // Each link is null-checked because HttpContext.Current is null outside an ASP.NET
                // request; without the header, TokenID keeps whatever the constructor set.
                if ((System.Web.HttpContext.Current != null) && (System.Web.HttpContext.Current.Request != null) &&
                    (System.Web.HttpContext.Current.Request.Headers["connectionId"] != null))
                {
                    lobjMenuLayoutCallArguments.TokenID = System.Web.HttpContext.Current.Request.Headers["connectionId"];
                }


	            // A mode not listed here leaves both the house data and the user null, which leads
	            // to a not-in-session response below.
	            switch (clsMngStat_AppSettings.RuntimeMode)
	            {
		            case eRuntimeModes.VelvonoServiceBusiness:
			            {
                            // The global language index replaces the one sent by the client before
                            // the business call.
                            lobjMenuLayoutCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;
                            lobjHouseData = clsSvc_RNBL.GetHouseData(lobjMenuLayoutCallArguments, clsGlobals.ClientLanguageName);
                        }
                        break;
		            case eRuntimeModes.GatewayRequestsManager:
			            {
                            // Without a current user nothing is fetched and lobjCurrentCalltedUser
                            // stays null, so the result is not-in-session.
                            if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)    
                            {
                                // The gateway request wraps the original request parameters and
                                // house number; it is created before the language index is
                                // synchronized.
                                clsGatewayRequest<clsGetMenuParams> lobjGatewayRequest = clsGlobals.GatewayRequestsManagerObj.CreateNewGatewayRequestObj(
                                    "GetHouseData", 
                                    prmGetMenuParams, 
                                    prmGetMenuParams.HouseNumber);

                                lobjCurrentCalltedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;

                                lobjMenuLayoutCallArguments.ClientLanguageIndex = clsGlobals.ClientLanguageIndex;
                                
                                // Copies the language index onto the shared current-user object so
                                // the user and the call arguments agree.
                                lobjCurrentCalltedUser.ClientLanguageIndex = lobjMenuLayoutCallArguments.ClientLanguageIndex;


                                lobjHouseData = clsSvc_RNBL_Gateway.GetHouseData(
                                                                lobjMenuLayoutCallArguments, lobjGatewayRequest);
                            }
                        }
                        break;

                    case eRuntimeModes.GatewayWebFarm:
                            // In web-farm mode the session check uses the web request manager's
                            // current user instead of the global gateway manager.
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                lobjCurrentCalltedUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                                // TokenID holds the connectionId header value, or the
                                // constructor's value if the header was absent.
                                prmGetMenuParams.UserToken = lobjMenuLayoutCallArguments.TokenID;
                                prmGetMenuParams.LanguageName = clsGlobals.ClientLanguageName;
                                
                                // All three checks must pass to reach the gateway; if any fails,
                                // the user is already set but the house data stays null, so the
                                // caller gets a normal response wrapping null.
                                if (
                                    (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) &&
                                               (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected) &&
                                               (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                                    )
                                {

                                    clsGatewayConnections lobjSelectedGateway = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;

                                    // The selected gateway creates the request, and its metadata
                                    // carries the SpecificGatewayRequestID used to match the
                                    // reply.
                                    clsGatewayRequest<clsGetMenuParams> lobjWebRequest =
                                        lobjSelectedGateway.CreateNewWebRequestObj(
                                        "GetHouseData",
                                        prmGetMenuParams,
                                        prmGetMenuParams.HouseNumber);
                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetHouseData -> Before call gateway method", 
                                        eLogActionType.DEBUG_WEB_GETHOUSEDATA, lobjWebRequest);


                                    // Sends the request; the result is not taken from this call
                                    // but from the wait that follows.
                                    clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetHouseData(lobjWebRequest);


                                    // Blocks until the gateway's reply with this request ID
                                    // arrives; behaviour on delay or failure is decided inside
                                    // WaitForGatewayReponse.
                                    clsGatewayResponse<clsHouseData> lobjResponse =
                                        clsMngIns_GatewaysRequests_Web.Instace
                                            .WaitForGatewayReponse<clsHouseData>(lobjSelectedGateway,
                                                lobjWebRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                    lobjHouseData = lobjResponse.ResultsObj;


                                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetHouseData -> Complete Process", 
                                        eLogActionType.DEBUG_WEB_GETHOUSEDATA_COMPLETE, lobjResponse);
                                }
                            }
                        
                        break;
	            }

                // Service-business mode always yields a data response with no session check, while
                // gateway modes require a user. For example, gateway-manager mode with CurrUser
                // null gives not-in-session.
                if ((clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.VelvonoServiceBusiness) || (lobjCurrentCalltedUser != null))
	            {
		            lobjServiceResponse = lobjFactory.CreateResponse(lobjHouseData);
		            lobjServiceResponse.ErrorObj = lobjResponseError;
	            }
	            else
	            {
		            lobjServiceResponse = lobjFactory.CreateNotInSessionResponse(string.Empty);
	            }
            }
            catch (Exception ex)
            {
                // The logger returns the full message, which becomes the text of the exception
                // response with code 0.
                lstrFullLogMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetHouseData");
                lobjServiceResponse = lobjFactory.CreateExceptionResponse(0, lstrFullLogMessage);
            }

            return lobjServiceResponse;
        }
        #endregion

        #region RNBL_GetListOfHouses



        /// <summary>
        /// Projects the house-workspace dictionary of the mode's command helpers into clsHouse
        /// objects carrying each house number and controller type info. Dictionary keys are ignored
        /// and the list follows the dictionary's enumeration order.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<clsHouse>> RNBL_GetListOfHouses()
        {
            clsHelper_ServiceResponse<List<clsHouse>>.Factory lobjFactory = new clsHelper_ServiceResponse<List<clsHouse>>.Factory();
            clsResponseError lobjResponseError = new clsResponseError();
            clsHelper_ServiceResponse<List<clsHouse>> lobjServiceResponse;
            List<clsHouse> lobjHouseList = null;
            String lstrFullLogMessage = "";

            try
            {
                clsFarmUser lobjCurrentCalltedUser = null;
                

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.VelvonoServiceBusiness:
                        // Example: two workspaces yield two clsHouse entries; an empty dictionary
                        // gives an empty list, not null.
                        lobjHouseList = clsRNBLAPI.CommandHelpers.DicHouseWorkSpaces
                            .Select(item => new clsHouse(item.Value.HouseNumber) { HouseControllerTypeInfo = item.Value.HouseControllerTypeInfo }).ToList();

                        break;

                    case eRuntimeModes.GatewayRequestsManager:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)    
                        {
                            lobjCurrentCalltedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            lobjHouseList = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces
                            .Select(item => new clsHouse(item.Value.HouseNumber) { HouseControllerTypeInfo = item.Value.HouseControllerTypeInfo }).ToList();
                        }
                        break;

                    case eRuntimeModes.GatewayWebFarm:
                            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
                            {
                                lobjCurrentCalltedUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;

                                // Reads the houses from the connected gateway object's own command
                                // helpers, with no round trip through the gateway client.
                                lobjHouseList = clsMngIns_GatewaysRequests_Web.Instace
                                    .CurrUser_ConnectedGatewayObj
                            .CommandHelpers.DicHouseWorkSpaces
                            .Select(item => new clsHouse(item.Value.HouseNumber) { HouseControllerTypeInfo = item.Value.HouseControllerTypeInfo }).ToList();
                            }
                        
                        break;
                }

                // Same rule as in GetHouseData: service-business mode skips the session check, and
                // the gateway modes need a current user.
                if ((clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.VelvonoServiceBusiness) || (lobjCurrentCalltedUser != null))
	            {
		            lobjServiceResponse = lobjFactory.CreateResponse(lobjHouseList);
	            }
	            else
	            {
		            lobjServiceResponse = lobjFactory.CreateNotInSessionResponse(string.Empty);
	            }
            }
            catch (Exception ex)
            {
                lstrFullLogMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.RNBL_GetListOfHouses");
                lobjServiceResponse = lobjFactory.CreateExceptionResponse(0, lstrFullLogMessage);
            }

            return lobjServiceResponse;
        }
        #endregion



			#region GetLocalUsers



			/// <summary>
			/// Handles only gateway-requests-manager mode. In any other mode the switch matches
			/// nothing, lobjServiceResponse stays null, and null is returned.
			/// </summary>
			[OperationContract]
			[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
			public clsHelper_ServiceResponse<List<clsFarmUser>> GetLocalUsers()
			{
				clsHelper_ServiceResponse<List<clsFarmUser>>.Factory lobjFactory = new clsHelper_ServiceResponse<List<clsFarmUser>>.Factory();
				clsHelper_ServiceResponse<List<clsFarmUser>> lobjServiceResponse = null;
				
				try
				{
					clsFarmUser lobjCurrentCalltedUser = null;
					List<clsFarmUser> lobjFarmUsers = null;
					
					switch (clsMngStat_AppSettings.RuntimeMode)
					{
						case eRuntimeModes.GatewayRequestsManager:
							if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
							{
		                        lobjCurrentCalltedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
		                        // Users are read from the gateway database only for farm admins,
		                        // before the response is chosen.
		                        if (lobjCurrentCalltedUser.IsFarmAdmin)
		                        {
									lobjFarmUsers = clsMngStat_GatewayDB.GetLocalUsers();
								}
							}
							
							// Three outcomes: no user gives not-in-session, a non-admin gives
							// not-authorized, and an admin gets the user list.
							if (lobjCurrentCalltedUser != null)
							{
								if (lobjCurrentCalltedUser.IsFarmAdmin)
								{
									lobjServiceResponse = lobjFactory.CreateResponse(lobjFarmUsers);									
								}
								else
								{
									lobjServiceResponse = lobjFactory.CreateNotAuthorizeResponse("you are not authorized to do this action.");
									
								}
							}
							else
							{
								lobjServiceResponse = lobjFactory.CreateNotInSessionResponse(string.Empty);
							}
							
						break;
						
					}
				}
				catch (Exception ex)
				{
					String lstrFullLogMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetLocalUsers");
					lobjServiceResponse = lobjFactory.CreateExceptionResponse(0, lstrFullLogMessage);
				}
				
				return lobjServiceResponse;
			}

			#endregion

        #region SaveLocalUsers



			/// <summary>
			/// Saves the posted users through the gateway database for farm admins. Unlike
			/// GetLocalUsers, the response is chosen after the switch, so in other runtime modes
			/// the user stays null and the caller gets not-in-session instead of null.
			/// </summary>
			[OperationContract]
			[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
			public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveLocalUsers(List<clsFarmUser> prmLstUsers)
			{
				clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory lobjFactory = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
				clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> lobjServiceResponse = null;
				
				try
				{
					clsFarmUser lobjCurrentCalltedUser = null;
					
					List<clsValidationNotification> lstValidationMessages = null;
					
					switch (clsMngStat_AppSettings.RuntimeMode)
					{
						case eRuntimeModes.GatewayRequestsManager:
							if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
							{
		                        lobjCurrentCalltedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
		                        if (lobjCurrentCalltedUser.IsFarmAdmin)
		                        {
									// The whole posted list goes to the database save, and the
									// validation notifications it returns are passed back to the
									// caller.
									lstValidationMessages = clsMngStat_GatewayDB.SaveLocalUsers(prmLstUsers);
								}
							}
							
						break;
						
					}
							
					if (lobjCurrentCalltedUser != null)
					{
						if (lobjCurrentCalltedUser.IsFarmAdmin)
						{
							// The save response gets 0 and the validation list; this is reached
							// only for a farm admin.
							lobjServiceResponse = lobjFactory.CreateResponse(new clsHelper_ServiceSaveReponse(0, lstValidationMessages));
						}
						else
						{
							lobjServiceResponse = lobjFactory.CreateNotAuthorizeResponse("you are not authorized to do this action.");
							
						}
					}
					else
					{
						lobjServiceResponse = lobjFactory.CreateNotInSessionResponse(string.Empty);
					}
				}
				catch (Exception ex)
				{
					String lstrFullLogMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveLocalUsers");
					lobjServiceResponse = lobjFactory.CreateExceptionResponse(0, lstrFullLogMessage);
				}
				
				return lobjServiceResponse;
			}

			#endregion




        #region GetFarmUsers



        /// <summary>
        /// In gateway-requests-manager mode, farm admins get users read from the gateway database.
        /// In web-farm mode the request is forwarded to the connected gateway, and the farm-admin
        /// check below applies only to the manager mode.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<List<clsFarmUser>> GetFarmUsers()
        {
            clsHelper_ServiceResponse<List<clsFarmUser>>.Factory lobjFactory = new clsHelper_ServiceResponse<List<clsFarmUser>>.Factory();
            clsResponseError lobjResponseError = new clsResponseError();
            clsHelper_ServiceResponse<List<clsFarmUser>> lobjServiceResponse;
            List<clsFarmUser> lobjFarmUsers = null;

            String lstrFullLogMessage = "";

            try
            {
                clsFarmUser lobjCurrentCalltedUser = null;

                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.GatewayRequestsManager:
                        if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null)
                        {
                            lobjCurrentCalltedUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
                            if (lobjCurrentCalltedUser.IsFarmAdmin)
                            {
                                lobjFarmUsers = clsMngStat_GatewayDB.GetFarmUsers();
                            }
                        }
                        break;

                    case eRuntimeModes.GatewayWebFarm:
                            // The session is judged after the switch from this value, so a null
                            // user here leads to not-in-session.
                            lobjCurrentCalltedUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
                            if (
                                (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj != null) &&
                                       (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected) &&
                                       (clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient != null)
                                )
                            { 
                                clsGatewayConnections lobjSelectedGateway = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj;

                                // The request carries a null payload and no house number, unlike
                                // the house-data request.
                                clsGatewayRequest<object> lobjWebRequest =
                                    lobjSelectedGateway.CreateNewWebRequestObj<object>(
                                    "GetFarmUsers",
                                    null);
                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetFarmUsers -> Before call gateway method", 
                                    eLogActionType.DEBUG_WEB_GET_FARM_USERS, lobjWebRequest);


                                clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.GetFarmUsers(lobjWebRequest);


                                // Blocks until the reply matching this request ID arrives, then
                                // takes its results as the user list.
                                clsGatewayResponse<List<clsFarmUser>> lobjResponse =
                                    clsMngIns_GatewaysRequests_Web.Instace
                                        .WaitForGatewayReponse<List<clsFarmUser>>(lobjSelectedGateway,
                                            lobjWebRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                                lobjFarmUsers = lobjResponse.ResultsObj;

                                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddRequestInfoMessageToLog("Web -> GetFarmUsers -> Complete Process",
                                    eLogActionType.DEBUG_WEB_GET_FARM_USERS_COMPLETE, lobjResponse);
                            }
                        
                        break;
                }

                // The null check comes first so IsFarmAdmin is never read on a null user. Example:
                // in manager mode a non-admin gets not-authorized, while a web-farm user receives
                // whatever the gateway returned.
                if (lobjCurrentCalltedUser == null)
                {
                    lobjServiceResponse = lobjFactory.CreateNotInSessionResponse(string.Empty);
                }
                else if ((clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.GatewayRequestsManager) && !lobjCurrentCalltedUser.IsFarmAdmin)
                {
                    lobjServiceResponse = lobjFactory.CreateNotAuthorizeResponse("you are not authorized to do this action.");
                }
                else
                {
                    // In web-farm mode, if the connection checks failed, this is a normal response
                    // wrapping a null list.
                    lobjServiceResponse = lobjFactory.CreateResponse(lobjFarmUsers);
                }
            }
            catch (Exception ex)
            {
                lstrFullLogMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetFarmUsers");
                lobjServiceResponse = lobjFactory.CreateExceptionResponse(0, lstrFullLogMessage);
            }

            return lobjServiceResponse;
        }
        #endregion



    }
}
