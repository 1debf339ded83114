/*
 * Logs SignalR hub pipeline events (connect, reconnect, disconnect, authorization, incoming and
 * outgoing invocations, incoming errors) to the shared log manager, and leaves the real pipeline
 * decision to the base HubPipelineModule. Each override uses two independent try blocks. The first
 * reads client metadata from the request query string through getRequestMetadata and, when
 * invocation arguments exist, picks the first IGatewayRequest argument through
 * tryGetGatewayRequestObj. The second calls the base hook, so a logging failure never skips it,
 * and a failure there is logged and turned into false in the hooks that return a value. Incoming
 * invocations also stamp a creation time on the gateway request and can start a background gateway
 * reconnect.
 */
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers;
namespace DalraZo.WebAppBL.SignalR
{
    /// <summary>
    /// Each override logs first and then calls the matching base hook, so the default pipeline
    /// behaviour is kept.
    /// </summary>
    public class clsLogSignalR_ServerEvents : HubPipelineModule
    {
        protected override void OnAfterConnect(IHub hub)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                // The query string is parsed again on every event; which out values get filled
                // depends on the SignalRClientType parameter.
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                // Connection events carry no invocation arguments, so no gateway request is
                // attached to the log entry.
                IGatewayRequest currGatewayRequestObj = null;


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnAfterConnect", eLogActionType.WebSignalREvent_OnAfterConnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterConnect -> Exception", eLogActionType.Exception);
            }

            // Kept in its own try so that an exception thrown while logging cannot prevent the
            // base hook from running.
            try
            {
                base.OnAfterConnect(hub);
                
            }
            catch (Exception ex)
            {
                // Base-hook failures are logged with a different action type and message from
                // logging failures, so the two can be told apart in the log.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterConnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
            }

            #endregion
        }

        protected override void OnAfterDisconnect(IHub hub, bool stopCalled)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                IGatewayRequest currGatewayRequestObj = null;


                // stopCalled is true when the client stopped the connection explicitly and false
                // when it timed out; it is recorded in the message text.
                string eventLogMsg = string.Format("Web -> clsLogSignalR_ServerEvents -> OnAfterDisconnect, stopCalled: '{0}'", 
                    stopCalled);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog(eventLogMsg, eLogActionType.WebSignalREvent_OnAfterDisconnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterDisconnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                base.OnAfterDisconnect(hub, stopCalled);
                
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterDisconnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
            }

            #endregion
        }

        protected override void OnAfterReconnect(IHub hub)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                IGatewayRequest currGatewayRequestObj = null;


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnAfterReconnect", eLogActionType.WebSignalREvent_OnAfterReconnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterReconnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                base.OnAfterReconnect(hub);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterReconnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
            }

            #endregion
        }

        protected override bool OnBeforeAuthorizeConnect(HubDescriptor hubDescriptor, IRequest request)
        {
            #region Code

            try
            {
                // No hub instance exists yet at authorization time, so there is no connection id.
                // For a FarmGateway client this also leaves farmConnectionToken null, because
                // getRequestMetadata copies the connection id into it.
                string currentConnectionId = null;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                IGatewayRequest currGatewayRequestObj = null;


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnBeforeAuthorizeConnect", eLogActionType.WebSignalREvent_OnBeforeAuthorizeConnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);
                
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeAuthorizeConnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                // The base result decides whether the connection is authorized.
                return base.OnBeforeAuthorizeConnect(hubDescriptor, request);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeAuthorizeConnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
                // A failing base check rejects the connection by returning false.
                return false;
            }

            #endregion
        }

        protected override bool OnBeforeConnect(IHub hub)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                IGatewayRequest currGatewayRequestObj = null;


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnBeforeConnect", eLogActionType.WebSignalREvent_OnBeforeConnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeConnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                // Returning false from this hook stops the connect from going further down the
                // pipeline.
                return base.OnBeforeConnect(hub);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeConnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
                // An exception in the base hook is treated as a refusal.
                return false;
            }

            #endregion
        }

        protected override bool OnBeforeDisconnect(IHub hub, bool stopCalled)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);
                
                IGatewayRequest currGatewayRequestObj = null;


                string eventLogMsg = string.Format("Web -> clsLogSignalR_ServerEvents -> OnBeforeDisconnect, stopCalled: '{0}'",
                    stopCalled);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog(eventLogMsg, eLogActionType.WebSignalREvent_OnBeforeDisconnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);
                
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeDisconnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                // The base result decides whether the disconnect handling continues down the
                // pipeline.
                return base.OnBeforeDisconnect(hub, stopCalled);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeDisconnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
                return false;
            }

            #endregion
        }

        protected override object OnAfterIncoming(object result, IHubIncomingInvokerContext context)
        {
            #region Code

            try
            {
                string currentConnectionId = context.Hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(context.Hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);

                IGatewayRequest currGatewayRequestObj;
                // Only the first IGatewayRequest among the method arguments is logged; when none
                // is found, null is logged.
                tryGetGatewayRequestObj(context.Args, out currGatewayRequestObj);

                // Runs before the log call. Any reconnect work is started on a background task, so
                // this hook does not wait for it.
                tryReconnectGatewayIfDisconnected(currGatewayInfoObj, currSignalRClientType);


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnAfterIncoming", eLogActionType.WebSignalREvent_OnAfterIncoming, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterIncoming -> Exception", eLogActionType.Exception);
            }

            try
            {
                return base.OnAfterIncoming(result, context);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterIncoming -> Exception on base method", eLogActionType.ExceptionNoElmah);
                // If the base hook throws, the boxed value false is returned in place of the hub
                // method's result.
                return false;
            }

            #endregion
        }

        protected override void OnAfterOutgoing(IHubOutgoingInvokerContext context)
        {
            #region Code

            try
            {
                // No request is read for outgoing calls, so connection id, tokens and gateway info
                // stay null and the client type is Unknown; only the gateway request found in the
                // outgoing arguments is logged.
                string currentConnectionId = null;

                clsGatewayInfo currGatewayInfoObj = null;
                string userToken = null;
                string farmConnectionToken = null;
                eSignalRClientType currSignalRClientType = eSignalRClientType.Unknown;

                IGatewayRequest currGatewayRequestObj;
                tryGetGatewayRequestObj(context.Invocation.Args, out currGatewayRequestObj);
                
                
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnAfterOutgoing", eLogActionType.WebSignalREvent_OnAfterOutgoing, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterOutgoing -> Exception", eLogActionType.Exception);
            }

            try
            {
                base.OnAfterOutgoing(context);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnAfterOutgoing -> Exception on base method", eLogActionType.ExceptionNoElmah);
            }

            #endregion
        }

        protected override bool OnBeforeIncoming(IHubIncomingInvokerContext context)
        {
            #region Code

            try
            {
                string currentConnectionId = context.Hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(context.Hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);

                IGatewayRequest currGatewayRequestObj;
                // The timestamp is set only when it is missing, so a value already present is
                // kept. For example, a request whose CreatedTimeStamp is null gets DateTime.Now
                // (local time), and one that already has a value is left untouched.
                if (tryGetGatewayRequestObj(context.Args, out currGatewayRequestObj) && currGatewayRequestObj.GatewayRequestMetadata != null)
                {
                    if (!currGatewayRequestObj.GatewayRequestMetadata.CreatedTimeStamp.HasValue)
                        currGatewayRequestObj.GatewayRequestMetadata.CreatedTimeStamp = DateTime.Now;
                }


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnBeforeIncoming", eLogActionType.WebSignalREvent_OnBeforeIncoming, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeIncoming -> Exception", eLogActionType.Exception);
            }

            try
            {
                return base.OnBeforeIncoming(context);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeIncoming -> Exception on base method", eLogActionType.ExceptionNoElmah);
                return false;
            }

            #endregion
        }

        protected override bool OnBeforeOutgoing(IHubOutgoingInvokerContext context)
        {
            #region Code

            try
            {
                // As with OnAfterOutgoing, only the gateway request found in the arguments carries
                // information into the log entry.
                string currentConnectionId = null;

                clsGatewayInfo currGatewayInfoObj = null;
                string userToken = null;
                string farmConnectionToken = null;
                eSignalRClientType currSignalRClientType = eSignalRClientType.Unknown;

                IGatewayRequest currGatewayRequestObj;
                tryGetGatewayRequestObj(context.Invocation.Args, out currGatewayRequestObj);
                
                
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnBeforeOutgoing", eLogActionType.WebSignalREvent_OnBeforeOutgoing, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeOutgoing -> Exception", eLogActionType.Exception);
            }

            try
            {
                // Returning false from the base hook stops the outgoing invocation from going
                // further down the pipeline.
                return base.OnBeforeOutgoing(context);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeOutgoing -> Exception on base method", eLogActionType.ExceptionNoElmah);
                return false;
            }

            #endregion
        }

        protected override bool OnBeforeReconnect(IHub hub)
        {
            #region Code

            try
            {
                string currentConnectionId = hub.Context.ConnectionId;

                clsGatewayInfo currGatewayInfoObj;
                string userToken;
                string farmConnectionToken;
                eSignalRClientType currSignalRClientType;
                getRequestMetadata(hub.Context.Request, currentConnectionId, out currGatewayInfoObj, out userToken, out farmConnectionToken, out currSignalRClientType);

                IGatewayRequest currGatewayRequestObj = null;


                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullSignalRServerEventMessageToLog("Web -> clsLogSignalR_ServerEvents -> OnBeforeReconnect", eLogActionType.WebSignalREvent_OnBeforeReconnect, currSignalRClientType, currGatewayRequestObj, currGatewayInfoObj, userToken, currentConnectionId, farmConnectionToken);

            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeReconnect -> Exception", eLogActionType.Exception);
            }

            try
            {
                // The base result decides whether the reconnect continues down the pipeline.
                return base.OnBeforeReconnect(hub);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnBeforeReconnect -> Exception on base method", eLogActionType.ExceptionNoElmah);
                return false;
            }

            #endregion
        }

        protected override void OnIncomingError(Microsoft.AspNet.SignalR.Hubs.ExceptionContext exceptionContext, IHubIncomingInvokerContext invokerContext)
        {
            #region Code

            try
            {
                // If serializing the arguments fails, the exception text is logged in their place,
                // so the original error still gets recorded.
                string argsStr = "";
                try { argsStr = clsHelperMngStat_Serialization.JsonSerializeNewton(invokerContext.Args); } catch (Exception ex) { argsStr = string.Format("error on serizlize args, exception: '{0}'",ex.ToString()); }

                string requestQeuryStringStr = "";
                try
                {
                    // The userToken value is replaced with *** before serializing; the key is
                    // compared case-insensitively, and all other query pairs pass through
                    // unchanged.
                    var queryStringToLog = invokerContext.Hub.Context.Request.QueryString
                        .Select(kv => string.Equals(kv.Key, "userToken", StringComparison.OrdinalIgnoreCase) ? new KeyValuePair<string, string>(kv.Key, "***") : kv)
                        .ToList();
                    requestQeuryStringStr = clsHelperMngStat_Serialization.JsonSerializeNewton(queryStringToLog);
                }
                catch (Exception ex) { requestQeuryStringStr = string.Format("error on serizlize requestQeuryStringStr, exception: '{0}'",ex.ToString()); }
                
                IGatewayRequest gatewayReqObj = null;
                tryGetGatewayRequestObj(invokerContext.Args, out gatewayReqObj);

                string logMsg = string.Format("Web -> clsLogSignalR_ServerEvents -> OnIncomingError, Args: '{0}', QeuryString: '{1}'",
                                              argsStr, requestQeuryStringStr);
                // The hub method's own exception is logged, together with the gateway request if
                // one was found among the arguments.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exceptionContext.Error, logMsg, eLogActionType.WebSignalREvent_OnIncomingError, gatewayReqObj);

            }
            catch (Exception ex)
            {
                // Only failures of the logging code land here, not the hub error itself.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnIncomingError -> Exception", eLogActionType.Exception);
            }

            try
            {
                base.OnIncomingError(exceptionContext, invokerContext);
            }
            catch (Exception ex)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, "Web -> OnIncomingError -> Exception on base method", eLogActionType.ExceptionNoElmah);
            }

            #endregion
        }
        

        #region Private Methods

        /// <summary>
        /// All out values start as null, so every return path leaves them assigned. Convert.ToInt32
        /// turns a missing SignalRClientType parameter (null) into 0. A non-numeric value throws
        /// FormatException, which propagates to the calling hook's first catch. A number that
        /// matches no case, such as 99, falls to default and leaves everything null.
        /// </summary>
        private void getRequestMetadata(IRequest prmRequestObj, string currentConnectionId, out clsGatewayInfo getwayInfoObj, out string userToken, out string farmConnectionToken, out eSignalRClientType currSignalRClientType)
        {
            #region Code
                        
            getwayInfoObj = null;
            userToken = null;
            farmConnectionToken = null;
            currSignalRClientType = (eSignalRClientType) Convert.ToInt32(prmRequestObj.QueryString["SignalRClientType"]);

            switch (currSignalRClientType)
            {
                case eSignalRClientType.Unknown:
                    return;
                case eSignalRClientType.CmdClient:
                case eSignalRClientType.UserOnGateway:
                case eSignalRClientType.InterToUserOnGateway:
                    // User-side client types read both tokens directly from the query string, and
                    // gateway info stays null.
                    userToken = prmRequestObj.QueryString["userToken"];
                    farmConnectionToken = prmRequestObj.QueryString["farmConnectionToken"];
                    return;
                case eSignalRClientType.FarmGateway:
                    // GatewayInfo arrives as URL-encoded JSON; it is decoded first and then
                    // deserialized into clsGatewayInfo.
                    string GatewayInfoDeSerialized = System.Web.HttpUtility.UrlDecode(prmRequestObj.QueryString["GatewayInfo"]);
                    getwayInfoObj = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayInfo>(GatewayInfoDeSerialized);
                    // A farm gateway has no farm token parameter; its own connection id is used
                    // instead, which is null during OnBeforeAuthorizeConnect.
                    farmConnectionToken = currentConnectionId;
                    return;
                default:
                    return;
            }

            #endregion
        }
        
        /// <summary>
        /// Scans the arguments in order and stops at the first one that implements IGatewayRequest.
        /// It returns false with a null out value when none matches or the list is empty. A null
        /// list throws in foreach, and the calling hook's catch logs it.
        /// </summary>
        private bool tryGetGatewayRequestObj(IList<object> prmArgs, out IGatewayRequest outGatewayRequestObj)
        {
            outGatewayRequestObj = null;
            foreach (var argObj in prmArgs)
            {
                outGatewayRequestObj = argObj as IGatewayRequest;
                if (outGatewayRequestObj != null)
                    break;
            }

            return outGatewayRequestObj != null;
        }

        /// <summary>
        /// Acts only for FarmGateway clients that sent a gateway name; any other client type, null
        /// info or empty name does nothing.
        /// </summary>
        private void tryReconnectGatewayIfDisconnected(clsGatewayInfo prmGetwayInfoObj, eSignalRClientType prmSignalRClientType)
        {
            if (prmSignalRClientType == eSignalRClientType.FarmGateway
                && prmGetwayInfoObj != null
                && !string.IsNullOrEmpty(prmGetwayInfoObj.GatewayName))
            {
                clsGatewayConnections currGatewayConnectionObj;
                // The stored connection must exist, have command helpers with GatewayInfo, and be
                // marked not connected; a gateway that is already connected is left alone.
                if(clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(prmGetwayInfoObj.GatewayName, out currGatewayConnectionObj)
                   && currGatewayConnectionObj != null && currGatewayConnectionObj.CommandHelpers != null 
                   && currGatewayConnectionObj.CommandHelpers.GatewayInfo != null  
                   && !currGatewayConnectionObj.IsConnected)
                {
                    // The task is started and not awaited, so the incoming invocation continues at
                    // once and this method never sees the task's outcome.
                    Task.Factory.StartNew(() =>
                    {
                        // Uses the gateway name held by the stored connection; the info is updated
                        // first and the connected event is raised afterwards, on the same
                        // background task.
                        clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(currGatewayConnectionObj.CommandHelpers.GatewayInfo.GatewayName, false);
                        
                        clsMngIns_GatewaysRequests_Web.Instace.RaiseOnGatewayConnectedEvent(currGatewayConnectionObj.CommandHelpers, false);

                        return;
                    });
                }
            }
        }
        #endregion
    }
}
