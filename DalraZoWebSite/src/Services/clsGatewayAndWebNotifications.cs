/*
 * Pushes server-side events to browser clients through the SignalR hub context of
 * NotificationsServices, outside any hub call from a client. Each method gets the hub context and
 * picks its recipients in one of three ways. It sends to every client, to farm-level connections
 * whose ConnectedHouseNumber is -1, or to connections matching a house number and a room number,
 * where room 0 matches every room. The connection dictionaries and the GatewayInfo object come
 * from the clsMngIns_CommandHelpers argument. OnSystemStateChanged and OnSystemNotification change
 * GatewayInfo before broadcasting it, so the IsScanning and error state they set is what clients
 * receive and what later calls read. Client method names are dynamic calls, resolved by name only
 * at runtime.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using Microsoft.AspNet.SignalR.Hubs;
using Microsoft.AspNet.SignalR;
using DalraZo.Core.Collect;
using System.Data;
using Velvono.Interfaces.Models;
using LorviNor.Contract.DirectGateway;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core;
using SelleTor.Model;


namespace DalraZo.WebSite.Services
{
    /// <summary>
    /// static class for all gateway and web notification (call event only not from web user request)
    /// </summary>
    public  static class clsGatewayAndWebNotifications
    {
        #region Data update notifications gateway
        public static void OnSetPowerManagementGateway(DataSet prmDataSet)
        {
            // The hub context lets server code outside a hub invoke client-side handlers; each
            // method here fetches it fresh rather than caching it.
            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            // Clients.All reaches every connected client, farm-level or house-level alike, with
            // the whole DataSet as the payload.
            lHub.Clients.All.onSetPowerManagement(prmDataSet);
        }

        public static void OnSetHardwareProfileGateway(DataSet prmDataSet)
        {
            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            lHub.Clients.All.onSetHardwareProfile(prmDataSet);
        }

        public static void OnSetGeneratorProfileGateway(DataSet prmDataSet)
        {
            // The DataSet is handed to the gateway requests manager first; if that call throws,
            // the broadcast below never happens.
            clsGlobals.GatewayRequestsManagerObj.SendGeneratorProfileToWeb(prmDataSet);

            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            // This calls OnSetGeneratorProfile with a capital O, unlike most handlers here, so the
            // client handler must be registered under that exact name.
            lHub.Clients.All.OnSetGeneratorProfile(prmDataSet);
        }

        public static void OnSetGeneratorProfileWeb(DataSet prmDataSet, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            // Stays null when the helpers or their All dictionary are missing, which routes to the
            // logged warning below.
            List<string> lstConnecionIds = null;
            if (prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_All != null)
            {
                // Only farm-level connections (ConnectedHouseNumber == -1) from the All dictionary
                // are targeted, and dictionary keys are used as SignalR connection ids.
                lstConnecionIds = prmCommandHelpers.DicOnlineUserConnections_All.Where(item => item.Value.ConnectedHouseNumber == -1).Select(item => item.Key).ToList();
            }
            try
            {
                if (lstConnecionIds != null && lstConnecionIds.Count > 0)
                {
                    var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();

                    // Clients.Clients sends one invocation to the listed connection ids only.
                    lHub.Clients.Clients(lstConnecionIds).OnSetGeneratorProfile(prmDataSet);
                }
                else
                {
                    // Reached both when there are no helpers and when no farm-level connection is
                    // online, so an empty farm list also produces this message.
                    clsGlobals.LogManagerObj.AddInfoMessageToAllLogs("ERROR ERR_WARN OnSetGeneratorProfileWeb, lstConnecionIds==null can't emit event.", eLogActionType.General);

                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged and swallowed here, so the caller never learns the emit
                // failed.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, " OnSetGeneratorProfileWeb");
            }
        }
        #endregion

        #region Collect data logger event
        /// <summary>
        /// Emits onDataCollectorStateChanged
        /// </summary>
        /// <param name="prmEvent">collector notification event args to be sent to UI</param>
        /// <param name="prmQueLogRecords">clsDataCollectLogRecord queue records to be sent to UI</param>
        public static void OnDataCollectorStateChange(CollectorNotificationEventArgs prmEvent, List<clsDataCollectLogRecord> prmQueLogRecords)
        {
            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            lHub.Clients.All.onDataCollectorStateChanged(prmEvent, prmQueLogRecords);
        }
        #endregion

        #region Dashboard notification event

        /// <summary>
        /// Notify all user connection for unified page that new controller info had 
        /// been read all emits could be sent to on change logged in user for language and changed settings 
        ///</summary>
        public static void OnUnifiedDashboardDataChanged(clsSiteControllersInfoResponse prmSiteControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            try
            {
                // Without helpers or a Gateway connection dictionary, nothing is sent and the else
                // branch logs a warning with the current stack trace.
                if (prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_Gateway != null)
                {
                    // Caches one converted dashboard per unit-settings string for this call only,
                    // because conversion depends on the user's units and not on the connection.
                    // For example, three farm-level connections with units "A", "B", "A" cause two
                    // ConvertUnifiedDashboard calls, and the third connection reuses the first
                    // result.
                    Dictionary<string, clsResponseUnifiedDashboardData> lDicUnifiedDashboardReponseByUnitsType = new Dictionary<string, clsResponseUnifiedDashboardData>();
                    clsResponseUnifiedDashboardData lResponseUnifiedDashboardDataFarm;
                    string lUnitsStr = null;
                    var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();

                    foreach (KeyValuePair<string, clsUserConnection> lConItem in prmCommandHelpers.DicOnlineUserConnections_Gateway)
                    {
                        // Skips house-level connections and any connection whose user or unit
                        // settings are missing, so those clients get no update at all.
                        if (lConItem.Value.ConnectedHouseNumber == -1 && lConItem.Value.FarmUser != null && lConItem.Value.FarmUser.UnitConverterSettings != null)
                        {
                            lUnitsStr = lConItem.Value.FarmUser.UnitConverterSettings.UnitsStr;
                            if (!lDicUnifiedDashboardReponseByUnitsType.ContainsKey(lUnitsStr))
                            {
                                // The first user seen for a units string decides the converted
                                // data for every later connection with the same string, including
                                // any other per-user content the conversion adds.
                                lResponseUnifiedDashboardDataFarm = prmCommandHelpers.ConvertUnifiedDashboard(prmSiteControllersInfo, lConItem.Value.FarmUser);
                                lDicUnifiedDashboardReponseByUnitsType.Add(lUnitsStr, lResponseUnifiedDashboardDataFarm);
                            }
                            else
                            {
                                lResponseUnifiedDashboardDataFarm = lDicUnifiedDashboardReponseByUnitsType[lUnitsStr];
                            }
                            // Logging is optional; a null request simply skips the echo log entry.
                            if (prmGatewayRequest != null)
                            {
                                clsGlobals.LogManagerObj.AddFullRequestInfoMessageToLog(string.Format("ComBox Date: '{0}' -> OnUnifiedDashboardDataChanged before send to client",
                                    lResponseUnifiedDashboardDataFarm.LastUpdateDT), eLogActionType.EventEcho, prmGatewayRequest);
                            }
                            // The dictionary key is used as the SignalR connection id, and the
                            // shared GatewayInfo travels with every message.
                            lHub.Clients.Client(lConItem.Key).onUnifiedDashboardDataChanged(lResponseUnifiedDashboardDataFarm, prmCommandHelpers.GatewayInfo);
                        }
                    }
                }
                else
                {
                    clsGlobals.LogManagerObj.AddInfoMessageToAllLogs("ERROR_WARN!! OnUnifiedDashboardDataChanged didnt raised event-!(prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_Gateway != null), stack: " + new System.Diagnostics.StackTrace().ToString());

                }
            }
            catch (Exception lEx)
            {
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(lEx, "DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUnifiedDashboardDataChanged()");
                // Unlike most notifiers in this class, this one rethrows after logging, so a
                // failure while sending to one connection stops the loop and reaches the caller.
                throw;
            }
        }

        /// <summary>
        /// Notify all user connection for house dashboard that new controller info had 
        /// been read all emits could be sent to on change logged in user for language and changed settings 
        /// </summary>
        public static void OnHouseDashboardDataChanged(clsSiteControllersInfoResponse prmHouseControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            try
            {

                if (prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_Gateway != null)
                {
                    // A null controller info is only logged. The loop below still runs and passes
                    // null into ConvertUnifiedDashboard for each matching connection.
                    if (prmHouseControllersInfo == null)
                    {
                        clsGlobals.LogManagerObj.AddFullRequestInfoMessageToLog("ERROR_ERR_WARN, OnHouseDashboardDataChanged-prmHouseControllersInfo==null!! callstack:"
                           + new System.Diagnostics.StackTrace().ToString(), eLogActionType.General, null);
                    }

                    // Uses the same per-units cache and farm-level filter as the unified
                    // dashboard. The difference is the client handler name and the log action
                    // type.
                    Dictionary<string, clsResponseUnifiedDashboardData> lDicHouseDashboardReponseByUnitsType = new Dictionary<string, clsResponseUnifiedDashboardData>();
                    clsResponseUnifiedDashboardData lResponseUnifiedDashboardDataFarm;
                    string lUnitsStr = null;
                    var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();

                    foreach (KeyValuePair<string, clsUserConnection> lConItem in prmCommandHelpers.DicOnlineUserConnections_Gateway)
                    {
                        if (lConItem.Value.ConnectedHouseNumber == -1 && lConItem.Value.FarmUser != null && lConItem.Value.FarmUser.UnitConverterSettings != null)
                        {
                            lUnitsStr = lConItem.Value.FarmUser.UnitConverterSettings.UnitsStr;
                            if (!lDicHouseDashboardReponseByUnitsType.ContainsKey(lUnitsStr))
                            {
                                lResponseUnifiedDashboardDataFarm = prmCommandHelpers.ConvertUnifiedDashboard(prmHouseControllersInfo, lConItem.Value.FarmUser);
                                lDicHouseDashboardReponseByUnitsType.Add(lUnitsStr, lResponseUnifiedDashboardDataFarm);
                            }
                            else
                            {
                                lResponseUnifiedDashboardDataFarm = lDicHouseDashboardReponseByUnitsType[lUnitsStr];
                            }
                            if (prmGatewayRequest != null)
                            {
                                clsGlobals.LogManagerObj.AddFullRequestInfoMessageToLog(string.Format("ComBox Date: '{0}' -> OnHouseDashboardDataChanged before send to client",
                                    lResponseUnifiedDashboardDataFarm.LastUpdateDT), eLogActionType.HouseDashboardEventEcho, prmGatewayRequest);
                            }

                            // Despite the house dashboard name, recipients are farm-level
                            // connections (house -1), selected exactly as in
                            // OnUnifiedDashboardDataChanged.
                            lHub.Clients.Client(lConItem.Key).onHouseDashboardDataChanged(lResponseUnifiedDashboardDataFarm, prmCommandHelpers.GatewayInfo);
                        }
                    }

                }
            }
            catch (Exception lEx)
            {
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(lEx, "DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnHouseDashboardDataChanged()");
                // Rethrown after logging, so callers must be ready for exceptions from conversion
                // or sending.
                throw;
            }
        }
        #endregion

        #region Connection status or settings changed

        public static void OnGatewayConnected(clsMngIns_CommandHelpers prmCommandHelpers, bool prmIsChangedGatewaySettings)
        {
            List<string> lstConnecionIds = null;
            if (prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_All != null)
            {
                // Targets farm-level connections from the All dictionary, not the Gateway
                // dictionary used by the dashboard notifiers.
                lstConnecionIds = prmCommandHelpers.DicOnlineUserConnections_All.Where(item => item.Value.ConnectedHouseNumber == -1).Select(item => item.Key).ToList();
            }

            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // The flag lets clients tell a plain reconnect from a reconnect caused by changed
                // gateway settings.
                lHub.Clients.Clients(lstConnecionIds).onGatewayConnected(prmCommandHelpers.GatewayInfo, prmIsChangedGatewaySettings);
            }

        }

        public static void OnGatewayDisconnected(clsMngIns_CommandHelpers prmCommandHelpers, bool prmIsChangedGatewaySettings)
        {
            List<string> lstConnecionIds = null;
            if (prmCommandHelpers != null && prmCommandHelpers.DicOnlineUserConnections_All != null)
            {
                lstConnecionIds = prmCommandHelpers.DicOnlineUserConnections_All.Where(item => item.Value.ConnectedHouseNumber == -1).Select(item => item.Key).ToList();
            }

            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // The settings-changed flag is accepted but not forwarded, so clients receive only
                // GatewayInfo on disconnect.
                lHub.Clients.Clients(lstConnecionIds).onGatewayDisconnected(prmCommandHelpers.GatewayInfo);
            }
        }

        /// <summary>
        /// Notify all user connection that system state changed
        /// </summary>
        /// <param name="prmEnumNewState">new eSystemStates</param>
        /// <param name="prmCurrCommandHelpers">current command helpers</param>
        public static void OnSystemStateChanged(eSystemStates prmEnumNewState, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            // Updates the shared IsScanning flag first, so the GatewayInfo broadcast below already
            // reflects the new state and later readers see it too.
            switch (prmEnumNewState)
            {
                case eSystemStates.SystemBooting:
                case eSystemStates.GeneraScanning:
                    // An error message stored earlier by a gateway-wide OnSystemNotification
                    // blocks scanning from being shown again; IsScanning keeps whatever value it
                    // had, which that notification set to false.
                    if (prmCurrCommandHelpers.GatewayInfo.GatewayErrorMessage == null)
                    {
                        //first time scanning or scanning new house
                        prmCurrCommandHelpers.GatewayInfo.IsScanning = true;
                    }
                    break;
                case eSystemStates.ScanningSucceededStopped:
                case eSystemStates.ScanningFailed:
                case eSystemStates.ReadingMachineStatus:
                case eSystemStates.SystemReady:
                    // Any terminal or ready state clears scanning whether or not an error message
                    // is present.
                    prmCurrCommandHelpers.GatewayInfo.IsScanning = false;
                    break;
                case eSystemStates.UpdatingMachineStatus:
                case eSystemStates.CompletedManual:
                // UpdatingMachineStatus, CompletedManual and unlisted states leave IsScanning
                // unchanged but are still broadcast.
                default:
                    //do nothing
                    break;
            }
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_All != null)
            {
                // Every state change goes to farm-level connections only, paired with the updated
                // GatewayInfo.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_All.Where(item => item.Value.ConnectedHouseNumber == -1).Select(item => item.Key).ToList();
            }

            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                lHub.Clients.Clients(lstConnecionIds).onSystemStateChanged(prmEnumNewState, prmCurrCommandHelpers.GatewayInfo);
            }
        }

        /// <summary>
        /// Notify all user connected to house or general message for drybrd and cloud
        /// </summary>
        /// <param name="prmHouseNumber">house number</param>
        /// <param name="prmRoomNumber">room number</param>
        /// <param name="prmLsNotification">list of system notification</param>
        /// <param name="prmCurrCommandHelpers">current command helpers</param>
        public static void OnSystemNotification(int prmHouseNumber, int prmRoomNumber, List<clsSystemNotification> prmLsNotification, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            // House -1 marks a gateway-wide notification. The first list entry's message is stored
            // as the gateway error, so the list must hold at least one item here or indexing
            // throws. IsScanning is also cleared, which OnSystemStateChanged respects afterwards.
            if (prmHouseNumber == -1)
            {
                prmCurrCommandHelpers.GatewayInfo.GatewayErrorMessage = prmLsNotification[0].NotificationMessage;
                prmCurrCommandHelpers.GatewayInfo.IsScanning = false;
            }

            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                // Matches connections on the given house, with room 0 meaning every room of it.
                // For example, house 3 room 0 reaches all house 3 connections, while house 3 room
                // 2 reaches only those on room 2. With house -1 this picks the farm-level
                // connections.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Where(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)).Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // Gateway-wide and house-level notifications use different client handlers
                // carrying the same list payload.
                if (prmHouseNumber == -1)
                {
                    lHub.Clients.Clients(lstConnecionIds).onGeneralSystemNotification(prmLsNotification);
                }
                else
                {
                    lHub.Clients.Clients(lstConnecionIds).onSystemNotification(prmLsNotification);
                }
            }
        }

        /// <summary>
        /// Notify all user connected to house that the menu changed
        /// </summary>
        /// <param name="prmHouseNumber">house number</param>
        /// <param name="prmCurrCommandHelpers">current command helpers</param>
        public static void OnMenuChange(int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                // Uses the same house and room matching as OnSystemNotification; room 0 broadcasts
                // to the whole house.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Where(item => item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)).Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                lHub.Clients.Clients(lstConnecionIds).onMenuChanged(prmMenu);
            }
        }
        /// <summary>
        /// controller status changed
        /// </summary>
        public static void OnControllerStatusChanged(int prmHouseNumber, int prmRoomNumber, clsControllerStatusResponse prmControllerStatusResponse, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                // Recipients are chosen by house and optional room. The status response is sent
                // unchanged to each of them, with no per-user conversion.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Where(item =>
                    item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)).Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                lHub.Clients.Clients(lstConnecionIds).onControllerStatusChanged(prmControllerStatusResponse);
            }
        }


        /// <summary>
        /// grouth time changed during watering
        /// </summary>
        public static void OnControllerDTChanged(int prmHouseNumber, int prmRoomNumber, clsOverviewStatus prmOverviewStatus, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Where(item =>
                    item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)).Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {

                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // Today at midnight is the fallback time when the controller date parts are not
                // positive, so the client would then see "00:00".
                DateTime lControllerDTWitoutSecond = DateTime.Today;
                if (prmOverviewStatus.ControllerDT.Year > 0 && prmOverviewStatus.ControllerDT.Month > 0 && prmOverviewStatus.ControllerDT.Day > 0)
                {
                    // Seconds are dropped and only hours and minutes are sent. For example, a
                    // controller time of 14:37:52 is sent as "14:37".
                    lControllerDTWitoutSecond = new DateTime(prmOverviewStatus.ControllerDT.Year, prmOverviewStatus.ControllerDT.Month, prmOverviewStatus.ControllerDT.Day,
                        prmOverviewStatus.ControllerDT.Hour, prmOverviewStatus.ControllerDT.Minute, 0);
                }
                // The formatted time string is sent with the growth day and house status as three
                // separate arguments.
                lHub.Clients.Clients(lstConnecionIds).onGrowthTimeChanged(prmOverviewStatus.GrowthDay, lControllerDTWitoutSecond.ToString("HH:mm"), prmOverviewStatus.HouseStatus);
            }
        }

        public static void OnAlarmChanged(int prmHouseNumber, int prmRoomNumber, List<AlarmData> prmLstAlarms, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                // The alarm list goes unchanged to every connection on the house, or on the given
                // room of it.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Where(item =>
                    item.Value.ConnectedHouseNumber == prmHouseNumber && (prmRoomNumber == 0 || item.Value.ConnectedRoomNumber == prmRoomNumber)).Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // An empty or null alarm list is still sent, so clients must handle it as a
                // cleared state.
                lHub.Clients.Clients(lstConnecionIds).onAlarmChanged(prmLstAlarms);
            }
        }
        /// <summary>
        /// temperature reminder msg changed
        /// msg send to specific connections by house number and convert temperature 
        /// for each connection request current farm unit convert 
        /// </summary>
        public static void OnTempReminderMsgShow(int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {

                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();



                // Unit settings of the house's controller serve as the source units for converting
                // temperatures into each viewer's own units.
                clsMngIns_UnitConverterSettings lSiteUnitConverterSettings = prmCurrCommandHelpers.GetControllerUnitSettingsByHouseNumber(prmHouseNumber);

                // One copy is built and reused for every recipient, so the caller's status object
                // is never changed by the conversion below.
                clsTempReminderStatus prmTempReminderMsgClone = new clsTempReminderStatus
                {
                    PreviousTemperature = prmTempReminderMsg.PreviousTemperature,
                    PreviousTemperatureMsg = prmTempReminderMsg.PreviousTemperatureMsg,
                    ReferenceTemperature = prmTempReminderMsg.ReferenceTemperature,
                    ReferenceTemperatureMsg = prmTempReminderMsg.ReferenceTemperatureMsg,
                    ReminderDay = prmTempReminderMsg.ReminderDay,
                    ReminderDayMsg = prmTempReminderMsg.ReminderDayMsg,
                    TempReminderMsg = prmTempReminderMsg.TempReminderMsg
                };

                // Walks connection values instead of keys, and sends to each connection's
                // SignalrConnectionId.
                foreach (clsUserConnection lConUser in prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Values)
                {
                    if (lConUser.ConnectedHouseNumber == prmHouseNumber)
                    {
                        if (prmRoomNumber == 0 || lConUser.ConnectedRoomNumber == prmRoomNumber)
                        {
                            // Both temperatures are reset from the original before each recipient.
                            // Without this, a second recipient would get a value that had already
                            // been converted for the previous one.
                            prmTempReminderMsgClone.PreviousTemperature = prmTempReminderMsg.PreviousTemperature;
                            prmTempReminderMsgClone.ReferenceTemperature = prmTempReminderMsg.ReferenceTemperature;
                            // When the user, the user's unit settings or the controller unit
                            // settings are missing, the raw temperatures are sent without
                            // conversion.
                            if (lConUser.FarmUser != null && lConUser.FarmUser.UnitConverterSettings != null && lSiteUnitConverterSettings != null)
                            {
                                //convert temp from degree to user unit settings

                                prmTempReminderMsgClone.PreviousTemperature = clsMngStat_UnitsConverter.ConvertUnitValue(prmTempReminderMsgClone.PreviousTemperature,
                                    eUnitType.Temperature, eDataDirection.FromSourceToDestinastion, lConUser.FarmUser.UnitConverterSettings, lSiteUnitConverterSettings, "N1");

                                // Both temperatures use the same source and destination settings
                                // and the "N1" format argument, so they stay in the same units.
                                prmTempReminderMsgClone.ReferenceTemperature = clsMngStat_UnitsConverter.ConvertUnitValue(prmTempReminderMsgClone.ReferenceTemperature,
                                     eUnitType.Temperature, eDataDirection.FromSourceToDestinastion, lConUser.FarmUser.UnitConverterSettings, lSiteUnitConverterSettings, "N1");
                            }
                            // The house number is sent with the message so the client can tell
                            // which house the reminder belongs to.
                            lHub.Clients.Client(lConUser.SignalrConnectionId).onTempReminderMsgShow(prmTempReminderMsgClone, prmHouseNumber);
                        }
                    }
                }
            }

        }

        /// <summary>
        /// warning msg changed
        /// msg send to specific connections by house number
        /// </summary>
        public static void OnWarningMsgShow(int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();

                // Fetched on the same pattern as the temperature reminder, though the warning copy
                // below carries only text.
                clsMngIns_UnitConverterSettings lSiteUnitConverterSettings = prmCurrCommandHelpers.GetControllerUnitSettingsByHouseNumber(prmHouseNumber);

                // Only WarningMsg is copied, so any other fields of the incoming status are not
                // sent to clients.
                clsWarningStatus prmWarningMsgClone = new clsWarningStatus
                {
                    WarningMsg = prmWarningMsg.WarningMsg
                };

                foreach (clsUserConnection lConUser in prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Values)
                {
                    if (lConUser.ConnectedHouseNumber == prmHouseNumber)
                    {
                        // Room 0 sends the warning to every connection on the house; any other
                        // value limits it to that room.
                        if (prmRoomNumber == 0 || lConUser.ConnectedRoomNumber == prmRoomNumber)
                        {
                            lHub.Clients.Client(lConUser.SignalrConnectionId).onWarningMsgShow(prmWarningMsgClone, prmHouseNumber);
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Used to send "Send to all" task for house results
        /// </summary>
        /// <param name="prmHouseNumber">house number</param>
        /// <param name="prmResult">the send to all result</param>
        /// <param name="prmErrMsg">if fail the ErrMsg</param>
        /// <param name="prmCurrCommandHelpers">current command helpers</param>
        public static void OnSendToAllStatus(int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg, clsMngIns_CommandHelpers prmCurrCommandHelpers)
        {
            List<string> lstConnecionIds = null;
            if (prmCurrCommandHelpers != null && prmCurrCommandHelpers.DicOnlineUserConnections_Gateway != null)
            {
                // Every Gateway connection is targeted whatever its house or room. The house
                // number travels in the message so clients can decide whether it concerns them.
                lstConnecionIds = prmCurrCommandHelpers.DicOnlineUserConnections_Gateway.Select(item => item.Key).ToList();
            }
            if (lstConnecionIds != null && lstConnecionIds.Count > 0)
            {
                var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // The result enum and the error text are sent as they are, and the error text may
                // be null when there is no failure.
                lHub.Clients.Clients(lstConnecionIds).onSendToAllStatus(prmHouseNumber, prmResult, prmErrMsg);
            }
        }

        /// <summary>
        /// notify web connection status - connect or disconnect to dryPC server from web
        /// </summary>
        /// <param name="prmIsConnected"></param>
        public static void OnWebConnectionStatusChange(bool prmIsConnected)
        {
            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            // Sent to all clients with no filtering by house or user, since the connection state
            // concerns every page.
            lHub.Clients.All.onWebConnectionStatusChange(prmIsConnected);
        }
        /// <summary>
        /// notify new build exist
        /// </summary>
        /// <param name="prmIsNewVersionAvailable">is new version available</param>
        public static void OnGatewayNewVersionAvailable(bool prmIsNewVersionAvailable)
        {
            var lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            // Also broadcast to every client. The flag may be false, so this event also announces
            // that no new version is available.
            lHub.Clients.All.onGatewayNewVersionAvailable(prmIsNewVersionAvailable);
        }
        #endregion

        /// <summary>
        /// notify current user session end to allow clients side cleanup
        /// </summary>
        /// <param name="prmUserToken">prmUserToken</param>
        public static void OnUserSessionEnd(string prmUserToken)
        {
            try
            {
                // Reads the user-token dictionary on NotificationsServices instead of the command
                // helpers, so an unknown token sends nothing.
                if (NotificationsServices.DicUserConnectionsByUserToken.ContainsKey(prmUserToken))
                {
                    //send signalr event to excising user only
                    List<string> lstSignalrConnecionIds = NotificationsServices.DicUserConnectionsByUserToken[prmUserToken].Values.Select(userConnection => userConnection.SignalrConnectionId).ToList();
                    IHubContext lHub = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                    if (lstSignalrConnecionIds != null && lstSignalrConnecionIds.Count > 0)
                    {
                        // Only that user's own connections get the session-end event, carrying the
                        // token so the client can match it.
                        lHub.Clients.Clients(lstSignalrConnecionIds).onUserSessionEnd(prmUserToken);
                    }
                }
            }
            catch (Exception lEx)
            {

                // Failures are logged and not rethrown, so ending a session never fails because a
                // notification could not be sent.
                clsGlobals.LogManagerObj.AddExceptionMessageToLog(lEx, " DalraZo.WebSite.Services.clsGatewayAndWebNotifications.OnUserSessionEnd()");

            }
        }
    }
}
