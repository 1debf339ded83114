/*
 * Exposes POST service operations for alarm settings, alarm data exchange, e-mail alarm history,
 * regions and a relayed file download, and each one branches on
 * clsMngStat_AppSettings.RuntimeMode. Gateway-mode branches call clsMngStat_Communicator directly.
 * Web-mode branches either go to clsGlobals.WebDBObj or forward the call to the user's connected
 * gateway through clsMngIns_GatewaysRequests_Web.Instace. Every operation catches exceptions and
 * logs them under its own method name. It then reports the failure either as a factory exception
 * response or as UnknownError in LstErrors. When the current mode has no branch, the switch does
 * nothing and the method returns its initial value.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.ServiceModel.Channels;
using DalraZo.Helpers.Logger;
using System.ServiceModel.Activation;
using DalraZo.Core;
using DalraZo.Contract;
using DalraZo.Helpers.Services;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Helpers.Validation;
using DalraZo.GatewayBL.Communicator;
using DalraZo.Contract.AlarmSystem.Enums;
using System.Data;
using DalraZo.Contract.Enums;
using DalraZo.Core.BaseClasses;

namespace DalraZo.WebSite.Services
{
	public partial class AllServices
	{
		/// <summary>
		/// Saves alarm settings for the current user. In gateway mode the save happens only for a
		/// farm admin. In web mode the settings are forwarded to the gateway together with the
		/// user's ID. With no current user, a non-admin user, or an unhandled mode,
		/// lstValidationNotifications stays null. The caller still receives a normal, non-exception
		/// response wrapping that null list.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> SaveAlarmSettings(clsAlarmSettings prmAlarmSettingsObj) {
			clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory responseFactoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
			clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> response;
			try {
				List<clsValidationNotification> lstValidationNotifications = null;
				clsHelper_ServiceSaveReponse serviceReponseObj = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
				clsFarmUser currUser = null;

				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsGateway: {
							if (clsGlobals.GatewayRequestsManagerObj.CurrUser != null) {
								currUser = clsGlobals.GatewayRequestsManagerObj.CurrUser;
								if (currUser.IsFarmAdmin) {
									lstValidationNotifications = clsMngStat_Communicator.SaveAlarmSettings(prmAlarmSettingsObj);
									// Runs only after the local save returns, so the data pushed
									// to the web side already includes the new settings.
									clsGlobals.GatewayRequestsManagerObj.SendGatewayDataToWeb();
								}
							}
							break;
						}
					case eRuntimeModes.IsWeb: {
							if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null) {
								currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
								lstValidationNotifications = clsMngIns_GatewaysRequests_Web.Instace.SaveAlarmSettings(prmAlarmSettingsObj, string.Empty, currUser.ID).lstValidationNotifications;
							}
							break;
						}
				}

				// The first argument is always 0 here; the only content is the validation list
				// produced by whichever branch ran.
				response = responseFactoryObj.CreateResponse(new clsHelper_ServiceSaveReponse(0, lstValidationNotifications));
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SaveAlarmSettings");
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}
			return response;
		}

		/// <summary>
		/// Returns the encrypted data for the requested alarm data type, and does so only in
		/// gateway mode. In web mode the freshly built result comes back with no DataStr and no
		/// errors. The info log is written before the try block, so every call is recorded even if
		/// the lookup later fails.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsAlarmSystemResponse GetData(eAlarmSystemDataTypes prmAlarmSystemDataType) {
			clsGlobals.LogManagerObj.AddInfoMessageToLog("clsAlarmSystemResponse GetData(" + prmAlarmSystemDataType.ToString() + ")");

			clsAlarmSystemResponse result = new clsAlarmSystemResponse();
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsGateway: {
							result.DataStr = clsMngStat_Communicator.GetDataEncryptedForComm(prmAlarmSystemDataType: prmAlarmSystemDataType, prmStateObj: null);

							// Both conditions must hold to enter this block. For example, a
							// GetAlarmSettings request on a gateway with the alarm system enabled
							// also fetches the encrypted IsAlarmOn value. It hands that value to
							// SetAlarmSystemNotification. result.DataStr still holds only the
							// settings data.
							if (clsMngStat_AppSettings.IsAlarmSystemEnabled) {
								if ((prmAlarmSystemDataType == eAlarmSystemDataTypes.GetAlarmSettings)) {
									string IsAlarmOnEncryptedStr = clsMngStat_Communicator.GetDataEncryptedForComm(prmAlarmSystemDataType: eAlarmSystemDataTypes.IsAlarmOn, prmStateObj: null);

									clsMngStat_Communicator.SetAlarmSystemNotification(eAlarmSystemDataTypes.IsAlarmOn, IsAlarmOnEncryptedStr);
								}
							}

							break;
						}
				}
			} catch (Exception ex) {
				clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetData");
				// The exception does not reach the caller. The response carries UnknownError, and
				// DataStr may or may not be set depending on which call failed.
				result.LstErrors.Add(eAlarmSystemErrorTypes.UnknownError);
			}
			return result;
		}

		/// <summary>
		/// Passes an encrypted payload to the communicator and returns its response object in place
		/// of the empty one. In web mode the empty result is returned unchanged.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsAlarmSystemResponse SetData(eAlarmSystemDataTypes prmAlarmSystemDataType, string prmEncDsDataStr) {
			clsAlarmSystemResponse result = new clsAlarmSystemResponse();
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsGateway: {
							result = clsMngStat_Communicator.SetData(prmAlarmSystemDataType: prmAlarmSystemDataType, prmEncDsDataStr: prmEncDsDataStr);
							break;
						}
				}
			} catch (Exception ex) {
				clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SetData");
				// If the communicator throws, the assignment never happened, so the error is added
				// to the initial empty result.
				result.LstErrors.Add(eAlarmSystemErrorTypes.UnknownError);
			}

			return result;
		}

		/// <summary>
		/// Web-only operation. In gateway mode result stays null and is wrapped in a normal
		/// response, not an exception response.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<clsAlarmSystemResponse> SendAlarmsEmail(clsAlarmSystemWebRequest prmSendAlarmsEmailRequest) {
			clsHelper_ServiceResponse<clsAlarmSystemResponse>.Factory responseFactoryObj = new clsHelper_ServiceResponse<clsAlarmSystemResponse>.Factory();
			clsHelper_ServiceResponse<clsAlarmSystemResponse> response;
			clsAlarmSystemResponse result = null;
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsWeb: {
							result = clsGlobals.WebDBObj.SendAlarmsEmail(prmSendAlarmsEmailRequest);
							break;
						}
				}
				response = responseFactoryObj.CreateResponse(result);
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.SendAlarmsEmail");
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}
			return response;
		}

		/// <summary>
		/// Web-only lookup by gateway code. Any other mode yields a normal response containing a
		/// null table.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<DataTable> GetGatewaysEmailAlarmsHistory(string prmGatewayCode) {
			clsHelper_ServiceResponse<DataTable>.Factory responseFactoryObj = new clsHelper_ServiceResponse<DataTable>.Factory();
			clsHelper_ServiceResponse<DataTable> response;
			DataTable result = null;
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsWeb: {
							result = clsGlobals.WebDBObj.GetGatewaysEmailAlarmsHistory(prmGatewayCode);
							break;
						}
				}
				response = responseFactoryObj.CreateResponse(result);
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetGatewaysEmailAlarmsHistory");
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}
			return response;
		}

		/// <summary>
		/// Web-only. Any other mode yields a normal response wrapping false, which looks the same
		/// as the database call returning false.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<bool> ClearOldGatewaysEmailAlarmsHistory(string prmGatewayCode) {
			clsHelper_ServiceResponse<bool>.Factory responseFactoryObj = new clsHelper_ServiceResponse<bool>.Factory();
			clsHelper_ServiceResponse<bool> response;
			bool result = false;
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsWeb: {
							result = clsGlobals.WebDBObj.ClearOldGatewaysEmailAlarmsHistory(prmGatewayCode);
							break;
						}
				}
				response = responseFactoryObj.CreateResponse(result);
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ClearOldGatewaysEmailAlarmsHistory");
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}
			return response;
		}

		/// <summary>
		/// Web-only. Any other mode yields a normal response wrapping a null list.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<List<clsRegion>> GetRegions() {
			clsHelper_ServiceResponse<List<clsRegion>>.Factory responseFactoryObj = new clsHelper_ServiceResponse<List<clsRegion>>.Factory();
			clsHelper_ServiceResponse<List<clsRegion>> response;
			List<clsRegion> result = null;
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsWeb: {
							result = clsGlobals.WebDBObj.GetRegions();
							break;
						}
				}
				response = responseFactoryObj.CreateResponse(result);
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.GetRegions");
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}
			return response;
		}


		/// <summary>
		/// Forwards a file download request for the current web user to that user's connected
		/// gateway and waits for the gateway's validation list. response starts as null and is only
		/// assigned inside the innermost block or the catch. If the mode is not web, there is no
		/// current user, or the gateway checks fail, the method returns null instead of a wrapped
		/// response.
		/// </summary>
		[OperationContract]
		[WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
		public clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> Collect_DownloadFile(string prmFileName) {
			clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory responseFactoryObj = new clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>.Factory();
			clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse> response = null;
			try {
				switch (clsMngStat_AppSettings.RuntimeMode) {
					case eRuntimeModes.IsWeb: {
							clsFarmUser currUser = null;
							if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null) {
								currUser = clsMngIns_GatewaysRequests_Web.Instace.CurrUser;
								// Three checks must all pass: the connected gateway object exists,
								// it reports IsConnected, and a client to call it exists. If any
								// one fails, no request is sent.
								if (!(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj == null || clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.IsConnected == false || clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient == null)) {
									// The request object carries the method name and the file name
									// as its payload. Its metadata supplies the request ID used
									// below to match the reply.
									var gatewayRequestObj = clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj.CreateNewWebRequestObj<string>("Collect_DownloadFile", prmFileName);
									clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_DownloadFile -> Before call gateway method", eLogActionType.Farm_UserGetStructre, gatewayRequestObj);

									clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayClient.Collect_DownloadFile(gatewayRequestObj);

									// Blocks until the gateway answers the request identified by
									// SpecificGatewayRequestID. The reply is typed as a list of
									// validation notifications.
									var gatewayResponseObj = clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<List<clsValidationNotification>>(clsMngIns_GatewaysRequests_Web.Instace.CurrUser_ConnectedGatewayObj, gatewayRequestObj.GatewayRequestMetadata.SpecificGatewayRequestID);

									// Because ResultsObj is held as dynamic, the
									// clsHelper_ServiceSaveReponse constructor overload is chosen
									// at run time from the object's actual type.
									dynamic lstValidationNotifications =  gatewayResponseObj.ResultsObj;
									clsMngIns_GatewaysRequests_Web.LogManagerObj.AddCommandDataMessageToLog("Web -> Collect_SaveCollect -> Complete Process", eLogActionType.Collect_SaveCollect, gatewayResponseObj);
									response = responseFactoryObj.CreateResponse(new clsHelper_ServiceSaveReponse(0, lstValidationNotifications));
								}
							}

							break;
						}
				}
			} catch (Exception ex) {
				string errorMessageStr = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.Collect_DownloadFile");
				// Exceptions from the gateway call or the wait end up here and produce an
				// exception response instead of null.
				response = responseFactoryObj.CreateExceptionResponse(0, errorMessageStr);
			}



			return response;

		}
	}



}
