using System;
using System.ServiceModel.Activation;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using System.ServiceModel;
using System.ServiceModel.Web;
using DalraZo.Helpers.Services;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using Velvono.Interfaces.Models;

namespace DalraZo.WebSite.Services
{
    [ServiceContract]
    [AspNetCompatibilityRequirements(RequirementsMode = AspNetCompatibilityRequirementsMode.Required)]
    public class InternalServices
    {
        #region Operationss

        /// <summary>
        /// This operation is called from the gateway program to register itself in the web server program
        /// </summary>
        /// <param name="prmGatewayInfo">A clsGatewayInfo object that specifies the configured gateway's information. </param>
        /// <param name="prmSignalrConnectionID">A string that specifies the Signalr gateway's connection ID. </param>
        /// <returns>A clsHelper_ServiceResponse object that specifies information about the web services state</returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> RegisterGatewayInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            clsHelper_ServiceResponse<bool>.Factory objServiceResultFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> objResult = null;

            bool resultObj = false;

            try
            {
                if (clsMngStat_AppSettings.IsCentralWeb)
                {
                    switch (clsMngStat_AppSettings.RuntimeMode)
                    {
                        case eRuntimeModes.TouchController:
                        case eRuntimeModes.Gateway:
                            {
                                break;
                            }
                        case eRuntimeModes.Web:
                            {
                                clsMngIns_GatewaysRequests_Web.Instace.RegisterGatewayInCentralWebServer(prmGatewayInfo, prmSignalrConnectionID);
                                resultObj = true;
                                break;
                            }
                        default:
                            break;
                    }
                }

                objResult = objServiceResultFactory.CreateResponse(resultObj);
            }
            catch(Exception ex)
            {
                String sMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.RegisterGatewayInCentralWebServer");
                objResult = objServiceResultFactory.CreateExceptionResponse(0, sMessage);
            }

            return objResult;
        }

        /// <summary>
        /// This operation is called from the gateway program to mark itself as disconnected in the central web server
        /// </summary>
        /// <param name="prmGatewayInfo">A clsGatewayInfo object that specifies the configured gateway's information. </param>
        /// <param name="prmSignalrConnectionID">A string that specifies the Signalr gateway's connection ID. </param>
        /// <returns>A clsHelper_ServiceResponse object that specifies information about the web services state</returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> SetGatewayDisconnectedInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            clsHelper_ServiceResponse<bool>.Factory objServiceResultFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> objResult = null;

            bool resultObj = false;

            try
            {
                if (clsMngStat_AppSettings.IsCentralWeb)
                {
                    switch (clsMngStat_AppSettings.RuntimeMode)
                    {
                        case eRuntimeModes.TouchController:
                        case eRuntimeModes.Gateway:
                            {
                                break;
                            }
                        case eRuntimeModes.Web:
                            {
                                clsMngIns_GatewaysRequests_Web.Instace.SetGatewayDisconnected(prmGatewayInfo, prmSignalrConnectionID);
                                resultObj = true;
                                break;
                            }
                        default:
                            break;
                    }
                }

                objResult = objServiceResultFactory.CreateResponse(resultObj);
            }
            catch (Exception ex)
            {
                String sMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.SetGatewayDisconnectedInCentralWebServer");
                objResult = objServiceResultFactory.CreateExceptionResponse(0, sMessage);
            }

            return objResult;
        }

        /// <summary>
        /// This operation is called from the gateway programs to update their central web server about the house scan state
        /// </summary>
        /// <param name="prmGatewayInfo">A clsGatewayInfo object that specifies information about the gateway name </param>
        /// <param name="prmSystemState">A eSystemStates enumeration value. The value specifies the new house scan state </param>
        /// <returns>A clsHelper_ServiceResponse object that specifies information about the web services state</returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<bool> UpdateGatewayHouseScanStatusInCentralWebServer(clsGatewayInfo prmGatewayInfo, eSystemStates prmSystemState)
        {
            clsHelper_ServiceResponse<bool>.Factory objServiceResultFactory = new clsHelper_ServiceResponse<bool>.Factory();
            clsHelper_ServiceResponse<bool> objResult = null;

            bool resultObj = false;

            try
            {
                if (clsMngStat_AppSettings.IsCentralWeb)
                {
                    switch (clsMngStat_AppSettings.RuntimeMode)
                    {
                        case eRuntimeModes.TouchController:
                        case eRuntimeModes.Gateway:
                            {
                                break;
                            }
                        case eRuntimeModes.Web:
                            {
                                clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayHouseScanStatus(prmGatewayInfo.GatewayName, prmSystemState);
                                resultObj = true;
                                break;
                            }
                        default:
                            break;
                    }
                }

                objResult = objServiceResultFactory.CreateResponse(resultObj);
            }
            catch (Exception ex)
            {
                String sMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.UpdateGatewayHouseScanStatusInCentralWebServer");
                objResult = objServiceResultFactory.CreateExceptionResponse(0, sMessage);
            }

            return objResult;
        }

        /// <summary>
        /// This operation is called from the gateway programs of the new versions to update their central web server that they have connected to a previous version farm
        /// </summary>
        /// <param name="prmGatewayInfo">A clsGatewayInfo object that specifies information about the gateway name </param>
        /// <param name="prmFarmConnection">A clsFarmConnection specifies the gateway farm connection server properties to connect. </param>
        /// <param name="prmFarmUser">A clsFarmUser specifies farm user details to log in the messages service to the previous version farm.</param>
        /// <param name="prmLanguageName">A string that specifies language to work with in the Previous version farm.</param>
        /// <returns>A clsHelper_ServiceResponse object that specifies information about the web services state</returns>
        [OperationContract]
        [WebInvoke(Method = "POST", BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        public clsHelper_ServiceResponse<clsCheckLoginResult> ConnectGatewayToPreviousVersionServer(clsGatewayInfo prmGatewayInfo, clsFarmConnection prmFarmConnection, clsFarmUser prmFarmUser, String prmLanguageName)
        {
            clsHelper_ServiceResponse<clsCheckLoginResult>.Factory objServiceResultFactory = new clsHelper_ServiceResponse<clsCheckLoginResult>.Factory();
            clsHelper_ServiceResponse<clsCheckLoginResult> objResult = null;

            clsCheckLoginResult resultObj = null;

            try
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Web:
                        {
                            resultObj = clsMngIns_GatewaysRequests_Web.Instace.ConnectGatewayToPreviousVersionServer(prmGatewayInfo, prmFarmConnection, prmFarmUser, prmLanguageName);
                            break;
                        }
                    case eRuntimeModes.Gateway:
                    case eRuntimeModes.TouchController:
                        {
                            break;
                        }
                    default:
                        break;
                }
                objResult = objServiceResultFactory.CreateResponse(resultObj);
            }
            catch (Exception ex)
            {
                String sMessage = clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "InternalServices.ConnectGatewayToPreviousVersionServer");
                objResult = objServiceResultFactory.CreateExceptionResponse(0, sMessage);
            }

            return objResult;
        }

        #endregion
    }
}
