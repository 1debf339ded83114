using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.IO;
using System.Net;

using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;

using System.Data;
using Newtonsoft.Json;
using Velvono.Interfaces.Models;
using DalraZo.Core;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.Collect;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.Services;
using DalraZo.Contract.AlarmSystem;
using DalraZo.GatewayBL.Communicator;
using DalraZo.Helpers.Validation;

namespace DalraZo.WebAppBL.GatewaysRequests
{
    /// <summary>
    /// SignalR exposes the hub to clients under the name given here, so the gateway's hub proxy
    /// must use this string; renaming the class alone does not change it. SignalR creates a new
    /// instance of the class for each connection event and each method call, which is why nothing
    /// about a gateway is kept between calls and each handler reads the query string again.
    /// </summary>
    [HubName("GatewaysRequestsHub")]
    public class clsGatewaysRequestsHub : Hub
    {
        /// <summary>
        /// Runs when a new SignalR connection is established. The steps are: parse the gateway's
        /// identity, attach this connection id to a gateway entry the manager already knows, log
        /// the websocket registration, then run the block check and registration in
        /// initGatewayConnection.
        /// </summary>
        public override Task OnConnected()
        {
            try
            {
                // A null result, from an unparsable GatewayInfo value, makes the first member
                // access below throw; the catch logs it and no registration happens for this
                // connection.
                clsGatewayInfo gatewayInfoObj = getGatewayInfoObj();
                string log_TraceIdentifier2 = string.Format("--- DalraZo.WebAppBL.GatewaysRequests.OnConnected");

                clsGatewayConnections currGatewayConnectionObj;
                // On the first connection of a gateway name the lookup fails and this step is
                // skipped; the connection id then reaches the manager through RegisterGateway in
                // initGatewayConnection. When an entry already exists, for example when the same
                // gateway opens a new connection, the new id is added to that entry before
                // registration runs.
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(gatewayInfoObj.GatewayName, out currGatewayConnectionObj))
                {
                    // Connect SignalR to current WEB activity only
                    currGatewayConnectionObj.AddSignalRConnection(Context.ConnectionId);
                }


                // Logged after the connection id is attached and before the block check, so
                // blocked gateways still leave a RegisterWebSocket record.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddGatewayInfoMessageToLog(log_TraceIdentifier2, eLogActionType.RegisterWebSocket, gatewayInfoObj);


                // register gateway
                initGatewayConnection(gatewayInfoObj);
            }

            catch (Exception ex)
            {
                // Any failure in parsing, lookup, logging or registration lands here, including
                // exceptions thrown by RegisterGateway, which initGatewayConnection does not catch
                // itself.
                string errMessage = string.Format("clsMngIns_GatewaysRequests_Web.OnConnected");
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, errMessage, eLogActionType.RegisterWebSocketException);
            }

