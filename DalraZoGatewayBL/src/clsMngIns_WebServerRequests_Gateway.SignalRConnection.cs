/*
 * Keeps a SignalR client connection from the gateway to its web server, pushes the gateway's state
 * to the hub once connected, and tracks which user connections are online. initSignalRConnection
 * resolves the server URL, tears down any previous connection through CloseSignalRConnection, then
 * builds a new one with createHubConnection and starts it, all under HubConnectionLocker. The
 * Closed and Error handlers lead back into initSignalRConnection, either through
 * signalRReconnect's fixed wait or after errors have lasted more than 60 seconds. The StateChanged
 * handler sends the connected data on a background task once the state reaches Connected. The
 * boolean flags isStartedInitSignalRConnection, isWaitingForReconnect and
 * isSendingGatwayConnectedData stop overlapping runs of their methods.
 */
namespace DalraZo.GatewayBL
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using DalraZo.Contract;
    using Microsoft.AspNet.SignalR.Client;
    using ConnectionState = Microsoft.AspNet.SignalR.Client.ConnectionState;
    using System.Net.Http;
    using System.Web;
    using Newtonsoft.Json.Linq;
    using System.Threading;
    using System.Collections.Concurrent;
    using System.Data;
    using DalraZo.Core;

    using DalraZo.Helpers;

    using Newtonsoft.Json;

    using Velvono.Interfaces;
    using DalraZo.Core.VelvonoUsers.ServiceContract;

    public partial class clsMngIns_WebServerRequests_Gateway
    {
        #region InitSignalRConnection
        /// <summary>
        /// Init SignalR Connection
        /// </summary>
        private void initSignalRConnection()
        {
            string strMessage;

            bool isInitStarted;
            // The flag is tested and set inside the lock, so when several threads call in at once
            // only one passes. Init also needs a non-blank gateway name and the IsConnectToWeb app
            // setting.
            lock (HubConnectionLocker)
            {
                isInitStarted = !string.IsNullOrWhiteSpace(this.GatewayData.GatewayData_UserSettings.GatewayName) && clsMngStat_AppSettings.IsConnectToWeb && !isStartedInitSignalRConnection;
                if (isInitStarted)
                {
                    isStartedInitSignalRConnection = true;
                }
            }

            if (isInitStarted)
            {


                try
                {

                    #region Check if we have GatewayName and do not have WebServerUrl
                    string webUrl = this.getGatewayServerUrlFromCentralWeb();

                    if (!string.IsNullOrWhiteSpace(webUrl))
                    {
                        this.GatewayData.GatewayData_RuntimeData.WebServerUrl = webUrl;

                        if (string.IsNullOrWhiteSpace(this.GatewayData.GatewayData_UserSettings.WebServerUrl) ||
                          this.GatewayData.GatewayData_UserSettings.WebServerUrl.ToLower() != webUrl.ToLower())
                        {
                            this.GatewayData.GatewayData_UserSettings.WebServerUrl = webUrl;
                            clsMngStat_GatewayDB.SaveGateway(GatewayData.GetGatewayInfo(true));
                        }
                    }
                    #endregion //Check if we have GatewayName and do not have WebServerUrl

                    // When no URL is known from either source, the else branch leads to the
                    // delayed retry in signalRReconnect instead of connecting.
                    if (!string.IsNullOrWhiteSpace(this.GatewayData.GatewayData_UserSettings.WebServerUrl))
                    {
                        clsMngStat_AppSettings.WebServerURL = this.GatewayData.GatewayData_UserSettings.WebServerUrl;

                        try
                        {

                            // Called before a new connection is made so that the old connection's
                            // handlers are detached and it is stopped. Otherwise its events would
                            // still reach this object's handlers next to the new connection's.
                            CloseSignalRConnection();


                            // When the gateway is not online or web communication is disabled,
                            // nothing more happens and HubConnection stays null after the close
                            // above.
                            if (GatewayData.GetGatewayInfo(false).GatewayInternetConnection == Contract.Enums.eGateway_InternetConnection.Online && !GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
                            {



                                // Creating the connection, registering client methods and calling
                                // Start happen under the same lock as CloseSignalRConnection, so a
                                // close cannot act on a half-set-up connection.
                                lock (HubConnectionLocker)
                                {
                                    this.HubConnection = this.createHubConnection();


                                    #region define Event handler
                                    this.defineClientMethods(this.HubConnection);

                                    #endregion

                                    var prmGatewayInfo = this.GatewayData.GetGatewayInfo(true);
                                    strMessage = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' before Init SignalR.";
                                    clsSvc_RNBL_Gateway.LogManagerObj.AddFullGatewayInfoMessageToLog(strMessage, eLogActionType.GatewayStateChangedBeforeHubStart, prmGatewayInfo, this.HubConnection.ConnectionId);

                                    // Start returns a Task that is not awaited here, so the
                                    // "after" log only means the start was issued. Failures in
                                    // connecting show up through the Error and StateChanged
                                    // handlers, not in the catch below.
                                    this.HubConnection.Start();

                                    strMessage = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' after Init SignalR.";
                                    clsSvc_RNBL_Gateway.LogManagerObj.AddFullGatewayInfoMessageToLog(strMessage, eLogActionType.GatewayStateChangedAfterHubStart, prmGatewayInfo, this.HubConnection.ConnectionId);
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            strMessage = $"Gateway '{GatewayData.GatewayData_UserSettings.GatewayName}' Exception on Init SignalR.";
                            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog_New(ex, strMessage, eLogActionType.HandleError, null, this.GatewayData, null);

                        }
                    }
                    else
                    {
                        // Waits the configured delay, then calls this method again.
                        signalRReconnect(null);
                    }

                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway.initSignalRConnection");

                }
                finally
                {
                    // Cleared in finally so that a thrown exception does not block all later init
                    // attempts.
                    isStartedInitSignalRConnection = false;
                }

            }


        }

        public void CloseSignalRConnection()
        {
            lock (this.HubConnectionLocker)
            {
                if (this.HubConnection != null)
                {

                    #region remove Event handler
                    // Removal works with fresh delegate instances because delegates compare equal
                    // by target and method. These four must match the four added in
                    // createHubConnection.
                    this.HubConnection.StateChanged -= new Action<StateChange>(this.hubConnection_StateChanged);
                    this.HubConnection.ConnectionSlow -= new Action(this.hubConnection_ConnectionSlow);
                    this.HubConnection.Closed -= new Action(this.hubConnection_Closed);
                    this.HubConnection.Error -= new Action<Exception>(this.hubConnection_Error);
                    #endregion //remove Event handler


                    try
                    {
                        // A failing Stop is only logged. The field is nulled in finally either
                        // way, so repeated calls do nothing and senders that check for null skip
                        // the dead connection.
                        this.HubConnection.Stop();
                    }
                    catch (System.Exception ex)
                    {
                        var strMessage = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' Stop SignalR Connection exception: {ex.ToString()}.";
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, strMessage, eLogActionType.SignalrConError, null);
                    }
                    finally
                    {
                        this.HubConnection = null;

                    }
                }
            }
        }
        /// <summary>
        /// Creates the hub connection.
        /// </summary>
        /// <returns></returns>
        private HubConnection createHubConnection()
        {
            Dictionary<string, string> dicHeaders = new Dictionary<string, string>();

            // The three timestamps are set to default(DateTime), which is DateTime.MinValue,
            // before the object is serialized.
            var objGatewayInfoTemp = this.GatewayData.GetGatewayInfo(true);
            objGatewayInfoTemp.ActivationDT = new DateTime();
            objGatewayInfoTemp.CreatedDT = new DateTime();
            objGatewayInfoTemp.UpdatedDT = new DateTime();

            // The JSON round trip yields a separate clsGatewayInfo, so nulling the collections and
            // zeroing the drive sizes below does not touch the object it came from. It also keeps
            // those values out of the GatewayInfo header.
            var objGatewayInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Core.clsGatewayInfo>(Newtonsoft.Json.JsonConvert.SerializeObject(objGatewayInfoTemp));
            objGatewayInfo.LstAccounts = null;
            objGatewayInfo.CommunicationServiceStatusStr = null;
            objGatewayInfo.DicHousesToScan = null;
            objGatewayInfo.DicHousesRoomsNames = null;
            objGatewayInfo.LstPushUsers = null;
            objGatewayInfo.FreeSpaceOnDriveC = 0;
            objGatewayInfo.FreeSpaceOnDriveD = 0;

            // Header values are URL-encoded so that names with spaces or non-ASCII characters, and
            // the JSON in GatewayInfo, fit in an HTTP header. The server side has to decode them.
            dicHeaders.Add("GatewayName", HttpUtility.UrlEncode(this.GatewayData.GatewayData_UserSettings.GatewayName)); //needed for handshake
            // The enum is sent as its numeric value through the short cast, not as its name.
            dicHeaders.Add("SignalRClientType", ((short)Contract.Enums.eSignalRClientType.Gateway).ToString());
            dicHeaders.Add("GatewayInfo", HttpUtility.UrlEncode(JsonConvert.SerializeObject(objGatewayInfo)));


            HubConnection hubConnection = new HubConnection(this.GatewayData.GatewayData_UserSettings.WebServerUrl, dicHeaders);
            // Every trace level goes to the gateway trace writer.
            hubConnection.TraceLevel = TraceLevels.All;
            hubConnection.TraceWriter = new clsLogSignalR_TraceListenerGatway();

            // Dates are serialized without time zone conversion, and reference loops are skipped
            // instead of making serialization throw.
            hubConnection.JsonSerializer.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified;
            hubConnection.JsonSerializer.ReferenceLoopHandling = ReferenceLoopHandling.Ignore;

            #region define Event handler
            hubConnection.StateChanged += new Action<StateChange>(this.hubConnection_StateChanged);
            hubConnection.ConnectionSlow += new Action(this.hubConnection_ConnectionSlow);
            hubConnection.Closed += new Action(this.hubConnection_Closed);
            hubConnection.Error += new Action<Exception>(this.hubConnection_Error);
            #endregion

            return hubConnection;
        }

        /// <summary>
        /// Handles the Error event of the hubConnection control.
        /// </summary>
        /// <param name="prmException">The PRM exception.</param>
        private void hubConnection_Error(Exception prmException)
        {

            //# RNDR_9415 ---  need to call to signalR reconnect
            if (LastSignalRConnectionErrorDT == DateTime.MinValue)
            {
                // Only the first error of a run sets the timestamp. The StateChanged handler puts
                // it back to MinValue on Connected, which starts a new run.
                LastSignalRConnectionErrorDT = DateTime.Now;
            }
            string strMessage = $"--- clsMngIns_WebServerRequests_Gateway.hubConnection_Error --> Exception";
            clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog_New(prmException, strMessage, eLogActionType.SignalrConError, null, this.GatewayData, null);

            if (LastSignalRConnectionErrorDT > DateTime.MinValue)
            {
                // Re-init happens only once errors have gone on for over 60 seconds. With the
                // first error at t=0, errors at t=45s only log, and an error at t=65s calls
                // initSignalRConnection.
                if (DateTime.Now.Subtract(LastSignalRConnectionErrorDT).TotalSeconds > 60)
                {
                    this.initSignalRConnection();
                }
            }

        }

        /// <summary>
        /// Handles the ConnectionSlow event of the hubConnection control.
        /// </summary>
        private void hubConnection_ConnectionSlow()
        {
            string strMessage = $"--- clsMngIns_WebServerRequests_Gateway.hubConnection_ConnectionSlow";
            // Only logs. The connection is left as it is.
            clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(strMessage, eLogActionType.SignalrConSlow, this.GatewayData, this.HubConnection.ConnectionId);
        }

        /// <summary>
        /// Handles the Closed event of the hubConnection control.
        /// </summary>
        private void hubConnection_Closed()
        {

            try
            {

                string strMessage = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' is disconnected.";
                clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(strMessage, eLogActionType.SignalrConClosed, this.GatewayData, this.HubConnection.ConnectionId);
                // signalRReconnect sleeps for the configured delay on the thread that raised
                // Closed, then starts a fresh init.
                strMessage = (this.signalRReconnect(strMessage));



            }
            catch (Exception ex)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> hubConnection_StateChanged");

            }
        }
        /// <summary>
        /// Try to open connection to SignalR
        /// </summary>
        /// <param name="msg"></param>
        /// <returns></returns>
        private string signalRReconnect(string msg)
        {
            // This check reads the internet connection from user settings, while
            // initSignalRConnection reads it from GetGatewayInfo(false).
            if (GatewayData.GatewayData_UserSettings.GatewayInternetConnection == Contract.Enums.eGateway_InternetConnection.Online && !GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
            {
                // The flag is checked again inside the try. Calls made while a wait is in progress
                // return at once with msg unchanged.
                if (!isWaitingForReconnect)
                {
                    string connectionId = string.Empty;

                    try
                    {
                        if (!isWaitingForReconnect)
                        {

                            // The old connection's id is captured first, so all three log entries
                            // of this reconnect carry the same id even after the connection is
                            // replaced.
                            if (this.HubConnection != null) { connectionId = this.HubConnection.ConnectionId; }
                            isWaitingForReconnect = true;
                            msg = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' is waiting for {clsMngStat_AppSettings.GatewayTryToReconnectAfterInSeconds} seconds before trying to reconnect.";
                            clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(msg, eLogActionType.SignalrConWaitingToReconnect, this.GatewayData, connectionId);

                            // The setting is in seconds. For example, 30 gives Sleep(30000), a 30
                            // second block of the calling thread.
                            System.Threading.Thread.Sleep(clsMngStat_AppSettings.GatewayTryToReconnectAfterInSeconds * 1000);

                            msg = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' is trying to reconnect.";
                            clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(msg, eLogActionType.SignalrConStartedReconnect, this.GatewayData, connectionId);

                            // The flag is cleared before init so that init's own no-URL path can
                            // schedule a later wait.
                            isWaitingForReconnect = false;
                            this.initSignalRConnection();
                            msg = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' after init signalR connection.";
                            clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(msg, eLogActionType.SignalrConFinishedInitReconnect, this.GatewayData, connectionId);

                        }
                    }
                    catch (Exception ex)
                    {
                        msg = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' reconnect exception";
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog_New(ex, msg, eLogActionType.SignalrConErrorOnInitReconnect, null, this.GatewayData, connectionId);
                    }
                }
            }
            // Returns the last log message written, or the caller's msg when no reconnect was
            // attempted.
            return msg;
        }

        /// <summary>
        /// Handles the StateChanged event of the HubConnection control.
        /// </summary>
        /// <param name="prmStatus">The prm status.</param>
        private void hubConnection_StateChanged(StateChange prmStatus)
        {
            try
            {
                string strMessage = $"clsMngIns_WebServerRequests_Gateway.hubConnection_StateChanged --> prmStatus: '{prmStatus.NewState}'";
                clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(strMessage, eLogActionType.SignalrConStateChanged, this.GatewayData, this.HubConnection.ConnectionId);
                // Only Connected has special handling. Other states are logged above and nothing
                // else.
                if (prmStatus.NewState == ConnectionState.Connected)
                {
                    this.LastSignalRConnectionSuccessfullDT = DateTime.Now;
                    // Resetting the error time means the next error starts a new 60 second window
                    // in hubConnection_Error.
                    this.LastSignalRConnectionErrorDT = DateTime.MinValue; //# reset

                    strMessage = $"Gateway '{this.GatewayData.GatewayData_UserSettings.GatewayName}' is connected.";
                    clsSvc_RNBL_Gateway.LogManagerObj.AddGatewayInfoMessageToLog(strMessage, eLogActionType.SignalrConConnected, this.GatewayData, this.HubConnection.ConnectionId);

                    // Each move to Connected, including reconnects, resends the gateway's houses,
                    // site controllers and info.
                    this.sendOnGatewayConnectedData();

                }
            }
            catch (Exception ex)
            {
                string strMessage =
                    $"--- clsMngIns_WebServerRequests_Gateway.hubConnection_StateChanged --> Exception --> prmStatus: '{prmStatus.NewState}'";
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog_New(ex, strMessage, eLogActionType.SignalrConStateChangedError, null, this.GatewayData, this.HubConnection.ConnectionId);
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "");
            }
        }

        #endregion InitSignalRConnection


        #region SendGatewayDataToWeb

        /// <summary>
        /// Sends the gateway data to web.
        /// </summary>
        public void SendGatewayDataToWeb()
        {
            // Public entry point that adds the online check. The connection and hub checks are
            // done inside sendOnGatewayConnectedData.
            if (GatewayData.GatewayData_UserSettings.GatewayInternetConnection == Contract.Enums.eGateway_InternetConnection.Online && !GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
            {
                sendOnGatewayConnectedData();
            }
        }

        /// <summary>
        /// sends gateway data to web
        /// </summary>
        private void sendOnGatewayConnectedData()
        {
            //do in new thread
            Task.Factory.StartNew(() =>
            {
                // Runs on a thread pool task, so the calling event handler is not held up. When a
                // send is in progress, there is no connection, it is not Connected, or the hub
                // proxy is missing, nothing is sent and nothing is queued for later.
                if (!isSendingGatwayConnectedData && HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                {
                    isSendingGatwayConnectedData = true;

                    try
                    {
                        // Each house workspace is projected to a new object with only its number,
                        // menu, rooms and controller type info.
                        var objGatewayInitData = new Core.clsMngIns_GatewayInitData()
                        {
                            LstHouseWorkSpace = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces.Select(item => new clsMngIns_HouseWorkSpace()
                            {
                                HouseNumber = item.Value.HouseNumber,
                                Menu = item.Value.Menu,
                                Rooms = item.Value.Rooms,
                                HouseControllerTypeInfo = item.Value.HouseControllerTypeInfo
                            }).ToList()
                        };


                        // Site controller data is added only when available. It is always marked
                        // as changed and stamped with the current time, so the receiver treats it
                        // as fresh.
                        if (SiteControllersInfo != null)
                        {
                            objGatewayInitData.SiteControllersInfoResponse = new clsSiteControllersInfoResponse()
                            {
                                dsData = SiteControllersInfo.dsData,
                                DicHousesStatus = SiteControllersInfo.DicHousesStatus,
                                IsDataChanged = true,
                                LastUpdateDT = DateTime.Now
                            };
                        }

                        // Same date reset and JSON round trip as the handshake header, but it uses
                        // GetGatewayInfo(false) and keeps the collections, so the full info is
                        // sent.
                        var objGatewayInfoTemp = this.GatewayData.GetGatewayInfo(false);
                        objGatewayInfoTemp.ActivationDT = new DateTime();
                        objGatewayInfoTemp.CreatedDT = new DateTime();
                        objGatewayInfoTemp.UpdatedDT = new DateTime();

                        objGatewayInitData.GatewayInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<DalraZo.Core.clsGatewayInfo>(Newtonsoft.Json.JsonConvert.SerializeObject(objGatewayInfoTemp)); ;


                        var objTask = CreateNewGatewayResponseObj<Core.clsMngIns_GatewayInitData>("SetOnGatewayConnectedReponse", objGatewayInitData);
                        clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Gateway hubConnection_StateChanged - before set response", eLogActionType.GatewayStateChangedBeforeHubResponse, objTask);
                        // The hub method name must match the one passed to
                        // CreateNewGatewayResponseObj. Invoke returns a Task that is not awaited,
                        // so server-side failures do not reach the catch.
                        this.gatewaysRequestsHub.Invoke<clsGatewayResponse<Core.clsMngIns_GatewayInitData>>("SetOnGatewayConnectedReponse", objTask);
                    }
                    catch (Exception ex)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> sendOnGatewayConnectedData");
                    }

                    // Reset after the try/catch so that an exception while building the data does
                    // not leave sending blocked for good.
                    isSendingGatwayConnectedData = false;

                }
            });

        }


        #endregion SendGatewayDataToWeb

        /// <summary>
        /// Does nothing when CommandHelpers is null.
        /// </summary>
        public void AddUserConnection(clsUserConnection prmUserConnection)
        {
            if (clsRNBLAPI_Gateway.CommandHelpers != null)
            {
                var FarmUser = prmUserConnection.FarmUser;
                if (FarmUser != null)
                {

                    // A user flagged for removal by RemoveUserConnection is un-flagged when a new
                    // connection arrives, before the session is stored again.
                    if (FarmUser.IsMarkedForRemove == true)
                    {
                        FarmUser.IsMarkedForRemove = false;
                    }
                }
                clsFarmUser.SetUserSession(FarmUser);
                // The same connection goes into both dictionaries under its SignalR connection id.
                // With an id that is already present, TryAdd keeps the existing entry and the new
                // one is dropped silently.
                clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.TryAdd(prmUserConnection.SignalrConnectionId, prmUserConnection);
                clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_All.TryAdd(prmUserConnection.SignalrConnectionId, prmUserConnection);

                refreshUnifiedDashboardSyncInterval();
            }
        }

        public void RemoveUserConnection(string prmSignalrConnectionID)
        {
            if (clsRNBLAPI_Gateway.CommandHelpers != null && clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.ContainsKey(prmSignalrConnectionID))
                {
                    // The indexer is used only after ContainsKey, so the lookup does not throw for
                    // a missing id.
                    var FarmUser = clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway[prmSignalrConnectionID].FarmUser;

                    if (FarmUser != null)
                    {
                        // The cached instance replaces the one held by the connection. The as cast
                        // gives null when the token is not cached, and then the clean-up below is
                        // skipped.
                        FarmUser = System.Web.HttpRuntime.Cache[FarmUser.UserToken] as clsFarmUser;
                    }
                    clsUserConnection objTemp;

                    // The id is removed from both dictionaries before the check below, so this
                    // connection no longer counts as one of the user's open connections.
                    clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.TryRemove(prmSignalrConnectionID, out objTemp);
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_All.ContainsKey(prmSignalrConnectionID))
                    {
                        clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_All.TryRemove(prmSignalrConnectionID, out objTemp);
                    }

                    refreshUnifiedDashboardSyncInterval();
                    //# check if not in other gateways
                    if (HttpRuntime.Cache != null && FarmUser != null)
                    {
                        // The user is evicted only when no connection left in the gateway
                        // dictionary has the same UserToken. A user with two connections stays
                        // cached after the first is removed and is evicted when the second goes.
                        if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.FarmUser != null && item.Value.FarmUser.UserToken == FarmUser.UserToken) != true)
                        {
                            // The user is flagged and removed from the cache, and the flagged user
                            // is then stored through SetUserSession.
                            FarmUser.IsMarkedForRemove = true;
                            System.Web.HttpRuntime.Cache.Remove(FarmUser.UserToken);


                            clsFarmUser.SetUserSession(FarmUser);
                        }
                    }
                }
            }
        }
    }
}
