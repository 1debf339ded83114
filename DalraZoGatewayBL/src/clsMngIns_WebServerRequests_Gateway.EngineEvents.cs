/*
 * Forwards gateway events to the web server as SignalR hub invocations: system state changes,
 * notifications, controller date-time, alarms, reminders, warnings, send-to-all results, menu
 * changes and unified dashboard data. Each handler hands its work to a Task.Factory.StartNew task,
 * so the raiser returns at once, and exceptions are logged inside the task instead of reaching the
 * raiser. Most handlers send only when some entry in DicOnlineUserConnections_Gateway matches the
 * event's house and room and the hub connection is Connected. They then wrap the payload with
 * CreateNewGatewayResponseObj, log it and call the hub method of the same name. The state and
 * alarm handlers also update shared state: IsScanning, GatewayScanResults, the scan-start flag,
 * dicHousesAlarms and SiteControllersInfo.
 */
using Microsoft.AspNet.SignalR.Client;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using System.Linq;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using DalraZo.Helpers;

namespace DalraZo.GatewayBL
{
    public partial class clsMngIns_WebServerRequests_Gateway
    {
        /// <summary>
        /// Picks both dashboard sync intervals from app settings in one pass. The Active pair
        /// applies when at least one online connection has ConnectedHouseNumber -1, otherwise the
        /// NotActive pair. With an empty connection dictionary Any is false, so the NotActive
        /// values apply.
        /// </summary>
        private void refreshUnifiedDashboardSyncInterval()
        {
            if (clsRNBLAPI_Gateway.CommandHelpers.
                DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == -1))//A user is conneceted unified dashboard)
            {
                // The unified and house intervals are switched together, so the pair never mixes
                // an active value with a not-active one.
                UnifiedDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.ActiveUnifiedDashboardSyncIntervalInSeconds;
                HouseDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.ActiveHouseDashboardSyncIntervalInSeconds;
            }
            else
            {
                UnifiedDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.NotActiveUnifiedDashboardSyncIntervalInSeconds;
                HouseDashboardSyncIntervalInSeconds = clsMngStat_AppSettings.NotActiveHouseDashboardSyncIntervalInSeconds;
            }
        }