            // base.OnConnected is returned on every path, including after a caught exception, so a
            // failed registration does not fail the SignalR connect callback.
            return base.OnConnected();
        }

        /// <summary>
        /// Runs when SignalR detects the end of a connection. stopCalled tells whether the client
        /// stopped it or it timed out; it is only passed on to the base class, so both cases take
        /// the same path here.
        /// </summary>
        public override Task OnDisconnected(bool stopCalled)
        {
            try
            {
                // The identity is parsed again from the query string of the ending connection,
                // because the hub instance that handled OnConnected no longer exists.
                clsGatewayInfo gatewayInfoObj = getGatewayInfoObj();
                // The manager receives both the parsed info and the id of the connection that
                // ended. This call runs before the central-server notice, so local state is
                // updated even if the POST below stalls or fails.
                clsMngIns_GatewaysRequests_Web.Instace.SetGatewayDisconnected(gatewayInfoObj, Context.ConnectionId);


                // setGatewayDisconnectedInCentralWebServer
                if (!clsMngStat_AppSettings.IsCentralWeb && !gatewayInfoObj.IsConnectedToLastVersionWebServer)
                {
                    // Uses the same condition that initGatewayConnection checks before registering
                    // with the central server: only non-central servers, and only gateways whose
                    // info says they are not connected to the latest-version server. The call is
                    // synchronous, so OnDisconnected waits for the central server's response.
                    setGatewayDisconnectedInCentralWebServer(gatewayInfoObj, Context.ConnectionId); 
                }
            }

            catch (Exception ex)
            {
                string errMessage = string.Format("clsMngIns_GatewaysRequests_Web.OnDisconnected - Exception");
                // Failures in parsing or in the local disconnect handling are logged here; the
                // central-server call logs its own failures and does not reach this catch.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, errMessage, eLogActionType.UnRegisterGateway);
            }

            return base.OnDisconnected(stopCalled);
        }

        /// <summary>
        /// Reconnection of an existing connection id runs no lookup, registration or central-server
        /// call; only the base hub handles it.
        /// </summary>
        public override Task OnReconnected()
        {
            return base.OnReconnected();
        }

        /// <summary>
        /// Builds the gateway identity for the current call from the connection query string. A
        /// GatewayInfo value carrying a JSON object takes precedence; otherwise the object is
        /// assembled from the separate GatewayName, GatewayAliasName, GatewayToken, GatewayVersion
        /// and GatewayType values. The result is null if the JSON parse fails or yields null, and a
        /// partly filled object if a later step throws.
        /// </summary>
        clsGatewayInfo getGatewayInfoObj()
        {
            clsGatewayInfo gatewayInfo = null;

            try
            {
                // IsNullOrEmpty treats an absent key and an empty value alike, so a GatewayInfo
                // key with no value also falls through to the field-by-field branch.
                if (!string.IsNullOrEmpty(Context.QueryString["GatewayInfo"]))
                {
                    // A value that is not valid JSON for this type throws and is logged below,
                    // leaving the result null. The literal JSON null deserializes to null, and the
                    // next statement then throws into the same catch.
                    gatewayInfo = JsonConvert.DeserializeObject<clsGatewayInfo>(Context.QueryString["GatewayInfo"]);
                    // WebDBInstanceObj is assigned after parsing and overwrites whatever the JSON
                    // held, so objects from both branches are tied to the manager's current
                    // WebDBObj.
                    gatewayInfo.WebDBInstanceObj = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj; // notice !!!!!! critical
                }
                else
                {
                    // Absent query keys come back as null, so a connection that sends only
                    // GatewayName still gets an object, with null alias, token and version.
                    gatewayInfo = new clsGatewayInfo
                    {
                        GatewayName = Context.QueryString["GatewayName"],
                        GatewayAliasName = Context.QueryString["GatewayAliasName"],
                        GatewayToken = Context.QueryString["GatewayToken"],
                        GatewayVersion = Context.QueryString["GatewayVersion"],
                        WebDBInstanceObj = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj,
                    };

                    // gateway type
                    if (Enum.IsDefined(typeof(eHouseType), Context.QueryString["GatewayType"]))
                    {
                        // Enum.IsDefined with a string compares it against the enum's member
                        // names, case-sensitively, so only an exact member name reaches Parse; a
                        // numeric string does not match. If GatewayType is absent, IsDefined
                        // throws ArgumentNullException, the catch logs it, and the object built
                        // above is returned with GatewayType left at its default value.
                        gatewayInfo.GatewayType = (eHouseType)Enum.Parse(typeof(eHouseType), Context.QueryString["GatewayType"]);
                    }
                    else
                    {
                        // Any value that is not a defined member name falls back to Family; for
                        // example, both "xyz" and "family" in lower case end up here.
                        gatewayInfo.GatewayType = eHouseType.Family;
                    }
                }
            }

            catch (Exception ex)
            {
                string errMessage = string.Format("clsMngIns_GatewaysRequests_Web.OnConnected");
                // Errors are logged under the InitGateway action type and swallowed. The caller
                // gets null or the partly built object, not the exception.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, errMessage, eLogActionType.InitGateway);
            }

            // Callers must handle null. OnConnected and OnDisconnected dereference the result
            // inside their own try blocks, and SetSystemStateReponse checks it before its
            // central-server call.
            return gatewayInfo;
        }

        /// <summary>
        /// Calls the client-side RejectGatewayConnection handler on the current connection only,
        /// passing the disconnect reason, and then logs the reason. Nothing in this method closes
        /// the connection on the server side.
        /// </summary>
        void RejectGatewayConnection(eGatewayDissconnectReason prmDissconnectReason)
        {
            // The hub context comes from GlobalHost rather than this hub's Clients property, while
            // the target id still comes from the current call's Context.
            IHubContext context = GlobalHost.ConnectionManager.GetHubContext<clsGatewaysRequestsHub>();
            // Clients.Client returns a dynamic proxy, so the method name is resolved at run time
            // and sent to the gateway by name. The gateway must register a handler called
            // RejectGatewayConnection, and a misspelled name is not caught at compile time. The
            // enum reason is serialized as the single argument.
            context.Clients.Client(Context.ConnectionId).RejectGatewayConnection(prmDissconnectReason);

            
            // The log entry carries only the reason, not the gateway name or connection id.
            clsMngIns_GatewaysRequests_Web.LogManagerObj.AddInfoMessageToLog(string.Format("Gateway connection is rejected for reason {0}.",
                                                                                            prmDissconnectReason));
        }

        /// <summary>
        /// Completes a new connection. Unless the gateway's name and alias match a blocked-farm
        /// row, it registers the connection with the manager, raises the connected event, sends the
        /// registration to the central server when required, and starts a background refresh of the
        /// gateway info. A blocked gateway gets a log line and nothing else.
        /// </summary>
        void initGatewayConnection(clsGatewayInfo prmGatewayInfoObj)
        {
            // check if gateway connection is blocked
            bool isBlocked = false;
            DataTable lsBlockedFarms;
            try
            {
                // Any row returned for the name and alias pair counts as a block; a null table or
                // zero rows leaves the gateway unblocked.
                lsBlockedFarms = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.GetBlockedFarms(prmGatewayInfoObj.GatewayName, prmGatewayInfoObj.GatewayAliasName);
                if (lsBlockedFarms != null && lsBlockedFarms.Rows.Count > 0)
                {
                    isBlocked = true;
                }
            }
            catch (Exception ex)
            {
                // If the block lookup throws, isBlocked stays false, so the gateway goes on to
                // register as if it were not blocked.
                string errMessage = string.Format("clsMngIns_GatewaysRequests_Web.initGatewayConnection -> " + 
                                                  "clsMngIns_GatewaysRequests_Web_WebAppBL.WebDBObj.GetBlockedFarms GatewayName: '{0}', GatewayAliasName: '{1}'",
                                                    prmGatewayInfoObj.GatewayName, prmGatewayInfoObj.GatewayAliasName);

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, errMessage);
            }

            if (!isBlocked)
            {
                // Logged only for gateways that pass the block check; the blocked branch writes
                // its own line.
                string MessageLogString = string.Format("--- DalraZo.WebAppBL.GatewaysRequests.initGatewayConnection GatewayName: '{0}'", 
                                                         prmGatewayInfoObj.GatewayName);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddInfoMessageToLog(MessageLogString);

                // register gateway info
                string currClientID = Context.ConnectionId;
                // RegisterGateway receives the parsed info and this connection id and returns the
                // gateway's connection object, or null. With null, only the event below is
                // skipped; the central registration and the background refresh still run.
                clsGatewayConnections prmGetGatewaysConnections = clsMngIns_GatewaysRequests_Web.Instace.RegisterGateway(prmGatewayInfoObj, currClientID);
                if (prmGetGatewaysConnections != null)
                {
                    // The false flag marks this as the connect-time event.
                    // SetOnGatewayConnectedReponse raises the same event with true once the
                    // gateway's init data has been stored.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnGatewayConnectedEvent(prmGetGatewaysConnections.CommandHelpers, false);
                }

                // register gateway info in last version web server - if web server is not the last one version
                if (!clsMngStat_AppSettings.IsCentralWeb && !prmGatewayInfoObj.IsConnectedToLastVersionWebServer)
                {
                    // Runs synchronously inside OnConnected, so a slow central server delays the
                    // end of the connect callback. Its own failures are logged inside the method
                    // and do not stop the steps after it.
                    registerGatewayInCentralWebServer(prmGatewayInfoObj, currClientID);
                }


                // The info refresh runs on a thread-pool task that nothing waits for, so
                // initGatewayConnection and OnConnected return before it finishes, and an
                // exception inside it is not seen by the catch blocks here. The lambda uses only
                // the captured gateway info, not the hub's Context.
                Task.Factory.StartNew(() =>
                {
                    // The false argument is used only here at connect time;
                    // SetOnGatewayConnectedReponse and SetSystemStateReponse pass true.
                    clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(prmGatewayInfoObj.GatewayName, false);
                });
            }
            else
            {
                // A blocked gateway is only logged: it is not registered, no connected event is
                // raised and no central-server call is made.
                string MessageLogString = string.Format("--- DalraZo.WebAppBL.GatewaysRequests.initGatewayConnection GatewayName: '{0}' is blocked.",
                                                prmGatewayInfoObj.GatewayName);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddInfoMessageToLog(MessageLogString);
            }
        }

        /// <summary>
        /// Posts this gateway's info and SignalR connection id as JSON to the
        /// RegisterGatewayInCentralWebServer service on the latest-version web server for the
        /// gateway's region. The call blocks until the response arrives or HttpWebRequest's timeout
        /// expires, 100 seconds by default. A transport error, a non-success status, an unparsable
        /// body or a false result is caught and logged, so the caller cannot tell success from
        /// failure.
        /// </summary>
        void registerGatewayInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            // A gateway with a blank RegionUrl is skipped without any log entry.
            if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))
            {
                // The service path is appended to a base address that the settings class chooses
                // from the region URL; the resulting url also appears in the log messages below.
                string url = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(prmGatewayInfo.RegionUrl, "Services/InternalServices.svc/RegisterGatewayInCentralWebServer");
                
                try
                {
                    // Create and add paramters to post to command
                    var request = (HttpWebRequest)WebRequest.Create(url);
                    request.ContentType = "text/json";
                    // The method is set before GetRequestStream is called, because HttpWebRequest
                    // only gives a request stream for a method that carries a body.
                    request.Method = "POST";

                    // The two dictionary keys become the top-level JSON property names, so the
                    // body looks like {"prmGatewayInfo":{...},"prmSignalrConnectionID":"..."};
                    // renaming a key changes what the receiving service gets.
                    Dictionary<string, object> postParms = new Dictionary<string, object>();
                    postParms.Add("prmGatewayInfo", prmGatewayInfo);
                    postParms.Add("prmSignalrConnectionID", prmSignalrConnectionID);

                    // Disposing the writer at the end of this block closes the request stream
                    // before GetResponse is called, which HttpWebRequest requires before it will
                    // complete the request.
                    using (var streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        // The JSON text is built in full before writing, so a serialization
                        // failure happens before any body bytes are written and is logged by the
                        // catch.
                        string json = JsonConvert.SerializeObject(postParms);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    // Read data returned from server
                    using (var streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {
                        
                        // The body is read whole and parsed into a service response wrapping a
                        // bool. A body of JSON null gives a null object, and the member access
                        // below then throws into the catch.
                        clsHelper_ServiceResponse<bool> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<bool>>(streamReader.ReadToEnd());

                        // A false result is turned into an exception so that the same catch that
                        // handles transport errors logs it.
                        if (!responseObj.reponseObj)
                        {
                            throw new Exception(String.Format("registerGatewayInCentralWebServer failed in central server url {0}", url));
                        } // if (!responseObj.reponseObj)
                    } // using (var streamReader 
                } // try

                catch (Exception ex)
                {
                    // The url is included in the message, so the log shows which regional endpoint
                    // failed; the exception is not rethrown.
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, String.Format("clsGatewaysRequestsHub.registerGatewayInCentralWebServer in central server url {0}", url)); 
                } // catch (Exception ex) 
            } // if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))

        } // registerGatewayInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)

        /// <summary>
        /// Same request pattern as registerGatewayInCentralWebServer, sent to the
        /// SetGatewayDisconnectedInCentralWebServer service with the info parsed at disconnect and
        /// the id of the connection that ended.
        /// </summary>
        void setGatewayDisconnectedInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
            if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))
            {
                // Only the service path differs from the registration call; the base address comes
                // from the same region lookup.
                string url = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(prmGatewayInfo.RegionUrl, "Services/InternalServices.svc/SetGatewayDisconnectedInCentralWebServer");
                
                try
                {
                    // Create and add paramters to post to command
                    var request = (HttpWebRequest)WebRequest.Create(url);
                    request.ContentType = "text/json";
                    request.Method = "POST";

                    // The body has the same shape as the registration call:
                    // {"prmGatewayInfo":{...},"prmSignalrConnectionID":"..."}.
                    Dictionary<string, object> postParms = new Dictionary<string, object>();
                    postParms.Add("prmGatewayInfo", prmGatewayInfo);
                    postParms.Add("prmSignalrConnectionID", prmSignalrConnectionID);

                    // As in the registration call, the request stream is closed at the end of the
                    // block, before the response is requested.
                    using (var streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(postParms);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    // Read data returned from server
                    using (var streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {

                        // A JSON null body yields null, and the check below then throws into the
                        // catch.
                        clsHelper_ServiceResponse<bool> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<bool>>(streamReader.ReadToEnd());

                        // A false answer from the central server is raised as an exception and
                        // logged below, the same way as a transport error.
                        if (!responseObj.reponseObj)
                        {
                            throw new Exception(String.Format("setGatewayDisconnectedInCentralWebServer failed in central server url {0}", url));
                        } // if (!responseObj.reponseObj)
                    } // using (var streamReader 
                } // try

                catch (Exception ex)
                {
                    // Logged only; OnDisconnected goes on to its base call whatever happens here.
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, String.Format("clsGatewaysRequestsHub.setGatewayDisconnectedInCentralWebServer in central server url {0}", url)); 
                } // catch (Exception ex) 
            } // if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))

        } // setGatewayDisconnectedInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)

        /// <summary>
        /// Posts the gateway info and a scan system state to the
        /// UpdateGatewayHouseScanStatusInCentralWebServer service. It is called only from
        /// SetSystemStateReponse, for the two failure states and the ended state, on servers that
        /// are not the central web.
        /// </summary>
        void updateGatewayHouseScanStatusInCentralWebServer(clsGatewayInfo prmGatewayInfo, eSystemStates prmSystemState)
        {
            // With a blank RegionUrl, nothing is sent and nothing is logged.
            if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))
            {
                // Same base address lookup as the other central calls, with the scan status
                // service path.
                string url = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(prmGatewayInfo.RegionUrl, "Services/InternalServices.svc/UpdateGatewayHouseScanStatusInCentralWebServer");
                
                try
                {
                    // Create and add paramters to post to command
                    var request = (HttpWebRequest)WebRequest.Create(url);
                    request.ContentType = "text/json";
                    request.Method = "POST";

                    // Here the second key carries the system state instead of a connection id,
                    // giving a body of the form {"prmGatewayInfo":{...},"prmSystemState":...}.
                    Dictionary<string, object> postParms = new Dictionary<string, object>();
                    postParms.Add("prmGatewayInfo", prmGatewayInfo);
                    postParms.Add("prmSystemState", prmSystemState);

                    // The request stream is closed before GetResponse, as in the other two central
                    // calls.
                    using (var streamWriter = new StreamWriter(request.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(postParms);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    // Read data returned from server
                    using (var streamReader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
                    {

                        // Same bool response wrapper as the other central calls; a JSON null body
                        // throws at the check below.
                        clsHelper_ServiceResponse<bool> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<bool>>(streamReader.ReadToEnd());

                        // A false result is thrown and logged below; SetSystemStateReponse is not
                        // told about it.
                        if (!responseObj.reponseObj)
                        {
                            throw new Exception(String.Format("setGatewayDisconnectedInCentralWebServer failed in central server url {0}", url));
                        } // if (!responseObj.reponseObj)
                    } // using (var streamReader 
                } // try

                catch (Exception ex)
                {
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(ex, String.Format("clsGatewaysRequestsHub.setGatewayDisconnectedInCentralWebServer in central server url {0}", url)); 
                } // catch (Exception ex) 
            } // if (!string.IsNullOrWhiteSpace(prmGatewayInfo.RegionUrl))

        } // updateGatewayHouseScanStatusInCentralWebServer(clsGatewayInfo prmGatewayInfo, eSystemStates prmSystemState)

        #region Gateway -> SignalR server -> Web -> SignalR server (Get/Set)

        /// <summary>
        /// Handles a menu change pushed by the gateway: it stores the new layout dictionary for the
        /// house and raises the menu change event with house, room and menu. The gateway invokes
        /// the public methods of this hub by name, so renaming any of them breaks the gateway's
        /// calls.
        /// </summary>
        public void SetOnMenuChangeReponse(clsGatewayResponse<clsMenuChangeReponse> prmResponseObj)
        {
            try
            {
                // The whole envelope is logged before any processing, so a payload that fails
                // later still leaves a start record without a matching end record.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnMenuChangeReponse -> Start", eLogActionType.SetOnMenuChangeReponse, prmResponseObj);

                // Only the plain GatewayName query value is read here, not the GatewayInfo JSON. A
                // gateway that connected with the JSON form alone has no such value, so the update
                // below is skipped for it.
                string GatewayName = Context.QueryString["GatewayName"];
                clsGatewayConnections currGatewayConnectionObj;

                if ((!string.IsNullOrEmpty(GatewayName)) &&
                    (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj)))
                {
                    // ResultsObj is dereferenced with no null check, so a null payload throws into
                    // the catch. A house number not seen before gets a new workspace holding only
                    // its number, so the next statement finds an entry.
                    if (!currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmResponseObj.ResultsObj.HouseNumber))
                    {
                        currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[prmResponseObj.ResultsObj.HouseNumber] = new clsMngIns_HouseWorkSpace
                        {
                            HouseNumber = prmResponseObj.ResultsObj.HouseNumber
                        };
                    }

                    // The layout dictionary is rebuilt from the received menu and replaces the
                    // previous one for the whole house; the rest of the workspace object is kept.
                    currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[prmResponseObj.ResultsObj.HouseNumber].DicMenuItemsForLayout = 
                        clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(prmResponseObj.ResultsObj.Menu);


                    // The event is raised after the cache is updated, so handlers reading
                    // DicHouseWorkSpaces see the new layout.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnMenuChangeEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                  prmResponseObj.ResultsObj.RoomNumber,
                                                                                  prmResponseObj.ResultsObj.Menu,
                                                                                  currGatewayConnectionObj.CommandHelpers);
                }

                // The end entry is written whether or not the gateway was found, so a start/end
                // pair alone does not show that the menu was stored.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnMenuChangeReponse -> End", eLogActionType.SetOnMenuChangeReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetOnMenuChangeReponse");
            }
        } // public void SetOnMenuChangeReponse(clsGatewayResponse<clsMenuChangeReponse> prmResponseObj)

        /// <summary>
        /// Stores the init data a gateway sends after connecting: its gateway info, one workspace
        /// per house with its menu layout, and its site controller info, then refreshes the stored
        /// gateway info. Nothing is stored if the gateway name is empty, the connection is unknown,
        /// or the envelope or its ResultsObj is null. Each part of ResultsObj is applied only when
        /// present, so a null part leaves the cached value unchanged.
        /// </summary>
        public void SetOnGatewayConnectedReponse(clsGatewayResponse<clsMngIns_GatewayInitData> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnGatewayConnectedReponse -> Start", eLogActionType.SetOnGatewayConnectedReponse, prmResponseObj);

                String gatewayName = Context.QueryString["GatewayName"];

                if (!string.IsNullOrEmpty(gatewayName))
                {
                    clsGatewayConnections currGatewayConnectionObj;
                    // Both the envelope and its ResultsObj are checked before use, so a null
                    // payload is skipped, and the end log entry is still written.
                    if ((clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(gatewayName, out currGatewayConnectionObj)) && 
                        (prmResponseObj != null) && (prmResponseObj.ResultsObj != null))
                    {
                        if (prmResponseObj.ResultsObj.GatewayInfo != null)
                        {
                            // The gateway info from the response replaces the cached one before
                            // the background task starts, so the task and the house-scan flag
                            // below work on the new object.
                            currGatewayConnectionObj.CommandHelpers.GatewayInfo = prmResponseObj.ResultsObj.GatewayInfo;

                            // raise DB event - new gateway is registered
                            Task.Factory.StartNew(() =>
                            {
                                // Inside the task, the refresh finishes before the connected event
                                // is raised. The task is not awaited and may run before or after
                                // the workspace loop below. It captures the local gatewayName and
                                // the connection object, not the hub's Context.
                                clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(gatewayName, true);
                                // Raised with true, marking it as the init-data event rather than
                                // the connect-time event that initGatewayConnection raises with
                                // false.
                                clsMngIns_GatewaysRequests_Web.Instace.RaiseOnGatewayConnectedEvent(currGatewayConnectionObj.CommandHelpers, true);
                            });
                        }

                        // A null list leaves all cached workspaces and the house-scan flag
                        // untouched. An empty list also leaves the flag as it was, because this
                        // method only ever sets it to true.
                        if (prmResponseObj.ResultsObj.LstHouseWorkSpace != null)
                        {
                            foreach (clsMngIns_HouseWorkSpace currHouseWorkSpaceObj in prmResponseObj.ResultsObj.LstHouseWorkSpace)
                            {
                                // The placeholder created here is replaced by the next statement,
                                // so the received workspace wins. An existing entry for the house
                                // is discarded rather than merged, and when the list holds
                                // duplicate house numbers the last one is kept.
                                if (!currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces.ContainsKey(currHouseWorkSpaceObj.HouseNumber))
                                {
                                    currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[currHouseWorkSpaceObj.HouseNumber] = new clsMngIns_HouseWorkSpace
                                    {
                                        HouseNumber = currHouseWorkSpaceObj.HouseNumber,
                                    };
                                }

                                currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[currHouseWorkSpaceObj.HouseNumber] = currHouseWorkSpaceObj;
                                // The layout dictionary is built from the received workspace's
                                // menu after the workspace is stored, so any layout value carried
                                // in the payload is overwritten.
                                currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[currHouseWorkSpaceObj.HouseNumber].DicMenuItemsForLayout = 
                                                                                                clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(currHouseWorkSpaceObj.Menu);
                            } // loop for each currHouseWorkSpaceObj in prmResponseObj.ResultsObj.LstHouseWorkSpace

                            // update HSS
                            if ((prmResponseObj.ResultsObj.LstHouseWorkSpace.Count > 0) && (currGatewayConnectionObj.CommandHelpers.GatewayInfo != null))
                            {
                                // Set only when at least one workspace arrived and gateway info is
                                // cached, either from this response or from an earlier one. For
                                // example, a list of two houses with no gateway info ever stored
                                // leaves nothing to set.
                                currGatewayConnectionObj.CommandHelpers.GatewayInfo.IsHouseScanActivated = true;
                            }
                        } // if (prmResponseObj.ResultsObj.LstHouseWorkSpace != null)

                        // update SiteControllersInfo
                        if (prmResponseObj.ResultsObj.SiteControllersInfoResponse != null)
                        {
                            // The site controller info object is replaced whole; a null value in
                            // the response keeps the previous one.
                            currGatewayConnectionObj.SiteControllersInfo = prmResponseObj.ResultsObj.SiteControllersInfoResponse;
                        }

                        // This refresh runs synchronously on every accepted response, in addition
                        // to the background one started above when gateway info was present, so
                        // one response can refresh the same gateway twice.
                        clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(gatewayName, true);
                    }
                } // if (!string.IsNullOrEmpty(gatewayName))

                // Written even when nothing was stored, for example when the gateway name was
                // empty.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnGatewayConnectedReponse -> End", eLogActionType.SetOnGatewayConnectedReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetOnGatewayConnectedReponse");
            }
        } // public void SetOnGatewayConnectedReponse(clsGatewayResponse<clsMngIns_GatewayInitData> prmResponseObj)

        /// <summary>
        /// Applies a unified dashboard update to the cached site controller info and raises the
        /// unified dashboard event with the payload, the gateway's command helpers and the whole
        /// envelope. A payload marked IsDataChanged replaces the cached object; otherwise only its
        /// LastUpdateDT is copied.
        /// </summary>
        public void SetOnUnifiedDashboardDataChangedReponse(clsGatewayResponse<clsSiteControllersInfoResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnUnifiedDashboardDataChangedReponse -> Start", eLogActionType.SetOnUnifiedDashboardDataChangedReponse, prmResponseObj);

                string GatewayName = Context.QueryString["GatewayName"];
                clsGatewayConnections currGatewayConnectionObj;

                if ((!string.IsNullOrEmpty(GatewayName)) &&
                    (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj)))
                {
                    // check if null
                    if (currGatewayConnectionObj.SiteControllersInfo == null)
                    {
                        // An empty object is created first so that the timestamp-only branch below
                        // has an object to write to. For example, a first message with
                        // IsDataChanged false leaves an empty info object holding just that
                        // timestamp.
                        currGatewayConnectionObj.SiteControllersInfo = new clsSiteControllersInfoResponse();
                    }

                    // update info
                    if ((prmResponseObj != null) && 
                        (prmResponseObj.ResultsObj != null))
                    {
                        if (prmResponseObj.ResultsObj.IsDataChanged)
                        {
                            // The cached object becomes the received payload itself, so later
                            // timestamp-only updates write into that same object.
                            currGatewayConnectionObj.SiteControllersInfo = prmResponseObj.ResultsObj;
                        }
                        else
                        {
                            currGatewayConnectionObj.SiteControllersInfo.LastUpdateDT = prmResponseObj.ResultsObj.LastUpdateDT;
                        }
                    }

                    // This log call reads prmResponseObj.ResultsObj without checking
                    // prmResponseObj. A null envelope, which the update above skipped, therefore
                    // throws here into the catch and no event is raised. A null ResultsObj is
                    // logged with a null date.
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog(
                        string.Format("ComBox Date: '{0}' -> SetOnUnifiedDashboardDataChangedReponse in web side",
                        (prmResponseObj.ResultsObj != null) ? (object)prmResponseObj.ResultsObj.LastUpdateDT : null), eLogActionType.SetOnUnifiedDashboardDataChangedReponse_InWebSide, prmResponseObj);

                    // The event receives ResultsObj even when it is null, together with the
                    // envelope, after the cache has been updated.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnUnifiedDashboardDataChanged(prmResponseObj.ResultsObj,
                                                                                              currGatewayConnectionObj.CommandHelpers, 
                                                                                              prmResponseObj);
                }

                // Reached only when the log and event calls above did not throw.
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnUnifiedDashboardDataChangedReponse -> End", eLogActionType.SetOnUnifiedDashboardDataChangedReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetOnUnifiedDashboardDataChangedReponse");
            }
        } // public void SetOnUnifiedDashboardDataChangedReponse(clsGatewayResponse<clsSiteControllersInfoResponse> prmResponseObj)

        /// <summary>
        /// Merges a house dashboard update into the cached site controller info through its Update
        /// method, instead of replacing the object as the unified handler does, then raises the
        /// house dashboard event.
        /// </summary>
        public void SetOnHouseDashboardDataChangedReponse(clsGatewayResponse<clsSiteControllersInfoResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnHouseDashboardDataChangedReponse -> Start", eLogActionType.SetOnHouseDashboardDataChangedReponse, prmResponseObj);

                string GatewayName = Context.QueryString["GatewayName"];
                clsGatewayConnections currGatewayConnectionObj;

                if ((!string.IsNullOrEmpty(GatewayName)) &&
                    (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj)))
                {
                    // check if null
                    if (currGatewayConnectionObj.SiteControllersInfo == null)
                    {
                        // Creates an empty info object when none is cached, so that Update below
                        // has a target.
                        currGatewayConnectionObj.SiteControllersInfo = new clsSiteControllersInfoResponse();
                    }

                    // update info
                    if ((prmResponseObj != null) && 
                        (prmResponseObj.ResultsObj != null))
                    {
                        // Update receives the payload only when both the envelope and ResultsObj
                        // are present.
                        currGatewayConnectionObj.SiteControllersInfo.Update(prmResponseObj.ResultsObj);
                    }

                    // As in the unified handler, a null envelope gets past the update guard but
                    // throws at this log call, and the event below is not raised.
                    clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog(
                        string.Format("ComBox Date: '{0}' -> SetOnHouseDashboardDataChangedReponse in web side",
                        (prmResponseObj.ResultsObj != null) ? (object)prmResponseObj.ResultsObj.LastUpdateDT : null), eLogActionType.SetOnHouseDashboardDataChangedReponse_InWebSide, prmResponseObj);

                    // Raised after the merge, with the payload, the gateway's command helpers and
                    // the envelope.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnHouseDashboardDataChanged(prmResponseObj.ResultsObj,
                                                                                            currGatewayConnectionObj.CommandHelpers, 
                                                                                            prmResponseObj);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnHouseDashboardDataChangedReponse -> End", eLogActionType.SetOnHouseDashboardDataChangedReponse_End, prmResponseObj);    
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetOnHouseDashboardDataChangedReponse");
            }
        } // public void SetOnHouseDashboardDataChangedReponse(clsGatewayResponse<clsSiteControllersInfoResponse> prmResponseObj)

        /// <summary>
        /// Forwards a controller status change to the manager's event with the house and room
        /// numbers from the payload; nothing is cached here.
        /// </summary>
        public void SetControllerStatusChangedReponse(clsGatewayResponse<clsControllerStatusResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetControllerStatusChangedReponse -> Start", eLogActionType.SetControllerStatusChangedReponse, prmResponseObj);

                string GatewayName = Context.QueryString["GatewayName"];
                clsGatewayConnections currGatewayConnectionObj;

                // ResultsObj is checked but the envelope itself is not, so a null envelope throws
                // into the catch at this condition once the name and connection checks have
                // passed.
                if ((!string.IsNullOrEmpty(GatewayName)) &&
                    (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj)) &&
                    (prmResponseObj.ResultsObj != null))
                {
                    // The whole status object is passed on along with its own house and room
                    // numbers.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnControllerStatusChangedEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                               prmResponseObj.ResultsObj.RoomNumber,
                                                                                               prmResponseObj.ResultsObj,
                                                                                               currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetControllerStatusChangedReponse -> End", eLogActionType.SetControllerStatusChangedReponse_End, prmResponseObj);    
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetControllerStatusChangedReponse");
            }
        }// public void SetControllerStatusChangedReponse(clsGatewayResponse<clsControllerStatusResponse> prmResponseObj)

        /// <summary>
        /// Stores a new set of units in one house's controller unit settings; no event is raised.
        /// </summary>
        public void SetOnUnitsChangedReponse(clsGatewayResponse<clsUnitsReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnUnitsChangedReponse -> Start", eLogActionType.SetOnUnitsChangedReponse, prmResponseObj);

                string GatewayName = Context.QueryString["GatewayName"];
                clsGatewayConnections currGatewayConnectionObj;

                // Both the envelope and ResultsObj are checked here, after the name and connection
                // lookups, so a null payload is skipped without an exception.
                if ((!string.IsNullOrEmpty(GatewayName)) &&
                    (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj)) &&
                    (prmResponseObj != null) && (prmResponseObj.ResultsObj != null))
                {
                    // A house not yet known gets a workspace holding only its number before the
                    // units are set on it.
                    if (!currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmResponseObj.ResultsObj.HouseNumber))
                    {
                        currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[prmResponseObj.ResultsObj.HouseNumber] = new clsMngIns_HouseWorkSpace
                        {
                            HouseNumber = prmResponseObj.ResultsObj.HouseNumber
                        };
                    }

                    // SetUnits on that house's ControllerUnitSettings receives the unit list from
                    // the payload; other houses are unaffected.
                    currGatewayConnectionObj.CommandHelpers.DicHouseWorkSpaces[prmResponseObj.ResultsObj.HouseNumber].ControllerUnitSettings.SetUnits(prmResponseObj.ResultsObj.Units);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetOnUnitsChangedReponse -> End", eLogActionType.SetOnUnitsChangedReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetOnGatewayConnectedReponse");
            }
        } //public void SetOnUnitsChangedReponse(clsGatewayResponse<clsUnitsReponse> prmResponseObj)

        /// <summary>
        /// Handles a system state reported by the gateway. Every state updates the stored
        /// house-scan status. The two failure states and the ended state also refresh the gateway
        /// info, and on non-central servers they send the state to the central server.
        /// </summary>
        public void SetSystemStateReponse(clsGatewayResponse<eSystemStates> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSystemStateReponse -> Start", eLogActionType.SetSystemStateReponse, prmResponseObj);
                // The name is not checked for empty here and goes straight to the status update
                // and the info refresh.
                string GatewayName = Context.QueryString["GatewayName"];
                // Stays null unless one of the three handled states arrives on a non-central
                // server, and a null value means no central-server call. For example,
                // SCAN_CREAT__ENDED on a non-central server, from a gateway whose
                // IsConnectedToLastVersionWebServer is false, ends in
                // updateGatewayHouseScanStatusInCentralWebServer. The same state on the central
                // web still refreshes the gateway info but skips the central call, and any other
                // state ends after the status update.
                clsGatewayInfo gatewayInfoObj = null;

                // updates the status of the HSS
                clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayHouseScanStatus(GatewayName, prmResponseObj.ResultsObj);

                // if fail - report about failure
                if ((prmResponseObj.ResultsObj == eSystemStates.SCAN_CREAT__READING_MISSING_PROPERTIES_FAILD) ||
                   (prmResponseObj.ResultsObj == eSystemStates.SCAN_CREAT__ADVANCE_MENU_CREATION_FAILED))
                {
                    if (!clsMngStat_AppSettings.IsCentralWeb)
                    {
                        // The identity is parsed again from the query string because the hub keeps
                        // none; a parse failure leaves it null and skips the central call.
                        gatewayInfoObj = getGatewayInfoObj();
                    }

                    // Refreshes the stored gateway info after a failed scan step, with the same
                    // true flag used after init data.
                    clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(GatewayName, true);
                }

                // if ended - save results in DB
                // also inform to Site Controllers pages to update info
                else if (prmResponseObj.ResultsObj == eSystemStates.SCAN_CREAT__ENDED) 
                {
                    if (!clsMngStat_AppSettings.IsCentralWeb)
                    {
                        gatewayInfoObj = getGatewayInfoObj();
                    }

                    // Refreshes the gateway info once the scan has ended, on central and
                    // non-central servers alike.
                    clsMngIns_GatewaysRequests_Web.Instace.UpdateGatewayInfo(GatewayName, true);
                } // else if (prmResponseObj.ResultsObj == eSystemStates.SCAN_CREAT__ENDED)

                // update gateway status in central server
                if ((gatewayInfoObj != null) && (!gatewayInfoObj.IsConnectedToLastVersionWebServer))
                {
                    // Sent only when the parsed info says the gateway is not connected to the
                    // latest-version server. The call is synchronous, and its failures are logged
                    // inside it.
                    updateGatewayHouseScanStatusInCentralWebServer(gatewayInfoObj, prmResponseObj.ResultsObj);
                } // if ((gatewayInfoObj != null) && (!gatewayInfoObj.IsConnectedToLastVersionWebServer))

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSystemStateReponse -> End", eLogActionType.SetSystemStateReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSystemStateReponse");
            }
        } //public void SetSystemStateReponse(clsGatewayResponse<eSystemStates> prmResponseObj)

        /// <summary>
        /// Forwards a generator profile DataSet from the gateway to the manager's event, with the
        /// gateway's command helpers and the envelope. The name goes to the lookup unchecked, and
        /// nothing is cached here.
        /// </summary>
        public void SetGeneratorProfile(clsGatewayResponse<DataSet> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGeneratorProfile -> Start", eLogActionType.SetSystemNotificationReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // ResultsObj is passed on as it is, even when null, but a null envelope makes
                    // this member access throw into the catch.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnSetGeneratorProfile(prmResponseObj.ResultsObj, currGatewayConnectionObj.CommandHelpers, prmResponseObj);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSystemNotificationReponse -> End", eLogActionType.SetSystemNotificationReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSystemNotificationReponse");
            }
        } // public void SetGeneratorProfile(clsGatewayResponse<DataSet> prmResponseObj)

        /// <summary>
        /// Forwards the system notifications for a house and room to the manager's notification
        /// event; only the notification list is passed on, not the whole payload object.
        /// </summary>
        public void SetSystemNotificationReponse(clsGatewayResponse<clsSystemNotificationReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSystemNotificationReponse -> Start", eLogActionType.SetSystemNotificationReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // A null envelope or ResultsObj throws here and is logged by the catch, so the
                    // event is not raised.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnSystemNotificationEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                          prmResponseObj.ResultsObj.RoomNumber,
                                                                                          prmResponseObj.ResultsObj.LsNotification,
                                                                                          currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSystemNotificationReponse -> End", eLogActionType.SetSystemNotificationReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSystemNotificationReponse");
            }
        } // public void SetSystemNotificationReponse(clsGatewayResponse<clsSystemNotificationReponse> prmResponseObj)

        /// <summary>
        /// Forwards the OverviewStatus of a house and room to the manager's change event; nothing
        /// is cached.
        /// </summary>
        public void SetControllerDTReponse(clsGatewayResponse<clsControllerDTResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetControllerDTReponse -> Start", eLogActionType.SetControllerDTReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // Only OverviewStatus and its house and room numbers leave the payload; the
                    // rest of it is not passed on.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnControllerDTChangedEvent(
                                                                                           prmResponseObj.ResultsObj.HouseNumber,
                                                                                           prmResponseObj.ResultsObj.RoomNumber,
                                                                                           prmResponseObj.ResultsObj.OverviewStatus,
                                                                                           currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetControllerDTReponse -> End", eLogActionType.SetControllerDTReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetControllerDTReponse");
            }
        } // public void SetControllerDTReponse(clsGatewayResponse<clsControllerDTResponse> prmResponseObj)

        /// <summary>
        /// Forwards collected log records to the manager's collect-logs event.
        /// </summary>
        public void SetCollectLogsResponse(clsGatewayResponse<clsCollectStateResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCollectLogsResponse -> Start", eLogActionType.SetCollectLogsResponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // The connection lookup acts only as a gate. The event gets the payload's
                    // Event value and its queued log records, but not the gateway's command
                    // helpers, so nothing identifying the gateway is passed with them.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnSetCollectLogsEvent(prmResponseObj.ResultsObj.Event, prmResponseObj.ResultsObj.QueLogRecords);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCollectLogsResponse -> End", eLogActionType.SetCollectLogsResponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetCollectLogsResponse");
            }
        }

        /// <summary>
        /// Forwards the alarm list of a house and room to the manager's alarm event, with the
        /// gateway's command helpers.
        /// </summary>
        public void SetAlarmReponse(clsGatewayResponse<clsAlarmReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetAlarmReponse -> Start", eLogActionType.SetAlarmReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // Only LsAlarm and its house and room numbers leave the payload; a null
                    // envelope or payload throws into the catch before the event is raised.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnAlarmChangedEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                    prmResponseObj.ResultsObj.RoomNumber,
                                                                                    prmResponseObj.ResultsObj.LsAlarm,
                                                                                    currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetAlarmReponse -> End", eLogActionType.SetAlarmReponse_End, prmResponseObj);    
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetAlarmReponse");
            }
        } //public void SetAlarmReponse(clsGatewayResponse<clsAlarmReponse> prmResponseObj)

        /// <summary>
        /// Forwards the TempReminderStatus of a house and room to the manager's reminder event,
        /// with the gateway's command helpers.
        /// </summary>
        public void SetTempReminderMsgReponse(clsGatewayResponse<clsTempReminderMsgReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetTempReminderMsgReponse -> Start", eLogActionType.SetTempReminderMsgReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // Raised only when the gateway connection is known; the start and end log
                    // entries are written either way.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnTempReminderMsgShowEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                    prmResponseObj.ResultsObj.RoomNumber,
                                                                                    prmResponseObj.ResultsObj.TempReminderStatus,
                                                                                    currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetTempReminderMsgReponse -> End", eLogActionType.SetTempReminderMsgReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetTempReminderMsgReponse");
            }
        } //public void SetTempReminderMsgReponse(clsGatewayResponse<clsTempReminderMsgReponse> prmResponseObj)

        /// <summary>
        /// Forwards the WarningStatus of a house and room to the manager's warning event, with the
        /// gateway's command helpers.
        /// </summary>
        public void SetWarningMsgReponse(clsGatewayResponse<clsWarningMsgReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetWarningMsgReponse -> Start", eLogActionType.SetWarningMsgReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // A null envelope or payload throws here into the catch, and no event is
                    // raised.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnWarningMsgShowEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                prmResponseObj.ResultsObj.RoomNumber,
                                                                                prmResponseObj.ResultsObj.WarningStatus,
                                                                                currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetWarningMsgReponse -> End", eLogActionType.SetWarningMsgReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetWarningMsgReponse");
            }
        } //public void SetWarningMsgReponse(clsGatewayResponse<clsWarningMsgReponse> prmResponseObj)

        /// <summary>
        /// Forwards the result of a send-to-all operation for a house to the manager's status
        /// event.
        /// </summary>
        public void SetSendToAllStatusReponse(clsGatewayResponse<clsSendToAllStatusReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSendToAllStatusReponse -> Start", eLogActionType.SetSendToAllStatusReponse, prmResponseObj);
                string GatewayName = Context.QueryString["GatewayName"];

                clsGatewayConnections currGatewayConnectionObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetGatewayConnectionObj(GatewayName, out currGatewayConnectionObj))
                {
                    // Passes the house number, the RNBLResult value and the error message text
                    // from the payload; this event carries no room number.
                    clsMngIns_GatewaysRequests_Web.Instace.RaiseOnSendToAllStatusEvent(prmResponseObj.ResultsObj.HouseNumber,
                                                                                       prmResponseObj.ResultsObj.RNBLResult,
                                                                                       prmResponseObj.ResultsObj.ErrorMessage,
                                                                                       currGatewayConnectionObj.CommandHelpers);
                }

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSendToAllStatusReponse -> End", eLogActionType.SetSendToAllStatusReponse_End, prmResponseObj);    
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSendToAllStatusReponse");
            }
        } // public void SetSendToAllStatusReponse(clsGatewayResponse<clsSendToAllStatusReponse> prmResponseObj)

        /// <summary>
        /// Each reply handler from here on has the same three steps: log the envelope, pass it with
        /// the GatewayName query value to the manager's SetResponse, and log the end. The hub does
        /// not look up the connection, check the name or inspect the payload; anything done with
        /// the reply happens in SetResponse. The gateway's invocation of the method completes only
        /// after SetResponse returns.
        /// </summary>
        public void SetLoginReponse(clsGatewayResponse<clsCheckLoginResult> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetLoginReponse -> Start", eLogActionType.SetLoginReponse, prmResponseObj);
                // A gateway that connected with only the GatewayInfo JSON has no GatewayName
                // value, so null is passed on.
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetLoginReponse -> End", eLogActionType.SetLoginReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetLoginReponse");
            }
        } // public void SetLoginReponse(clsGatewayResponse<clsCheckLoginResult> prmResponseObj)

        /// <summary>
        /// Relays a clsHelper_ServiceSaveReponse envelope through SetResponse, the same path the
        /// login reply takes.
        /// </summary>
        public void SetLogoutReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetLogoutReponse -> Start", eLogActionType.SetLogoutReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetLogoutReponse -> End", eLogActionType.SetLogoutReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetLoginReponse");
            }
        } // public void SetLogoutReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)

        /// <summary>
        /// Relays an envelope whose result is a plain string through SetResponse; the string is not
        /// inspected here.
        /// </summary>
        public void SetInitializeVelvonoNetReponse(clsGatewayResponse<string> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetInitializeVelvonoNetReponse -> Start", eLogActionType.SetInitializeVelvonoNetReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetInitializeVelvonoNetReponse -> End", eLogActionType.SetInitializeVelvonoNetReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetInitializeVelvonoNetReponse");
            }
        } // public void SetInitializeVelvonoNetReponse(clsGatewayResponse<string> prmResponseObj)

        /// <summary>
        /// Relays the gateway's scan results through SetResponse. Unlike SetSystemStateReponse,
        /// this reply neither updates the stored house-scan status nor refreshes the gateway info.
        /// </summary>
        public void SetGetHouseScanStatusReponse(clsGatewayResponse<clsGatewayScanResults> prmResponseObj)
        {
            try
            { 
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetHouseScanStatusReponse -> Start", eLogActionType.SetGetHouseScanStatusReponse, prmResponseObj);

                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetHouseScanStatusReponse -> End", eLogActionType.SetGetHouseScanStatusReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetHouseScanStatusReponse");
            }
        } // public void SetGetHouseScanStatusReponse(clsGatewayResponse<clsGatewayScanResults> prmResponseObj)

        /// <summary>
        /// Relays a clsGatewayInfo result through SetResponse. Unlike SetOnGatewayConnectedReponse,
        /// it does not replace the cached gateway info on the connection object, and
        /// WebDBInstanceObj is not attached to it here.
        /// </summary>
        public void SetGetFarmInfoReponse(clsGatewayResponse<clsGatewayInfo> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetFarmInfoReponse -> Start", eLogActionType.SetGetFarmInfoReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetFarmInfoReponse -> End", eLogActionType.SetGetFarmInfoReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetFarmInfoReponse");
            }
        } // public void SetGetFarmInfoReponse(clsGatewayResponse<clsGatewayInfo> prmResponseObj)

        /// <summary>
        /// Relays a save reply through SetResponse; no cached gateway info is refreshed by this
        /// handler.
        /// </summary>
        public void SetSaveGatewayInfoReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveGatewayInfoReponse -> Start", eLogActionType.SetSaveGatewayInfoReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveGatewayInfoReponse -> End", eLogActionType.SetSaveGatewayInfoReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSaveGatewayInfoReponse");
            }
        } // public void SetSaveGatewayInfoReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)

        /// <summary>
        /// Relays a clsResponseDataTable result through SetResponse; the full envelope is passed to
        /// the logger at start and end.
        /// </summary>
        public void SetGetSpecificRequestEventLogsReponse(clsGatewayResponse<clsResponseDataTable> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetSpecificRequestEventLogsReponse -> Start", eLogActionType.SetGetSpecificRequestEventLogsReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetSpecificRequestEventLogsReponse -> End", eLogActionType.SetGetSpecificRequestEventLogsReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetSpecificRequestEventLogsReponse");
            }
        } // public void SetGetSpecificRequestEventLogsReponse(clsGatewayResponse<clsResponseDataTable> prmResponseObj) 

        /// <summary>
        /// Relays a clsHouseData result through SetResponse; the house workspaces cached on the
        /// connection object are not touched.
        /// </summary>
        public void SetGetHouseDataReponse(clsGatewayResponse<clsHouseData> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetHouseDataReponse -> Start", eLogActionType.SetGetHouseDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetHouseDataReponse -> End", eLogActionType.SetGetHouseDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetHouseDataReponse");
            }
        } // public void SetGetHouseDataReponse(clsGatewayResponse<clsHouseData> prmResponseObj)

        /// <summary>
        /// Relays site controller info through SetResponse only. Unlike the two dashboard handlers,
        /// it leaves the connection's cached SiteControllersInfo as it was and raises no event.
        /// </summary>
        public void SetGetSiteControllersInfoReponse(clsGatewayResponse<clsSiteControllersInfoResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetSiteControllersInfoReponse -> Start", eLogActionType.SetGetSiteControllersInfoReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetSiteControllersInfoReponse -> End", eLogActionType.SetGetSiteControllersInfoReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetSiteControllersInfoReponse");
            }
        }

        /// <summary>
        /// Relays a clsMenuItem result through SetResponse. Unlike SetOnMenuChangeReponse, it does
        /// not rebuild any house's layout dictionary.
        /// </summary>
        public void SetMenuReponse(clsGatewayResponse<clsMenuItem> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetMenuReponse -> Start", eLogActionType.SetMenuReponse, prmResponseObj);

                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);

                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetMenuReponse -> End", eLogActionType.SetMenuReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetMenuReponse");
            }
        }

        /// <summary>
        /// Relays a clsResponseSaveData result through SetResponse, under the save-command log
        /// action types.
        /// </summary>
        public void SetSaveCommandDataReponse(clsGatewayResponse<clsResponseSaveData> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveCommandDataReponse -> Start", eLogActionType.SetSaveCommandDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveCommandDataReponse -> End", eLogActionType.SetSaveCommandDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSaveCommandDataReponse");
            }
        } // public void SetSaveCommandDataReponse(clsGatewayResponse<clsResponseSaveData> prmResponseObj)
        
        /// <summary>
        /// Relays an extended alarm-system result through SetResponse. Its log entries reuse the
        /// SetSaveCommandDataReponse action types with their own message text, so filtering the log
        /// by action type alone mixes them with the save-command entries.
        /// </summary>
        public void SetCommunicator_GetDataReponse(clsGatewayResponse<clsAlarmSystemResponseExtended> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCommunicator_GetDataReponse -> Start", eLogActionType.SetSaveCommandDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCommunicator_GetDataReponse -> End", eLogActionType.SetSaveCommandDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetCommunicator_GetDataReponse");
            }
        }

        /// <summary>
        /// Relays a clsAlarmSystemResponse result and, like the get-data handler above, shares the
        /// save-command log action types.
        /// </summary>
        public void SetCommunicator_SetDataReponse(clsGatewayResponse<clsAlarmSystemResponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCommunicator_SetDataReponse -> Start", eLogActionType.SetSaveCommandDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCommunicator_SetDataReponse -> End", eLogActionType.SetSaveCommandDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetCommunicator_SetDataReponse");
            }
        }

        /// <summary>
        /// Relays a save reply through SetResponse; its log entries also carry the save-command
        /// action types.
        /// </summary>
        public void SetSaveAlarmSettingsReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveAlarmSettingsReponse -> Start", eLogActionType.SetSaveCommandDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveAlarmSettingsReponse -> End", eLogActionType.SetSaveCommandDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSaveAlarmSettingsReponse");
            }
        } // public void SetSaveAlarmSettingsReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)

        /// <summary>
        /// Relays the validation notification list that the gateway returns for a collect file
        /// download.
        /// </summary>
        public void Collect_DownloadFile_Response(clsGatewayResponse<List<clsValidationNotification>> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_DownloadFile_Response -> Start", eLogActionType.Collect_DownloadFile_Response, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_DownloadFile_Response -> End", eLogActionType.Collect_DownloadFile_Response_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "Collect_DownloadFile_Response");
            }
        } // public void Collect_DownloadFile_Response(clsGatewayResponse<List<clsValidationNotification>> prmResponseObj)

        /// <summary>
        /// Relays the validation notification list that the gateway returns for a collect save; the
        /// payload type is the same as in the download reply above.
        /// </summary>
        public void Collect_SaveCollect_Response(clsGatewayResponse<List<clsValidationNotification>> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_SaveCollect_Response -> Start", eLogActionType.Collect_SaveCollect_Response, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_SaveCollect_Response -> End", eLogActionType.Collect_SaveCollect_Response_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "Collect_SaveCollect_Response");
            }
        } // public void Collect_SaveCollect_Response(clsGatewayResponse<List<clsValidationNotification>> prmResponseObj)

        /// <summary>
        /// Relays a list of data collect log records through SetResponse; the list is not filtered
        /// or counted here.
        /// </summary>
        public void Collect_GetLogRecords_Response(clsGatewayResponse<List<clsDataCollectLogRecord>> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_GetLogRecords_Reponse -> Start", eLogActionType.Collect_GetLogRecords_Reponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_GetLogRecords_Reponse -> End", eLogActionType.Collect_GetLogRecords_Reponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "Collect_GetLogRecords_Response");
            }
        } // public void Collect_GetLogRecords_Response(clsGatewayResponse<List<clsDataCollectLogRecord>> prmResponseObj)

        /// <summary>
        /// Relays the gateway's collect settings through SetResponse.
        /// </summary>
        public void Collect_GetCollect_Response(clsGatewayResponse<clsCollectSettings> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_GetCollect_Reponse -> Start", eLogActionType.Collect_GetCollect_Reponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> Collect_GetCollect_Reponse -> End", eLogActionType.Collect_GetCollect_Reponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "Collect_GetCollect_Response");
            }
        } // public void Collect_GetCollect_Response(clsGatewayResponse<clsCollectSettings> prmResponseObj)

        /// <summary>
        /// Relays command data through SetResponse. SetCheckValiditionReponse below carries the
        /// same clsResponseCommandData type, so here only the method name the gateway calls tells
        /// the two replies apart.
        /// </summary>
        public void SetGetCommandDataReponse(clsGatewayResponse<clsResponseCommandData> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetCommandDataReponse -> Start", eLogActionType.SetGetCommandDataReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetCommandDataReponse -> End", eLogActionType.SetGetCommandDataReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetCommandDataReponse");
            }
        } // public void SetGetCommandDataReponse(clsGatewayResponse<clsResponseCommandData> prmResponseObj)

        /// <summary>
        /// Same payload type as the command data reply above, logged under its own action types.
        /// </summary>
        public void SetCheckValiditionReponse(clsGatewayResponse<clsResponseCommandData> prmResponseObj)
        {
            
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCheckValiditionReponse -> Start", eLogActionType.SetCheckValiditionReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCheckValiditionReponse -> End", eLogActionType.SetCheckValiditionReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetCheckValiditionReponse");
            }
        
        } // public void SetCheckValiditionReponse(clsGatewayResponse<clsResponseCommandData> prmResponseObj)

        /// <summary>
        /// Relays a bool result through SetResponse. The restart, reset and two confirm handlers
        /// below use the same envelope type and differ only in the method name and log action
        /// types.
        /// </summary>
        public void SetCancelSendToAllReponse(clsGatewayResponse<bool> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCancelSendToAllReponse -> Start", eLogActionType.SetCancelSendToAllReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetCancelSendToAllReponse -> End", eLogActionType.SetCancelSendToAllReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetCancelSendToAllReponse");
            }
        } // public void SetCancelSendToAllReponse(clsGatewayResponse<bool> prmResponseObj)

        /// <summary>
        /// Bool reply relayed through SetResponse with its own log action types.
        /// </summary>
        public void SetRestartComputerReponse(clsGatewayResponse<bool> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetRestartComputerReponse -> Start", eLogActionType.SetRestartComputerReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetRestartComputerReponse -> End", eLogActionType.SetRestartComputerReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetRestartComputerReponse");
            }
        } // public void SetRestartComputerReponse(clsGatewayResponse<bool> prmResponseObj)

        /// <summary>
        /// Bool reply relayed through SetResponse, like the restart reply above.
        /// </summary>
        public void SetResetCommboxReponse(clsGatewayResponse<bool> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetResetCommboxReponse -> Start", eLogActionType.SetResetCommboxReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetResetCommboxReponse -> End", eLogActionType.SetResetCommboxReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetResetCommboxReponse");
            }
        } // public void SetResetCommboxReponse(clsGatewayResponse<bool> prmResponseObj)

        /// <summary>
        /// Bool reply relayed through SetResponse; the reminder events raised by
        /// SetTempReminderMsgReponse are not touched here.
        /// </summary>
        public void SetConfirmTempReminderReponse(clsGatewayResponse<bool> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetConfirmTempReminderReponse -> Start", eLogActionType.SetConfirmTempReminderReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetConfirmTempReminderReponse -> End", eLogActionType.SetConfirmTempReminderReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetConfirmTempReminderReponse");
            }
        } // public void SetConfirmTempReminderReponse(clsGatewayResponse<bool> prmResponseObj)

        /// <summary>
        /// Bool reply relayed through SetResponse; the warning events raised by
        /// SetWarningMsgReponse are not touched here.
        /// </summary>
        public void SetConfirmWarningReponse(clsGatewayResponse<bool> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetConfirmWarningReponse -> Start", eLogActionType.SetConfirmWarningReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetConfirmWarningReponse -> End", eLogActionType.SetConfirmWarningReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetConfirmWarningReponse");
            }
        } // public void SetConfirmWarningReponse(clsGatewayResponse<bool> prmResponseObj)

        /// <summary>
        /// Relays a clsNumricMinMaxValueObject result through SetResponse; the values are not
        /// checked here.
        /// </summary>
        public void SetGetMinMaxValueReponse(clsGatewayResponse<clsNumricMinMaxValueObject> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetMinMaxValueReponse -> Start", eLogActionType.SetGetMinMaxValueReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetMinMaxValueReponse -> End", eLogActionType.SetGetMinMaxValueReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetMinMaxValueReponse");
            }
        } // public void SetGetMinMaxValueReponse(clsGatewayResponse<clsNumricMinMaxValueObject> prmResponseObj)

        // user connection logon
        public void SetAddUserConnectionReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetAddUserConnectionReponse -> Start", eLogActionType.SetAddUserConnectionReponse, prmResponseObj);
                // The reply is passed on with the query name; the hub keeps no record of user
                // connections itself.
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetAddUserConnectionReponse -> End", eLogActionType.SetAddUserConnectionReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetAddUserConnectionReponse");
            }
        } // public void SetAddUserConnectionReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)

        // user connection logoff
        public void SetRemoveUserConnectionReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetRemoveUserConnectionReponse -> Start", eLogActionType.SetRemoveUserConnectionReponse, prmResponseObj);
                // Same relay as the logon reply above, with its own log action types.
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetRemoveUserConnectionReponse -> End", eLogActionType.SetRemoveUserConnectionReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetRemoveUserConnectionReponse");
            }
        } // public void SetRemoveUserConnectionReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)

        /// <summary>
        /// Relays the list of farm users through SetResponse; an empty or null list is passed on
        /// unchanged.
        /// </summary>
        public void SetGetFarmUsersReponse(clsGatewayResponse<List<clsFarmUser>> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetFarmUsersReponse -> Start", eLogActionType.SetGetFarmUsersReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetGetFarmUsersReponse -> End", eLogActionType.SetGetFarmUsersReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetGetFarmUsersReponse");
            }
        }

        /// <summary>
        /// Relays the save reply for a farm user through SetResponse.
        /// </summary>
        public void SetSaveFarmUserReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveFarmUserReponse -> Start", eLogActionType.SetSaveFarmUserReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetSaveFarmUserReponse -> End", eLogActionType.SetSaveFarmUserReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetSaveFarmUserReponse");
            }
        }

        /// <summary>
        /// Relays the delete reply for a farm user through SetResponse, the last of the reply
        /// handlers that share this pattern.
        /// </summary>
        public void SetDeleteFarmUserReponse(clsGatewayResponse<clsHelper_ServiceSaveReponse> prmResponseObj)
        {
            try
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetDeleteFarmUserReponse -> Start", eLogActionType.SetDeleteFarmUserReponse, prmResponseObj);
                string gatewayName = Context.QueryString["GatewayName"];
                clsMngIns_GatewaysRequests_Web.Instace.SetResponse(gatewayName, prmResponseObj);
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddFullRequestInfoMessageToLog("Web -> SetDeleteFarmUserReponse -> End", eLogActionType.SetDeleteFarmUserReponse_End, prmResponseObj);
            }

            catch (Exception exp)
            {
                clsMngIns_GatewaysRequests_Web.LogManagerObj.AddExceptionMessageToLog(exp, "SetDeleteFarmUserReponse");
            }
        }
        #endregion // Gateway -> SignalR server -> Web -> SignalR server (Get/Set)
    } // END - public class clsGatewaysRequestsHub : Hub
}
