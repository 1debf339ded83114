/*
 * Forwards gateway-side events to the SignalR hub, gathers scan progress into the shared scan
 * results, and builds the metadata envelopes used for hub traffic. Dashboard-data and unit changes
 * are sent on a background task, but only while the hub connection is Connected and the hub proxy
 * exists. Errors in those tasks are logged, not rethrown. Scan progress is stored in
 * GatewayScanResults, keyed first by a "house_room" string and then by scan type, and records the
 * result, a description, the controller type and any errors. Both envelope factories take their
 * metadata from the gateway user settings and the server/gateway time gap. A registry lookup
 * returns a ClientID string, or "N/A" when none is found.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR.Client;
using Microsoft.Win32;
using Velvono.Interfaces.Models;
using DalraZo.Contract;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;

namespace DalraZo.GatewayBL
{
    public partial class clsMngIns_WebServerRequests_Gateway
    {
        /// <summary>
        /// Static, so one lock object is shared by every instance of this class.
        /// </summary>
        private static object alarmsUpdateSyncLock = new object();

        /// <summary>
        /// Public handler signature that carries a single flag to subscribers.
        /// </summary>
        public delegate void OnGatewayNewVersionAvailableEventHandler(bool prmIsNewVersionAvailable);

        /// <summary>
        /// Runs on a Task.Factory.StartNew task so the raiser does not wait for the hub call. The
        /// task is never awaited, so all exceptions must be caught inside it.
        /// </summary>
        private void clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged(clsSiteControllersInfoResponse prmHouseControllersInfoResponse)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    // All conditions must hold, including at least one DataTable in dsData.
                    // Otherwise the change is dropped and nothing is logged.
                    if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null
                        && prmHouseControllersInfoResponse != null && prmHouseControllersInfoResponse.dsData != null && prmHouseControllersInfoResponse.dsData.Tables.Count > 0
                    )
                    {
                        // The method name given to the envelope is the same string passed to
                        // Invoke below, so the metadata and the hub call agree.
                        var SetOnHouseDashboardDataChangedResponse =
                        CreateNewGatewayResponseObj("SetOnHouseDashboardDataChangedReponse",
                        prmHouseControllersInfoResponse);

                        clsSvc_RNBL_Gateway.LogManagerObj.AddFullRequestInfoMessageToLog("Gateway clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged - before set response",
                             eLogActionType.clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged,
                             SetOnHouseDashboardDataChangedResponse);

                        // Logs the payload's LastUpdateDT so each push can be traced back to the
                        // data timestamp it carried.
                        clsSvc_RNBL_Gateway.LogManagerObj.AddFullRequestInfoMessageToLog($"ComBox Date: '{prmHouseControllersInfoResponse.LastUpdateDT}' -> Before SetOnHouseDashboardDataChangedReponse",
                            eLogActionType.clsMngIns_WebServerRequests_Gateway_clsRNBLAPI_Gateway_OnHouseControllersInfoResponse,
                            SetOnHouseDashboardDataChangedResponse);

                        // Invoke returns a Task that is not awaited, so this catch only sees
                        // exceptions thrown before Invoke returns.
                        gatewaysRequestsHub.Invoke("SetOnHouseDashboardDataChangedReponse",
                        SetOnHouseDashboardDataChangedResponse);
                    }
                }
                catch (Exception ex1)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex1, "clsMngIns_WebServerRequests_Gateway --> clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged");
                }
            });
        }

        /// <summary>
        /// Unlike the two hub forwarders, this runs synchronously on the thread that raises the
        /// scan event.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnScanProgress(int prmHouseNumber, int prmRoomNumber, clsHouseScan prmHouseScan, DalraZo.Core.clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (GatewayData.GatewayData_RuntimeData != null && GatewayData.GatewayData_RuntimeData.IsScanning)
            {
                // House 3 in room 0 gives the key "3_0", so each room of a house keeps its own
                // results entry.
                string strHouseRoomKey = prmHouseNumber + "_" + prmRoomNumber;

                clsHouseScanResults objHouseScan;
                // Get-or-create: the first progress event for a house/room builds its entry with
                // the house number, room and key already set.
                if (!GatewayScanResults.DicHouses.TryGetValue(strHouseRoomKey, out objHouseScan))
                {
                    objHouseScan = new clsHouseScanResults(prmHouseNumber);
                    objHouseScan.RoomNumber = prmRoomNumber;
                    objHouseScan.HouseRoomKey = strHouseRoomKey;
                    GatewayScanResults.DicHouses.TryAdd(strHouseRoomKey, objHouseScan);
                }

                if (objHouseScan != null && objHouseScan.DicHouseScan != null)
                {
                    // Scan types are keyed by the enum's integer value. Each update type keeps one
                    // clsHouseScanType per house/room, and every later update overwrites its
                    // ScanResult.
                    int intHouseScanType = (int)prmHouseScan.eScanUpdateType;

                    clsHouseScanType objHouseScanType;
                    if (!objHouseScan.DicHouseScan.TryGetValue(intHouseScanType, out objHouseScanType))
                    {
                        objHouseScanType = new clsHouseScanType();
                        objHouseScan.DicHouseScan.TryAdd(intHouseScanType, objHouseScanType);
                    }

                    if (objHouseScanType != null)
                    {
                        objHouseScanType.ScanResult = prmHouseScan.eScanUpdateResult;

                        // While IN_PROGRESS, strController is shown as a percentage on the
                        // scan-type entry. "45" becomes Description "45%".
                        if (objHouseScanType.ScanResult == eScanUpdateResult.IN_PROGRESS)
                        {
                            if (!string.IsNullOrEmpty(prmHouseScan.strController))
                                objHouseScanType.Description = prmHouseScan.strController + "%";
                        }
                        else
                        {
                            // For any other result the controller text goes to the house-level
                            // Description instead of the scan-type one.
                            if (!string.IsNullOrWhiteSpace(prmHouseScan.strController))
                                objHouseScan.Description = prmHouseScan.strController;

                            // The controller type is resolved through
                            // clsRNBLAPI.GetControllerTypeInfo only while the house Type is still
                            // blank. The first non-blank value sticks.
                            if (!string.IsNullOrWhiteSpace(prmHouseScan.strControllerType) && string.IsNullOrWhiteSpace(objHouseScan.Type))
                                objHouseScan.Type = clsRNBLAPI.GetControllerTypeInfo(prmHouseScan.strControllerType);
                        }

                        string strGatewayMessage = $"RNBL Gateway_OnScanProgress HouseNumber: '{prmHouseNumber}', HouseScanType: '{prmHouseScan.eScanUpdateType}', Description: '{objHouseScanType.Description}'";

                        clsSvc_RNBL_Gateway.LogManagerObj.AddInfoMessageToAllLogs(strGatewayMessage, eLogActionType.RNBL_API_Gateway_OnScanProgress);

                        // Each FAILED or NOT_SUPPORTED update appends one error to LstErrors.
                        // Nothing here clears the list, so repeated failures of the same type
                        // accumulate.
                        if (prmHouseScan.eScanUpdateResult == eScanUpdateResult.FAILED || prmHouseScan.eScanUpdateResult == eScanUpdateResult.NOT_SUPPORTED)
                        {
                            var objHouseScanError = new clsHouseScanError
                            {
                                ErrorDT = DateTime.Now,
                                Description = prmHouseScan.eScanUpdateMessage,
                                HouseNumber = prmHouseNumber,
                                HouseScanType = prmHouseScan.eScanUpdateType
                            };

                            // For NOT_SUPPORTED, strController is kept on the error as its
                            // Version.
                            if (prmHouseScan.eScanUpdateResult == eScanUpdateResult.NOT_SUPPORTED)
                            {
                                objHouseScanError.Version = prmHouseScan.strController;
                            }

                            objHouseScanType.LstErrors.Add(objHouseScanError);
                        }
                    }
                }
            }

            // Runs on every progress event, even when not scanning. Nothing here sets the flag, so
            // while it stays false each event sends Online again.
            if (!isStartScanningFarmHousesEventSentToWebServer)
            {
                sendOnSystemStateChangedEventToWebServer(eSystemStates.Online);
            }
        }

        private void clsRNBLAPI_Gateway_OnUnitsChanged(int prmHouseNumber, int prmRoomNumber, clsUnits prmUnits)
        {
            Task.Factory.StartNew((() =>
            {
                try
                {
                    if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsUnitsReponse objUnitsResponse = new clsUnitsReponse
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            Units = prmUnits
                        };

                        var objGatewayResponse = CreateNewGatewayResponseObj("SetOnUnitsChangedReponse",
                            objUnitsResponse);

                        clsSvc_RNBL_Gateway.LogManagerObj.AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnUnitsChanged - before set response",
                            eLogActionType.RNBL_API_Gateway_OnUnitsChanged,
                            objGatewayResponse);

                        gatewaysRequestsHub.Invoke("SetOnUnitsChangedReponse",
                            objGatewayResponse);
                    }
                }
                catch (Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnUnitsChanged");
                }
            }));
        }

        /// <summary>
        /// Wraps prmResultsObj with metadata that includes HubConnection.ConnectionId. A null
        /// GatewayData, user settings, HubConnection or time-gap object therefore throws inside the
        /// try.
        /// </summary>
        public clsGatewayResponse<TResults> CreateNewGatewayResponseObj<TResults>(
            string prmMethodName, TResults prmResultsObj, int? prmHouseNumber = null, int? prmCommandID = null, string prmUserName = null)
        {
            clsGatewayResponse<TResults> objGatewayResponse = null;
            try
            {
                objGatewayResponse = new clsGatewayResponse<TResults>
                {
                    GatewayRequestMetadata = clsGatewayRequestMetadata.Factory.CreateNewObj_Gateway(
                        GatewayData.GatewayData_UserSettings.GatewayName,
                        GatewayData.GatewayData_UserSettings.GatewayName,
                        HubConnection.ConnectionId, prmMethodName, prmUserName,
                        ServerGatewayTimeGapDataObj.ServerGatewayTimeGapInMs),
                    ResultsObj = prmResultsObj
                };

                // HouseNumber and CommandID are assigned after the factory call and stay null when
                // the caller omits them.
                objGatewayResponse.GatewayRequestMetadata.HouseNumber = prmHouseNumber;
                objGatewayResponse.GatewayRequestMetadata.CommandID = prmCommandID;

                clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Create New Gateway Response", eLogActionType.clsMngIns_WebServerRequests_Gateway_CreateNewGatewayResponseObj, objGatewayResponse);
            }
            catch (Exception ex1)
            {
                // Records which dependencies were missing, plus the connection id when
                // HubConnection exists, so the log shows why creation failed.
                var isGatewayDataObjExist = GatewayData != null;
                var isUserSettingsObjExist = false;
                var isHubConnectionObjExist = HubConnection != null;
                var isServerGatewayTimeGapObjExist = ServerGatewayTimeGapDataObj != null;
                var hubConnectionID = "";
                if (isGatewayDataObjExist)
                {
                    isUserSettingsObjExist = GatewayData.GatewayData_UserSettings != null;
                }
                if (isHubConnectionObjExist)
                {
                    hubConnectionID = HubConnection.ConnectionId;
                }

                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex1, $"clsMngIns_WebServerRequests_Gateway.CreateNewGatewayResponseObj: isGatewayDataObjExist:{isGatewayDataObjExist}, isUserSettingsObjExist:{isUserSettingsObjExist}, isHubConnectionObjExist:{isHubConnectionObjExist}, isServerGatewayTimeGapObjExist:{isServerGatewayTimeGapObjExist}, hubConnectionID:{hubConnectionID}");
                // The exception is rethrown to the caller. The hub forwarders above catch it in
                // their own handlers, so a failed envelope means the message is not sent.
                throw ex1;
            }

            return objGatewayResponse;
        }

        /// <summary>
        /// Unlike the response factory, this one has no try/catch. It passes GatewayAliasName as
        /// the second name, passes no connection id, and sets CreatedTimeStamp itself from local
        /// DateTime.Now.
        /// </summary>
        public clsGatewayRequest<TResults> CreateNewGatewayRequestObj<TResults>(
            string prmMethodName, TResults prmResultsObj, int? prmHouseNumber = null, int? prmCommandID = null, string prmUserName = null)
        {
            clsGatewayRequest<TResults> objGatewayRequest = null;
            objGatewayRequest = new clsGatewayRequest<TResults>
            {
                GatewayRequestMetadata = clsGatewayRequestMetadata.Factory.CreateNewObj_Gateway(
                    GatewayData.GatewayData_UserSettings.GatewayName,
                    GatewayData.GatewayData_UserSettings.GatewayAliasName,
                    null,
                    prmMethodName,
                    prmUserName,
                    ServerGatewayTimeGapDataObj.ServerGatewayTimeGapInMs)
            };

            objGatewayRequest.GatewayRequestMetadata.CreatedTimeStamp = DateTime.Now;
            objGatewayRequest.GatewayRequestMetadata.HouseNumber = prmHouseNumber;
            objGatewayRequest.GatewayRequestMetadata.CommandID = prmCommandID;

            // Only the exact, case-sensitive user name "readonly" is marked RNBLReader. Any other
            // name keeps the access type chosen by the factory.
            if (prmUserName == "readonly")
            {
                objGatewayRequest.GatewayRequestMetadata.UserAccessType = eAccessType.RNBLReader;
            }

            clsSvc_RNBL_Gateway.LogManagerObj.AddRequestInfoMessageToLog("Create New Gateway Request", eLogActionType.clsMngIns_WebServerRequests_Gateway_CreateNewGatewayRequestObj, objGatewayRequest);

            return objGatewayRequest;
        }

        /// <summary>
        /// Returns "N/A" when the key is missing, when no ClientID is found, or when any registry
        /// call throws (the exception is logged).
        /// </summary>
        private string GetTeamViewerId()
        {
            string strTeamViewerId = "N/A";
            try
            {
                // On a 64-bit OS the key is read from the Wow6432Node path rather than the plain
                // SOFTWARE path.
                string keyPath = Environment.Is64BitOperatingSystem ? @"SOFTWARE\Wow6432Node\TeamViewer" : @"SOFTWARE\TeamViewer";
                RegistryKey key = Registry.LocalMachine.OpenSubKey(keyPath);
                if (key == null)
                    return strTeamViewerId;

                // A ClientID directly on the key takes precedence over any subkey.
                var value = key.GetValue("ClientID");

                if (value != null)
                {
                    strTeamViewerId = value.ToString();
                    return strTeamViewerId;
                }

                // Subkeys are scanned in reverse of the order GetSubKeyNames returns them, and the
                // first ClientID found wins. If subkeys A and B both hold one, B's value is
                // returned.
                var subKeys = Enumerable.Reverse(key.GetSubKeyNames());

                foreach (var subKey in subKeys)
                {
                    value = key.OpenSubKey(subKey).GetValue("ClientID");
                    if (value != null)
                    {
                        strTeamViewerId = value.ToString();
                        break;
                    }
                }
            }
            catch (Exception ex1)
            {
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex1, "clsMngIns_WebServerRequests_Gateway.GetTeamViewerId");
            }

            return strTeamViewerId;
        }
    }
}
