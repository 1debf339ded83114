/*
 * Tracks which SignalR clients are connected, and for which user and gateway, by registering each
 * connection when it opens and removing it when it closes. OnConnected and OnDisconnected delegate
 * to addUserConnection and removeUserConnection, which read userToken, farmConnectionToken and
 * houseNumber from the connection's query string. In Web mode a connection is added to a static
 * per-token dictionary and to the connection sets of the user's gateway connections, and the
 * linked gateway is told about it and waited on. Gateway mode records it locally, and
 * TouchController mode only keeps an anonymous entry.
 */
using System;
using System.Collections.Concurrent;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using System.Web;
using System.Threading.Tasks;
using Velvono.Interfaces.Models;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using Newtonsoft.Json;
using Element.Common.Std;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using System.Runtime.CompilerServices;
using DalraZo.Helpers.Services;
using System.Collections.Generic;

namespace DalraZo.WebSite.Services
{
    /// <summary>
    /// Clients address this hub by the name "notificationsServices", not by the class name.
    /// </summary>
    [HubName("notificationsServices")]
    public class NotificationsServices : Hub
    {
        #region Data Members

        /// <summary>
        /// Shared by every hub instance: the outer key is a farm user token, and the inner
        /// dictionary maps SignalR connection IDs to that user's open connections, so one user can
        /// hold several tabs at once.
        /// </summary>
        public static ConcurrentDictionary<String, ConcurrentDictionary<String, clsUserConnection>> DicUserConnectionsByUserToken = new ConcurrentDictionary<String, ConcurrentDictionary<String, clsUserConnection>>();

        /// <summary>
        /// Guards the check-then-add in addUserConnection and the remove-if-empty in
        /// removeUserConnection, so an inner dictionary is not dropped while another connection of
        /// the same token is being added to it.
        /// </summary>
        private static readonly object m_objUserConnectionsLock = new object();

        #endregion

        #region Operations

        /// <summary>
        /// Errors are logged and swallowed so that base.OnConnected still runs and the SignalR
        /// connection is not aborted by a bookkeeping failure.
        /// </summary>
        public override Task OnConnected()
        {
            try
            {
                addUserConnection();
            }
            catch (Exception ex)
            {
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ConnectToGateway");
            }

            return base.OnConnected();
        }

        /// <summary>
        /// Same pattern as OnConnected: cleanup failures are logged only, and the base disconnect
        /// handling always runs.
        /// </summary>
        public override Task OnDisconnected(bool stopCalled)
        {
            try
            {
                removeUserConnection();
            }
            catch (Exception ex)
            {
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "AllServices.ConnectToGateway");
            }