        /// <summary>
        /// Maps the new system state onto IsScanning and GatewayScanResults, then forwards the
        /// state to the web server whichever branch was taken. States outside both lists change no
        /// flags but are still sent.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnSystemStateChanged(eSystemStates prmEnumNewState, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            // The handler returns right away and the work runs on the thread pool, so events
            // raised close together may be forwarded in any order.
            Task.Factory.StartNew(() =>
            {
                try
                {
                    //Set IsScanning  and send event to Web about on change state if needed.

                    if (prmEnumNewState == eSystemStates.scanStart || prmEnumNewState == eSystemStates.retStop)
                    {
                        // Scanning flags change only while GatewayData exists and no gateway error
                        // message is set. After a general error (house -1 in the notification
                        // handler) stores a message and clears IsScanning, later scanStart or
                        // retStop states leave it false.
                        if (GatewayData != null && GatewayData.GatewayData_UserSettings.GatewayErrorMessage == null)
                        {
                            GatewayData.GatewayData_RuntimeData.IsScanning = true;
                            // GatewayScanResults mirrors the runtime value so both report the same
                            // scanning state.
                            GatewayScanResults.IsScanningFarmHouses = GatewayData.GatewayData_RuntimeData.IsScanning;

                            // Cleared here, before the send below, so the flag becomes true only
                            // after sendOnSystemStateChangedEventToWebServer actually invokes the
                            // hub for this scanStart. If the hub is not connected it stays false.
                            if (prmEnumNewState == eSystemStates.scanStart)
                                isStartScanningFarmHousesEventSentToWebServer = false;
                        }
                    }
                    else if (prmEnumNewState == eSystemStates.farmStoped || prmEnumNewState == eSystemStates.farmAborted ||
                        prmEnumNewState == eSystemStates.error || prmEnumNewState == eSystemStates.Finished)
                    {
                        // Stop, abort, error and finish all end a scan under the same
                        // error-message guard, so an error state arriving while an error message
                        // is stored leaves the flags as they were.
                        if (GatewayData != null && GatewayData.GatewayData_UserSettings.GatewayErrorMessage == null)
                        {
                            GatewayData.GatewayData_RuntimeData.IsScanning = false;
                            GatewayScanResults.IsScanningFarmHouses = GatewayData.GatewayData_RuntimeData.IsScanning;
                        }

                    }

                    //---------------------------------Related to sending event to web------------------------------
                    sendOnSystemStateChangedEventToWebServer(prmEnumNewState);
                }
                catch (System.Exception ex)
                {
                    // The catch keeps exceptions inside the task; they are logged with this
                    // method's name and never reach the event raiser.
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnSystemStateChanged");
                }
            });
        }

        /// <summary>
        /// Runs inside the caller's task. When the hub is not connected nothing is sent and the
        /// scan-start flag is not set.
        /// </summary>
        private void sendOnSystemStateChangedEventToWebServer(eSystemStates prmEnumNewState)
        {
            // All three conditions must hold; a null hub proxy or any state other than Connected
            // skips the send without logging anything.
            if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
            {
                //CR SignalR - Change service 2.3.2
                var objGatewayResponse = CreateNewGatewayResponseObj<eSystemStates>
                    ("SetSystemStateReponse", prmEnumNewState, null, null, null);

                clsSvc_RNBL_Gateway.LogManagerObj.
                    AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnSystemStateChanged - before set response", eLogActionType.gateway_MngIns_WebServerRequests_Gateway_OnsystemStateChanged, objGatewayResponse);

                // The hub method name matches the name given to CreateNewGatewayResponseObj, so
                // the server receives the state under SetSystemStateReponse.
                gatewaysRequestsHub.Invoke<clsGatewayResponse<eSystemStates>>("SetSystemStateReponse", objGatewayResponse);

                // Set only after Invoke is called and only for scanStart; together with the reset
                // in the caller, it records that the current scan start reached the web server.
                if (prmEnumNewState == eSystemStates.scanStart)
                    isStartScanningFarmHousesEventSentToWebServer = true;
            }
        }

        /// <summary>
        /// Handles a list of notifications for one house and room. House -1 marks a general error,
        /// which also updates gateway settings before the usual forwarding check.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnSystemNotification(int prmHouseNumber, int prmRoomNumber,
            System.Collections.Generic.List<clsSystemNotification> prmLsNotification, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    // For house -1 only the first notification's message is kept as
                    // GatewayErrorMessage. An empty list makes the indexer throw, which the catch
                    // below logs, and nothing is sent.
                    if (prmHouseNumber == -1) //General error
                    {
                        GatewayData.GatewayData_UserSettings.GatewayErrorMessage = prmLsNotification[0].NotificationMessage;
                        GatewayData.GatewayData_RuntimeData.IsScanning = false;
                        // Clearing both scanning flags together keeps them consistent, and the
                        // stored error message then stops the state handler from setting them
                        // again.
                        GatewayScanResults.IsScanningFarmHouses = false;
                    }

                    // Room 0 matches any room of the house. For house 3 and room 0, every
                    // connection on house 3 qualifies, while house 3 and room 2 needs a connection
                    // on room 2. For house -1 the match is against connections whose
                    // ConnectedHouseNumber is -1, the same value
                    // refreshUnifiedDashboardSyncInterval counts.
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsSystemNotificationReponse objSystemNotificationReponse = new clsSystemNotificationReponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            LsNotification = prmLsNotification
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsSystemNotificationReponse>("SetSystemNotificationReponse", objSystemNotificationReponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnSystemNotification - before set response", eLogActionType.gatewayMngIns_WebServerRequests_Gateway_OnSystemNotification, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsSystemNotificationReponse>>
                            ("SetSystemNotificationReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnSystemNotification");
                }
            });
        }

        /// <summary>
        /// Forwards the controller's overview status for a house and room, using the same
        /// connection and room-0 rule as the notification handler; nothing else is updated.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnControllerDTChanged(int prmHouseNumber, int prmRoomNumber, clsOverviewStatus prmOverviewStatus, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    // The connection dictionary is checked first, so the scan runs even when the
                    // hub is down; both parts must pass for anything to be sent.
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsControllerDTResponse objControllerDTResponse = new clsControllerDTResponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            OverviewStatus = prmOverviewStatus
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsControllerDTResponse>("SetControllerDTReponse", objControllerDTResponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnControllerDTChanged - before set response", eLogActionType.gatewayMngIns_WebServerRequests_Gateway_OnControllerDTChanged, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsControllerDTResponse>>
                            ("SetControllerDTReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnControllerDTChanged");
                }
            });
        }

        /// <summary>
        /// Forwards the alarm list to matching online users. Then, whether or not anything was
        /// sent, it compares the list with the last one cached for the house and updates the
        /// unified dashboard alarms when it changed.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnAlarmChanged(int prmHouseNumber, int prmRoomNumber,
            System.Collections.Generic.List<AlarmData> prmLsAlarm, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsAlarmReponse objAlarmReponse = new clsAlarmReponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            LsAlarm = prmLsAlarm
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsAlarmReponse>("SetAlarmReponse", objAlarmReponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnAlarmChanged - before set response", eLogActionType.gateway_MngIns_WebServerRequests_Gateway_OnAlarmChanged, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsAlarmReponse>>
                            ("SetAlarmReponse", objGatewayResponse);
                    }

                    // The JSON text of the list is both the cache value and the comparison key, so
                    // two lists count as equal only when they serialize identically, element order
                    // included.
                    var lsAlarmTosend = DalraZo.Helpers.clsHelperMngStat_Serialization.JsonSerializeNewton(prmLsAlarm);

                    // Stays null for a house seen for the first time or when push is disabled;
                    // updateUnifiedDashboardAlarmsList receives it as the previous list.
                    System.Collections.Generic.List<AlarmData> lsExistingAlarm = null;

                    // The first alarm event for a house creates its cache entry, so the indexer
                    // reads below always find the key.
                    if (!dicHousesAlarms.ContainsKey(prmHouseNumber))
                    {
                        dicHousesAlarms.Add(prmHouseNumber, string.Empty);
                    }
                    else if (GatewayData.GatewayData_UserSettings.IsPushEnabled)
                    {
                        // The previous list must be read here, before the cache entry is
                        // overwritten further down.
                        lsExistingAlarm = DalraZo.Helpers.clsHelperMngStat_Serialization.
                            JsonDeserializeNewton<System.Collections.Generic.List<AlarmData>>(dicHousesAlarms[prmHouseNumber]);
                    }

                    // Only a changed serialization triggers the dashboard update and cache write.
                    // Repeating the same list for a house does nothing beyond the forwarding
                    // above.
                    if (lsAlarmTosend != dicHousesAlarms[prmHouseNumber])
                    {
                        // SiteControllersInfo is loaded on first need and reused by later alarm
                        // events.
                        if (SiteControllersInfo == null)
                        {
                            SiteControllersInfo = getSiteControllersInfo();
                        }

                        // Called before the cache is overwritten, with the new list and, when push
                        // is enabled, the list that was cached before it.
                        updateUnifiedDashboardAlarmsList(prmHouseNumber, prmRoomNumber, prmLsAlarm, lsExistingAlarm);

                        // Storing the new JSON makes the next identical list for this house
                        // compare equal, so it is skipped.
                        dicHousesAlarms[prmHouseNumber] = lsAlarmTosend;

                        // Builds a response flagged as both a data change and an alarm change,
                        // carrying the dataset, house statuses and last update time from
                        // SiteControllersInfo.
                        clsSiteControllersInfoResponse objSiteControllersInfoResponse_SendAlarm = new clsSiteControllersInfoResponse();
                        objSiteControllersInfoResponse_SendAlarm.IsDataChanged = true;
                        objSiteControllersInfoResponse_SendAlarm.IsAlarmsDataChanged = true;
                        objSiteControllersInfoResponse_SendAlarm.dsData = SiteControllersInfo.dsData;
                        objSiteControllersInfoResponse_SendAlarm.DicHousesStatus = SiteControllersInfo.DicHousesStatus;
                        objSiteControllersInfoResponse_SendAlarm.LastUpdateDT = SiteControllersInfo.LastUpdateDT;

                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnAlarmChanged");
                }
            });
        }

        /// <summary>
        /// Public entry that sends a generator profile dataset to the web server. The mode and
        /// web-communication checks run on the caller's thread, and only the send runs in a task.
        /// </summary>
        public void SendGeneratorProfileToWeb(System.Data.DataSet prmDataSet)
        {
            // Nothing is sent unless the gateway's internet connection is set to
            // ServerCommunication and GetGatewayInfo reports web communication as not disabled.
            if (GatewayData.GatewayData_UserSettings.GatewayInternetConnection == eGateway_InternetConnection.ServerCommunication && !GatewayData.GetGatewayInfo(false).IsWebCommunicationDisabled)
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        // The hub connection is checked again inside the task, since its state can
                        // change between the call and the moment the task runs.
                        if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                        {
                            var objGatewayResponse = CreateNewGatewayResponseObj<System.Data.DataSet>("SetGeneratorProfile", prmDataSet, null, null, null);

                            clsSvc_RNBL_Gateway.LogManagerObj.
                                AddFullRequestInfoMessageToLog("Gateway SendGeneratorProfileToWeb - before set response", eLogActionType.gateway_SendUnitDataToWeb, objGatewayResponse);

                            gatewaysRequestsHub.Invoke<clsGatewayResponse<System.Data.DataSet>>
                                ("SetGeneratorProfile", objGatewayResponse);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> SendGeneratorProfileToWeb");
                    }
                });
            }
        }

        /// <summary>
        /// Forwards a temperature reminder status to online users of the house and room, with the
        /// same room-0 rule as the other per-house handlers.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnTempReminderMsgShow(int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsTempReminderMsgReponse objTempReminderMsgResponse = new clsTempReminderMsgReponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            TempReminderStatus = prmTempReminderMsg
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsTempReminderMsgReponse>
                            ("SetTempReminderMsgReponse", objTempReminderMsgResponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnTempReminderMsgShow - before set response", eLogActionType.gateway_SendUnitDataToWeb, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsTempReminderMsgReponse>>
                            ("SetTempReminderMsgReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnTempReminderMsgShow");
                }
            });
        }

        /// <summary>
        /// Forwards a warning status to online users of the house and room, matched the same way as
        /// temperature reminders.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnWarningMsgShow(int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsWarningMsgReponse objWarningMsgResponse = new clsWarningMsgReponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RoomNumber = prmRoomNumber,
                            WarningStatus = prmWarningMsg
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsWarningMsgReponse>
                            ("SetWarningMsgReponse", objWarningMsgResponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnWarningMsgShow - before set response", eLogActionType.gateway_OnWarningMsgShow, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsWarningMsgReponse>>
                            ("SetWarningMsgReponse", objGatewayResponse);
                    }
                }


                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnTempReminderMsgShow");
                }
            });
        }

        /// <summary>
        /// Reports the result and error message of a send-to-all operation for a house. There is no
        /// online-user check, so it is sent whenever the hub is connected.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnSendToAllStatus(int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        clsSendToAllStatusReponse objSendToAllStatusReponse = new clsSendToAllStatusReponse()
                        {
                            HouseNumber = prmHouseNumber,
                            RNBLResult = prmResult,
                            ErrorMessage = prmErrMsg
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsSendToAllStatusReponse>
                            ("SetSendToAllStatusReponse", objSendToAllStatusReponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnSendToAllStatus - before set response", eLogActionType.gateway_OnSendToAllShow, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsSendToAllStatusReponse>>
                            ("SetSendToAllStatusReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnSendToAllStatus");
                }
            });
        }

        /// <summary>
        /// Forwards a menu change for a house and room to matching online users.
        /// </summary>
        private void clsRNBLAPI_Gateway_OnMenuChange(int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (clsRNBLAPI_Gateway.CommandHelpers.DicOnlineUserConnections_Gateway.Any(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)) &&
                        HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        // The house number is read from the DicHouseWorkSpaces entry under the
                        // given key rather than taken from the parameter. A house with no
                        // workspace entry throws KeyNotFoundException, which the catch logs, and
                        // nothing is sent.
                        clsMenuChangeReponse objMenuReponse = new clsMenuChangeReponse()
                        {
                            HouseNumber = clsRNBLAPI_Gateway.CommandHelpers.DicHouseWorkSpaces[prmHouseNumber].HouseNumber,
                            RoomNumber = prmRoomNumber,
                            Menu = prmMenu
                        };

                        //CR SignalR - Change service 2.3.2
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsMenuChangeReponse>
                            ("SetOnMenuChangeReponse", objMenuReponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsRNBLAPI_Gateway_OnMenuChange - before set response", eLogActionType.gatewayMngIns_WebServerRequests_Gateway_OnMenuChange, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsMenuChangeReponse>>
                            ("SetOnMenuChangeReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsRNBLAPI_Gateway_OnMenuChange");
                }
            });
        }

        /// <summary>
        /// Pushes unified dashboard data to the web server whenever the hub is connected, without
        /// checking for connected users.
        /// </summary>
        private void clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged(clsSiteControllersInfoResponse prmSiteControllersInfoResponse)
        {
            Task.Factory.StartNew(() =>
            {
                try
                {
                    if (HubConnection != null && HubConnection.State == ConnectionState.Connected && gatewaysRequestsHub != null)
                    {
                        var objGatewayResponse = CreateNewGatewayResponseObj<clsSiteControllersInfoResponse>
                            ("SetOnUnifiedDashboardDataChangedReponse", prmSiteControllersInfoResponse, null, null, null);

                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog("Gateway clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged - before set response", eLogActionType.gateway_OnUnifiedDashboardDataChanged, objGatewayResponse);

                        // A second log entry records LastUpdateDT from the payload, so the
                        // timestamp of each push can be followed in the log.
                        clsSvc_RNBL_Gateway.LogManagerObj.
                            AddFullRequestInfoMessageToLog($"ComBox Date: '{prmSiteControllersInfoResponse.LastUpdateDT}' -> Before SetOnUnifiedDashboardDataChangedReponse", eLogActionType.gateway_OnUnifiedDashboardDataChanged2, objGatewayResponse);

                        gatewaysRequestsHub.Invoke<clsGatewayResponse<clsSiteControllersInfoResponse>>
                            ("SetOnUnifiedDashboardDataChangedReponse", objGatewayResponse);
                    }
                }
                catch (System.Exception ex)
                {
                    clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_WebServerRequests_Gateway --> clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged");
                }
            });
        }
    }

}