            return base.OnDisconnected(stopCalled);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Registration depends on the runtime mode, and in Web mode it blocks until the linked
        /// gateway answers the AddUserConnection request.
        /// </summary>
        private void addUserConnection()
        {
            if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.TouchController)
            {
                // Without a userToken the connection is not registered anywhere, except in
                // TouchController mode.
                if (String.IsNullOrWhiteSpace(Context.QueryString["userToken"]) == false)
                {
                    // These start values never survive, because TryParse overwrites them and a
                    // failed parse replaces them with -1.
                    int nHouseNumber = 1;
                    int nRoomNumber = 1;

                    // A missing or non-numeric value, such as houseNumber=abc, ends up as -1; that
                    // value later marks the connection as not tied to a house in Gateway mode.
                    if (Int32.TryParse(Context.QueryString["houseNumber"], out nHouseNumber) == false)
                    {
                        nHouseNumber = -1;
                    }
                    if (Int32.TryParse(Context.QueryString["roomNumber"], out nRoomNumber) == false)
                    {
                        nRoomNumber = -1;
                    }

                    String sUserToken = Context.QueryString["userToken"];
                    String sFarmConnectionToken = Context.QueryString["farmConnectionToken"];

                    // The user is null when the token is not in the cache, for example after
                    // expiry. The connection is then still built, but it is skipped in the
                    // per-user dictionary and in the per-user gateway loop.
                    var objFarmUser = HttpRuntime.Cache[sUserToken] as clsFarmUser;
                    var objUserConnection = new clsUserConnection() { FarmUser = objFarmUser, SignalrConnectionId = Context.ConnectionId, ConnectedHouseNumber = nHouseNumber, ConnectedRoomNumber = nRoomNumber };

                    //1. Insert connection to general connections diction
                    if (objFarmUser != null)
                    {
                        lock (m_objUserConnectionsLock)
                        {
                            if (DicUserConnectionsByUserToken.ContainsKey(objUserConnection.FarmUser.UserToken) == false)
                            {
                                DicUserConnectionsByUserToken.TryAdd(objUserConnection.FarmUser.UserToken, new ConcurrentDictionary<string, clsUserConnection>());
                            }
                            DicUserConnectionsByUserToken[objUserConnection.FarmUser.UserToken].TryAdd(Context.ConnectionId, objUserConnection);
                        }

                        // A user flagged for removal is revived by a new connection: the flag is
                        // cleared and the cache entry removed before the user is passed to
                        // clsFarmUser.SetUserSession.
                        if (objUserConnection.FarmUser.IsMarkedForRemove == true)
                        {
                            objUserConnection.FarmUser.IsMarkedForRemove = false;
                            HttpRuntime.Cache.Remove(objUserConnection.FarmUser.UserToken);
                            clsFarmUser.SetUserSession(objUserConnection.FarmUser);
                        }
                    }

                    //2. Insert connection to Gateway connection
                    if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Web)
                    {
                        // Until all user accounts are loaded, Web mode records the connection only
                        // in the per-token dictionary and does not link it to any gateway.
                        if (clsGlobals.WebDBObj.IsLoadAllUserAccountsComplete == true)
                        {
                            if (objFarmUser != null)
                            {
                                // Adds the connection to every gateway connection that belongs to
                                // this user ID, whichever farm the client opened.
                                foreach (var objGatewayConnection in clsGlobals.WebDBObj.GetLstGatewayConnectionsByUserID(objFarmUser.ID))
                                {
                                    objGatewayConnection.CommandHelpers.DicOnlineUserConnections_All.TryAdd(Context.ConnectionId, objUserConnection);
                                }
                            }

                            if (String.IsNullOrWhiteSpace(sFarmConnectionToken) == false)
                            {
                                // The gateway connection is found by matching both tokens; when it
                                // is null, the connection is not linked to a specific gateway.
                                var objGatewayConnection = clsGlobals.GetConnectedGatewayByTokens(sUserToken, sFarmConnectionToken);

                                if (objGatewayConnection != null)
                                {
                                    objGatewayConnection.CommandHelpers.DicOnlineUserConnections_Gateway.TryAdd(Context.ConnectionId, objUserConnection);

                                    dynamic objGatewayClient = clsMngIns_GatewaysRequests_Web.Instace.GetConnectedGatewayClient(objGatewayConnection);

                                    if (objGatewayClient != null)
                                    {
                                        //Inform Gateway AddUserConnection
                                        var objGatewayReq = objGatewayConnection.CreateNewWebRequestObj<clsUserConnection>("AddUserConnection", objUserConnection, nHouseNumber, null);

                                        // The call goes through the dynamic SignalR client proxy,
                                        // and the following wait blocks this OnConnected until the
                                        // gateway replies to this request's ID.
                                        objGatewayClient.AddUserConnection(objGatewayReq);

                                        clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(objGatewayConnection, objGatewayReq.GatewayRequestMetadata.SpecificGatewayRequestID);
                                    }

                                    if (objGatewayConnection.CommandHelpers.GatewayInfo != null)
                                    {
                                        // Refreshes the gateway's info after its set of online
                                        // connections has changed.
                                        clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(objGatewayConnection.CommandHelpers.GatewayInfo.GatewayName, false);
                                    }
                                }
                            }
                        }
                    }
                    else if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway)
                    {
                        //Add connection the latest connection
                        clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_All.TryAdd(Context.ConnectionId, objUserConnection);
                        // In Gateway mode the request manager is also told, alongside the local
                        // dictionary, so both stay in step for this connection ID.
                        clsGlobals.GatewayRequestsManagerObj.AddUserConnection(objUserConnection);

                        if (nHouseNumber == -1)
                        {
                            //Handle a new signalr connection that is not related to a specific user connection
                            //This connection is used for administration actions like uploading executable program from the admin mode
                            clsRNBLAPI_Gateway.HandleFirstSignalrUserConnected();
                        }
                    }
                }
            }
            else
            {
                // Touch controllers carry no user token, so the entry holds only the connection
                // ID.
                clsRNBLAPI.CommandHelpers.DicOnlineUserConnections_All.TryAdd(Context.ConnectionId, new clsUserConnection() { SignalrConnectionId = Context.ConnectionId });
                clsRNBLAPI.HandleFirstSignalrUserConnected();
            }
        }        


        /// <summary>
        /// Remove UserConnectionFromUserToken and UserConnectionFromGatewayToken
        /// </summary>
        private void removeUserConnection()
        {
            // Mirrors addUserConnection. The query string is the one sent at connect time, so the
            // same tokens and house number locate the entries to remove.
            if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.TouchController)
            {
                String sUserToken = Context.QueryString["userToken"];
                String sFarmConnectionToken = Context.QueryString["farmConnectionToken"];

                // The room number is not needed for removal; only the house number is forwarded to
                // the gateway.
                int nHouseNumber = -1;
                if (Int32.TryParse(Context.QueryString["houseNumber"], out nHouseNumber) == false)
                {
                    nHouseNumber = -1;
                }

                ///1. Remove UserIDConnection
                lock (m_objUserConnectionsLock)
                {
                    // Both keys are checked inside the lock, so a connection that was never
                    // registered, for example because its user was not cached, is ignored.
                    if (DicUserConnectionsByUserToken.ContainsKey(sUserToken) && DicUserConnectionsByUserToken[sUserToken].ContainsKey(Context.ConnectionId))
                    {
                        clsUserConnection objUserConnection;

                        DicUserConnectionsByUserToken[sUserToken].TryRemove(Context.ConnectionId, out objUserConnection);

                        // Dropping the inner dictionary when its last connection goes keeps the
                        // outer map from growing with tokens that no longer have any connections.
                        if (DicUserConnectionsByUserToken[sUserToken].Count == 0)
                        {
                            ConcurrentDictionary<String, clsUserConnection> dicConnection;

                            DicUserConnectionsByUserToken.TryRemove(sUserToken, out dicConnection);
                        }
                    }
                }

                // Looked up again at disconnect; if the cache entry has expired since connecting,
                // the per-user gateway sets below are not cleaned.
                var objFarmUser = HttpRuntime.Cache[sUserToken] as clsFarmUser;

                ///2. Remove Gateway Connection
                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Web)
                {
                    if (clsGlobals.WebDBObj.IsLoadAllUserAccountsComplete == true)
                    {
                        //Remove to the latest connection
                        if (objFarmUser != null)
                        {
                            foreach (var objGatewayConnection in clsGlobals.WebDBObj.GetLstGatewayConnectionsByUserID(objFarmUser.ID))
                            {
                                if (objGatewayConnection.CommandHelpers.DicOnlineUserConnections_All.ContainsKey(Context.ConnectionId))
                                {
                                    clsUserConnection objUserConnection;

                                    objGatewayConnection.CommandHelpers.DicOnlineUserConnections_All.TryRemove(Context.ConnectionId, out objUserConnection);
                                }
                            }
                        }

                        if (String.IsNullOrWhiteSpace(sFarmConnectionToken) == false)
                        {
                            var objGatewayConnection = clsGlobals.GetConnectedGatewayByTokens(sUserToken, sFarmConnectionToken);

                            if (objGatewayConnection != null)
                            {
                                clsUserConnection objUserConnection;

                                // Removes the entry even when the gateway client is offline, so
                                // the gateway set does not keep a dead connection.
                                objGatewayConnection.CommandHelpers.DicOnlineUserConnections_Gateway.TryRemove(Context.ConnectionId, out objUserConnection);

                                dynamic objGatewayClient = clsMngIns_GatewaysRequests_Web.Instace.GetConnectedGatewayClient(objGatewayConnection);

                                if (objGatewayClient != null)
                                {
                                    //Inform Gateway RemoveUserConnection
                                    var objGatewayReq = objGatewayConnection.CreateNewWebRequestObj<String>("RemoveUserConnection", Context.ConnectionId, nHouseNumber, null);

                                    objGatewayClient.RemoveUserConnection(objGatewayReq);

                                    // Blocks the disconnect until the gateway acknowledges the
                                    // removal of this connection ID.
                                    clsMngIns_GatewaysRequests_Web.Instace.WaitForGatewayReponse<clsHelper_ServiceSaveReponse>(objGatewayConnection, objGatewayReq.GatewayRequestMetadata.SpecificGatewayRequestID);
                                }

                                if (objGatewayConnection.CommandHelpers.GatewayInfo != null)
                                {
                                    clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(objGatewayConnection.CommandHelpers.GatewayInfo.GatewayName, false);
                                }
                            }
                        }
                    }
                }
                else if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway)
                {
                    var objCommandHelpers = clsRNBLAPI_Gateway.CommandHelpers;

                    // Only a connection that was recorded here is reported to the request manager,
                    // so an unknown ID triggers no manager call.
                    if (objCommandHelpers.DicOnlineUserConnections_All.ContainsKey(Context.ConnectionId))
                    {
                        clsUserConnection objUserConnection;
                        objCommandHelpers.DicOnlineUserConnections_All.TryRemove(Context.ConnectionId, out objUserConnection);

                        clsGlobals.GatewayRequestsManagerObj.RemoveUserConnection(Context.ConnectionId);
                    }
                }
            }
            else
            {
                clsUserConnection objUserConnection;

                // TryRemove simply returns false for an unknown ID, so no existence check is
                // needed here.
                clsRNBLAPI.CommandHelpers.DicOnlineUserConnections_All.TryRemove(Context.ConnectionId, out objUserConnection);
            }
        }

        #endregion        
    }
}
