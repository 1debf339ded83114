/*
 * Wraps an inner engine of the same name from the ValbeTix namespace behind the IRNBLEngine
 * interface. Arguments, results and event payloads cross between the two namespaces' look-alike
 * model types through a JSON round trip in convertObjectTo. Events from the inner engine arrive at
 * private RnblObj_ handlers, which convert the payload and raise this class's matching event with
 * itself as sender. Requests that answer through a callback park the caller's delegate in a
 * per-operation dictionary keyed by RequestID and give the inner engine a private callback
 * instead. When the reply comes, that callback looks up the parked delegate, calls it and removes
 * it. The remaining methods forward straight to the inner engine, converting types where the two
 * sides differ.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;

namespace RNBLEngine
{
    public class clsRNBLEngine : IRNBLEngine
    {
        /// <summary>
        /// Raised by the RnblObj_ handlers below when the inner engine raises its event of the same
        /// name. The sender is this instance, and payloads are converted to the interface models.
        /// </summary>
        public event OnAlarmChangedEventHandler OnAlarmChanged;
        public event OnControllerDTChangedEventHandler OnControllerDTChanged;
        public event OnSystemLockedOKEventHandler OnSystemLockedOK;
        public event OnMenuChangeEventHandler OnMenuChange;
        public event OnSystemNotificationEventHandler OnSystemNotification;
        public event OnTempReminderMsgShowEventHandler OnTempReminderMsgShow;
        public event OnWarningMsgShowEventHandler OnWarningMsgShow;
        public event OnSystemStateChangedEventHandler OnSystemStateChanged;
        public event OnSiteControllersReadyEventHandler OnSiteControllersReady;
        public event OnScanProgressEventHandler OnScanProgress;
        public event OnTableExitEditModeEventHandler OnTableExitEditMode;
        public event OnControllerLockChangedEventHandler OnControllerLockChanged;
        public event OnSystemConfigChangeEventHandler OnSystemConfigChange;
        public event OnHousesFoundEventHandler OnHousesFound;
        public event OnSwitchesChangedEventHandler OnSwitchesChanged;
        public event OnSystemUnLockedOKEventHandler OnSystemUnLockedOK;
        public event OnUnitsChangedEventHandler OnUnitsChanged;
        public event OnTouchReadyEventHandler OnTouchReady;
        public event OnKeepAliveEventHandler OnKeepAlive;
        public event OnSiteMappingChangeEventHandler OnSiteMappingChange;
        public event OnSendToAllStatusEventHandler OnSendToAllStatus;


        /// <summary>
        /// The inner engine that does the actual work. It is assigned only in the constructors, and
        /// most public members forward to it.
        /// </summary>
        private ValbeTix.clsRNBLEngine rnblObj;


        /// <summary>
        /// Each of these dictionaries holds the callbacks still waiting for a reply, keyed by
        /// RequestID, with one dictionary per operation. An entry is added when a request is sent
        /// and removed once its reply has been passed on.
        /// </summary>
        private ConcurrentDictionary<string, GetTableCallback> dicGetTableCallbacks = new ConcurrentDictionary<string, GetTableCallback>();
        private ConcurrentDictionary<string, GetControllersSiteInfoCallback> dicGetSiteControllersInfoCallbacks = new ConcurrentDictionary<string, GetControllersSiteInfoCallback>();
        private ConcurrentDictionary<string, GetControllerStatusCallback> dicGetControllerStatusCallbacks = new ConcurrentDictionary<string, GetControllerStatusCallback>();
        private ConcurrentDictionary<string, GetControllerMenuAndLayoutCallback> dicGetControllerMenuAndLayoutCallbacks = new ConcurrentDictionary<string, GetControllerMenuAndLayoutCallback>();
        private ConcurrentDictionary<string, SaveCallback> dicSaveCallbacks = new ConcurrentDictionary<string, SaveCallback>();
        private ConcurrentDictionary<string, SendToAllCallback> dicSendToAllCallbacks = new ConcurrentDictionary<string, SendToAllCallback>();
        /// <summary>
        /// A single slot rather than a dictionary. Only one COM test callback is held at a time,
        /// and each RunComTest call replaces it.
        /// </summary>
        private ComTestCallback comTestCallback;

        public string Name => "RNBL";

        /// <summary>
        /// GUIConfigSet keeps the caller's own GUIConfig object, while the inner engine receives a
        /// JSON copy converted to its own type. Later edits to GUIConfigSet therefore do not reach
        /// the inner engine.
        /// </summary>
        public clsRNBLEngine(eInterfaceConfiguration prmTouch, GUIConfig prmGuiObj)
        {
            this.GUIConfigSet = prmGuiObj;

            var touchInterface = convertObjectTo<ValbeTix.eInterfaceConfiguration>(prmTouch);
            var guiObj = convertObjectTo<ValbeTix.GUIConfig>(prmGuiObj);
            rnblObj = new ValbeTix.clsRNBLEngine(touchInterface, guiObj);

            // The inner engine is built before its events are wired. Anything it raises while it
            // is still being constructed finds no handler here and is not forwarded.
            registerEvents();
        }
        /// <summary>
        /// Same as the constructor above, but the house count is passed to the inner engine
        /// unchanged.
        /// </summary>
        public clsRNBLEngine(eInterfaceConfiguration prmTouch, GUIConfig prmGuiObj , int prmNumberHousesToSearch)
        {
            this.GUIConfigSet = prmGuiObj;

            var touchInterface = convertObjectTo<ValbeTix.eInterfaceConfiguration>(prmTouch);
            var guiObj = convertObjectTo<ValbeTix.GUIConfig>(prmGuiObj);
            rnblObj = new ValbeTix.clsRNBLEngine(touchInterface, guiObj, prmNumberHousesToSearch);

            registerEvents();
        }
        /// <summary>
        /// Same again, with a list of house numbers. Both sides use List&lt;int&gt;, so the list is
        /// passed as is without a JSON copy.
        /// </summary>
        public clsRNBLEngine(eInterfaceConfiguration prmTouch, GUIConfig prmGuiObj , List<int>  prmLsNumberHousesToSearch)
        {
            this.GUIConfigSet = prmGuiObj;

            var touchInterface = convertObjectTo<ValbeTix.eInterfaceConfiguration>(prmTouch);
            var guiObj = convertObjectTo<ValbeTix.GUIConfig>(prmGuiObj);
            rnblObj = new ValbeTix.clsRNBLEngine(touchInterface, guiObj, prmLsNumberHousesToSearch);

            registerEvents();
        }

        #region RnblObj EventHandlers and register events


        /// <summary>
        /// Attaches one private handler to each inner event. Each constructor calls it exactly
        /// once, and a second call would attach every handler again, so each event would be
        /// forwarded twice.
        /// </summary>
        private void registerEvents()
        {
            rnblObj.OnAlarmChanged += new ValbeTix.clsRNBLEngine.OnAlarmChangedEventHandler(RnblObj_OnAlarmChanged);
            rnblObj.OnControllerDTChanged += new ValbeTix.clsRNBLEngine.OnControllerDTChangedEventHandler(RnblObj_OnControllerDTChanged);
            rnblObj.OnControllerLockChanged += new ValbeTix.clsRNBLEngine.OnControllerLockChangedEventHandler(RnblObj_OnControllerLockChanged);
            rnblObj.OnHousesFound += new ValbeTix.clsRNBLEngine.OnHousesFoundEventHandler(RnblObj_OnHousesFound);
            rnblObj.OnKeepAlive += new ValbeTix.clsRNBLEngine.OnKeepAliveEventHandler(RnblObj_OnKeepAlive);
            rnblObj.OnMenuChange += new ValbeTix.clsRNBLEngine.OnMenuChangeEventHandler(RnblObj_OnMenuChange);
            rnblObj.OnScanProgress += new ValbeTix.clsRNBLEngine.OnScanProgressEventHandler(RnblObj_OnScanProgress);
            rnblObj.OnSiteControllersReady += new ValbeTix.clsRNBLEngine.OnSiteControllersReadyEventHandler(RnblObj_OnSiteControllersReady);
            rnblObj.OnSwitchesChanged += new ValbeTix.clsRNBLEngine.OnSwitchesChangedEventHandler(RnblObj_OnSwitchesChanged);
            rnblObj.OnSystemConfigChange += new ValbeTix.clsRNBLEngine.OnSystemConfigChangeEventHandler(RnblObj_OnSystemConfigChange);
            rnblObj.OnSystemLockedOK += new ValbeTix.clsRNBLEngine.OnSystemLockedOKEventHandler(RnblObj_OnSystemLockedOK);
            rnblObj.OnSystemNotification += new ValbeTix.clsRNBLEngine.OnSystemNotificationEventHandler(RnblObj_OnSystemNotification);
            rnblObj.OnSystemStateChanged += new ValbeTix.clsRNBLEngine.OnSystemStateChangedEventHandler(RnblObj_OnSystemStateChanged);
            rnblObj.OnSystemUnLockedOK += new ValbeTix.clsRNBLEngine.OnSystemUnLockedOKEventHandler(RnblObj_OnSystemUnLockedOK);
            rnblObj.OnTableExitEditMode += new ValbeTix.clsRNBLEngine.OnTableExitEditModeEventHandler(RnblObj_OnTableExitEditMode);
            rnblObj.OnTempReminderMsgShow += new ValbeTix.clsRNBLEngine.OnTempReminderMsgShowEventHandler(RnblObj_OnTempReminderMsgShow);
            rnblObj.OnWarningMsgShow += new ValbeTix.clsRNBLEngine.OnWarningMsgShowEventHandler(RnblObj_OnWarningMsgShow);
            rnblObj.OnTouchReady += new ValbeTix.clsRNBLEngine.OnTouchReadyEventHandler(RnblObj_OnTouchReady);
            rnblObj.OnUnitsChanged += new ValbeTix.clsRNBLEngine.OnUnitsChangedEventHandler(RnblObj_OnUnitsChanged);
            rnblObj.OnSendToAllStatus += new ValbeTix.clsRNBLEngine.OnSendToAllStatusEventHandler(RnblObj_OnSendToAllStatus);
        }

        /// <summary>
        /// The JSON copy is only made when someone has subscribed. The list is rebuilt as the
        /// interface AlarmData type by matching property names. House and room numbers pass through
        /// unchanged.
        /// </summary>
        private void RnblObj_OnAlarmChanged(int prmHouseNumber, int prmRoomNumber, List<ValbeTix.AlarmData> prmLsAlarm)
        {
            if (OnAlarmChanged != null)
            {
                List<Velvono.Interfaces.Models.AlarmData> lsReturn = convertObjectTo<List<AlarmData>>(prmLsAlarm);
                OnAlarmChanged(this, prmHouseNumber, prmRoomNumber, lsReturn);
            }
        }
        /// <summary>
        /// Only the status object is converted; the house and room numbers are plain ints and pass
        /// through as they are.
        /// </summary>
        private void RnblObj_OnControllerDTChanged(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsOverviewStatus prmOverviewStatus)
        {
            if (OnControllerDTChanged != null)
            {
                clsOverviewStatus overviewStatus = convertObjectTo<clsOverviewStatus>(prmOverviewStatus);

                OnControllerDTChanged(this, prmHouseNumber, prmRoomNumber, overviewStatus);
            }
        }
        /// <summary>
        /// Every argument is a plain value, so no conversion is needed before the event is raised.
        /// </summary>
        private void RnblObj_OnControllerLockChanged(int prmHouseNumber, int prmRoomNumber, bool prmIsLocked)
        {
            if (OnControllerLockChanged != null)
            {
                OnControllerLockChanged(this, prmHouseNumber, prmRoomNumber, prmIsLocked);
            }
        }
        /// <summary>
        /// The whole list is converted in one round trip. Subscribers get new objects, so changes
        /// they make do not reach the inner engine's list.
        /// </summary>
        private void RnblObj_OnHousesFound(List<ValbeTix.clsHouseStatus> prmHousesFound)
        {
            if (OnHousesFound != null)
            {
                List<clsHouseStatus> returnList = convertObjectTo<List<clsHouseStatus>>(prmHousesFound);
                OnHousesFound(this, returnList);
            }
        }
        /// <summary>
        /// Carries no payload, only the sender.
        /// </summary>
        private void RnblObj_OnKeepAlive()
        {
            if (OnKeepAlive != null)
            {
                OnKeepAlive(this);
            }
        }
        /// <summary>
        /// The menu item is converted as a whole, including whatever nested objects it serializes
        /// with.
        /// </summary>
        private void RnblObj_OnMenuChange(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsMenuItem prmMenu)
        {
            if (OnMenuChange != null)
            {
                clsMenuItem menu = convertObjectTo<clsMenuItem>(prmMenu);
                OnMenuChange(this, prmHouseNumber, prmRoomNumber, menu);
            }
        }
        private void RnblObj_OnScanProgress(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsHouseScan prmHouseScan)
        {
            if (OnScanProgress != null)
            {
                // The JSON copy can carry eScanUpdateMessage by its numeric value, so it is
                // overwritten on the next line. If the name has no match in the interface enum,
                // TryParse leaves the field at the enum's default value, and its return value is
                // not checked.
                clsHouseScan houseScan = convertObjectTo<clsHouseScan>(prmHouseScan);
                // the engine's messages number one more (GET_VERSION_HAS_FAILED_TRYING_AGAIN) than the interface's: each is taken by its name
                Enum.TryParse(prmHouseScan.eScanUpdateMessage.ToString(), out houseScan.eScanUpdateMessage);
                OnScanProgress(this, prmHouseNumber, prmRoomNumber, houseScan);
            }
        }
        /// <summary>
        /// The integer keys go into JSON as strings and are parsed back, so they survive the trip.
        /// For example, key 3 becomes "3" and returns as 3.
        /// </summary>
        private void RnblObj_OnSiteControllersReady(Dictionary<int, ValbeTix.clsControllerLayout> prmSiteControllers)
        {
            if (OnSiteControllersReady != null)
            {
                Dictionary<int, clsControllerLayout> controllerLayout = convertObjectTo<Dictionary<int, clsControllerLayout>>(prmSiteControllers);
                OnSiteControllersReady(this, controllerLayout);
            }
        }
        /// <summary>
        /// The switch list is converted as a whole; an empty list stays empty.
        /// </summary>
        private void RnblObj_OnSwitchesChanged(int prmHouseNumber, int prmRoomNumber, List<ValbeTix.clsSwitchInfo> prmSwitches)
        {
            if (OnSwitchesChanged != null)
            {
                List<clsSwitchInfo> switchInfo = convertObjectTo<List<clsSwitchInfo>>(prmSwitches);

                OnSwitchesChanged(this, prmHouseNumber, prmRoomNumber, switchInfo);
            }
        }
        /// <summary>
        /// The system configuration is copied into the interface type before subscribers see it.
        /// </summary>
        private void RnblObj_OnSystemConfigChange(ValbeTix.clsSystemConfig prmSystemConfig)
        {
            if (OnSystemConfigChange != null)
            {
                clsSystemConfig systemConfig = convertObjectTo<clsSystemConfig>(prmSystemConfig);
                OnSystemConfigChange(this, systemConfig);
            }
        }

        /// <summary>
        /// Plain values only: the lock result is passed straight through.
        /// </summary>
        private void RnblObj_OnSystemLockedOK(int prmHouseNumber, int prmRoomNumber, bool prmResult)
        {
            if (OnSystemLockedOK != null)
            {
                OnSystemLockedOK(this, prmHouseNumber, prmRoomNumber, prmResult);
            }
        }
        /// <summary>
        /// The token ID string is passed on untouched; only the notification list is converted.
        /// </summary>
        private void RnblObj_OnSystemNotification(int prmHouseNumber, int prmRoomNumber, string prmTokenID, List<ValbeTix.clsSystemNotification> prmLsNotification)
        {
            if (OnSystemNotification != null)
            {
                List<clsSystemNotification> systemNotifiactions = convertObjectTo<List<clsSystemNotification>>(prmLsNotification);
                OnSystemNotification(this, prmHouseNumber, prmRoomNumber, prmTokenID, systemNotifiactions);
            }
        }
        /// <summary>
        /// The state is converted through JSON, which by default writes an enum as its number. The
        /// two state enums are therefore matched by numeric value, not by name.
        /// </summary>
        private void RnblObj_OnSystemStateChanged(ValbeTix.eSystemStates prmEnumNewState)
        {
            if (OnSystemStateChanged != null)
            {
                Velvono.Interfaces.Models.eSystemStates enumNewState = convertObjectTo<Velvono.Interfaces.Models.eSystemStates>(prmEnumNewState);
                OnSystemStateChanged(this, enumNewState);
            }
        }

        /// <summary>
        /// Plain values only, like the locked-OK handler above.
        /// </summary>
        private void RnblObj_OnSystemUnLockedOK(int prmHouseNumber, int prmRoomNumber, bool prmResult)
        {
            if (OnSystemUnLockedOK != null)
            {
                OnSystemUnLockedOK(this, prmHouseNumber, prmRoomNumber, prmResult);
            }
        }
        /// <summary>
        /// Token ID and table ID are passed on as they are.
        /// </summary>
        private void RnblObj_OnTableExitEditMode(int prmHouseNumber, int prmRoomNumber, string prmTokenID, int prmTableID)
        {
            if (OnTableExitEditMode != null)
            {
                OnTableExitEditMode(this, prmHouseNumber, prmRoomNumber, prmTokenID, prmTableID);
            }
        }
        /// <summary>
        /// The reminder status is copied into the interface model before the event is raised.
        /// </summary>
        private void RnblObj_OnTempReminderMsgShow(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsTempReminderStatus prmTempReminderMsg)
        {
            if (OnTempReminderMsgShow != null)
            {
                clsTempReminderStatus tempReminderStatus = convertObjectTo<clsTempReminderStatus>(prmTempReminderMsg);
                OnTempReminderMsgShow(this, prmHouseNumber, prmRoomNumber, tempReminderStatus);
            }
        }
        /// <summary>
        /// The warning status is copied into the interface model before the event is raised.
        /// </summary>
        private void RnblObj_OnWarningMsgShow(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsWarningStatus prmWarningMsg)
        {
            if (OnWarningMsgShow != null)
            {
                clsWarningStatus clsWarningStatus = convertObjectTo<clsWarningStatus>(prmWarningMsg);
                OnWarningMsgShow(this, prmHouseNumber, prmRoomNumber, clsWarningStatus);

            }
        }
        /// <summary>
        /// Source and target are the same type, so the conversion gives subscribers a separate copy
        /// rather than the inner engine's instance.
        /// </summary>
        private void RnblObj_OnTouchReady(DalnoMex.ControllerInfo prmTouchControllerInfo)
        {
            if (OnTouchReady != null)
            {
                DalnoMex.ControllerInfo tochControllerInfo = convertObjectTo<DalnoMex.ControllerInfo>(prmTouchControllerInfo);
                OnTouchReady(this, tochControllerInfo);
            }
        }

        /// <summary>
        /// The unit settings object is copied into the interface type before the event is raised.
        /// </summary>
        private void RnblObj_OnUnitsChanged(int prmHouseNumber, int prmRoomNumber, ValbeTix.clsUnits prmUnits)
        {
            if (OnUnitsChanged != null)
            {
                clsUnits units = convertObjectTo<clsUnits>(prmUnits);
                OnUnitsChanged(this, prmHouseNumber, prmRoomNumber, units);
            }
        }

        /// <summary>
        /// The result enum is converted by value, and the error message string passes through
        /// unchanged.
        /// </summary>
        private void RnblObj_OnSendToAllStatus(int prmHouseNumber, ValbeTix.eRNBLResult prmResult, string prmErrMsg)
        {
            if (OnSendToAllStatus != null)
            {
                eRNBLResult result = convertObjectTo<eRNBLResult>(prmResult);
                OnSendToAllStatus(this, prmHouseNumber, result, prmErrMsg);
            }
        }


        #endregion

        #region RnblObj call methods with Callbacks

        /// <summary>
        /// 1)Function for Scaning the Volttron network searching for Controllers.
        /// 2)The scan will be performed with all of the houses in the installation.
        /// </summary>
        public void InitializeFarm()
        {
            rnblObj.InitializeFarm();
        }
        /// <summary>
        /// 1)Function for Scaning the Volttron network searching for Controllers.
        /// 2)The scan will be performed with the number of the houses that the prmNumberOfHouses received.
        /// </summary>
        /// <param name="prmNumberOfHouses"></param>
        public void InitializeFarm(int prmNumberOfHouses)
        {
            rnblObj.InitializeFarm(prmNumberOfHouses);
        }
        /// <summary>
        /// 1)Function for Scaning the Volttron network searching for Controllers.
        /// 2)The scan will be performed only with the houses that the houseNumbersToScan received.
        /// </summary>
        /// <param name="houseNumbersToScan"></param>
        public void InitializeFarm(List<int> houseNumbersToScan)
        {
            rnblObj.InitializeFarm(houseNumbersToScan);
        }
        /// <summary>
        /// Get the requested table from the requiested controller
        /// </summary>
        /// <param name="prmArgs"></param>
        public void GetTable(GetTableCallArguments prmArgs)
        {
            // The caller's callback is parked only when it is set, RequestID is non-empty, and no
            // request with that ID is still pending. With a duplicate ID the new callback is not
            // stored, and the reply goes to the callback already parked under that ID. With a null
            // or empty ID nothing is parked, and GetTable_Callback drops the reply.
            if (prmArgs.ResponseCallBack != null && !string.IsNullOrEmpty(prmArgs.RequestID) && !dicGetTableCallbacks.ContainsKey(prmArgs.RequestID))
            {
                dicGetTableCallbacks.TryAdd(prmArgs.RequestID, prmArgs.ResponseCallBack);
                // Clearing the delegate keeps it out of the JSON copy below. It also changes the
                // caller's argument object, which comes back with ResponseCallBack set to null.
                prmArgs.ResponseCallBack = null;
            }

            var args = convertObjectTo<ValbeTix.GetTableCallArguments>(prmArgs);

            // The copy always carries this class's handler, so the inner engine replies here and
            // the reply is routed back by RequestID.
            args.ResponseCallBack = GetTable_Callback;

            rnblObj.GetTable(args);
        }

        /// <summary>
        /// The parked callback is found by the RequestID the inner engine echoes back. The result
        /// enum is converted, the DataSet is passed as is, and then the entry is removed. For
        /// example, request "A1" is parked; the first reply for "A1" is delivered and the entry
        /// removed; a second reply for "A1" finds nothing and is ignored. If the caller's callback
        /// throws, the removal is not reached and the entry stays.
        /// </summary>
        private void GetTable_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID, DataSet prmdsData)
        {
            if (prmRequestID != null && dicGetTableCallbacks.ContainsKey(prmRequestID))
            {
                var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                dicGetTableCallbacks[prmRequestID](result, prmHouseNumber, prmRoomNumber, prmMenuID, prmRequestID, prmdsData);

                GetTableCallback getTableCallback;
                dicGetTableCallbacks.TryRemove(prmRequestID, out getTableCallback);
            }
        }

        /// <summary>
        /// Get Site Controllers info for generating Site Mapping/Layout
        /// </summary>
        /// <param name="prmArguments"></param>
        public void GetSiteControllersInfo(GetSiteControllersInfoCallArguments prmArguments)
        {
            // Same parking rules as GetTable. Here the property is spelled ResponseCallback, and a
            // duplicate RequestID again leaves the earlier callback in place.
            if (prmArguments.ResponseCallback != null && !string.IsNullOrEmpty(prmArguments.RequestID) && !dicGetSiteControllersInfoCallbacks.ContainsKey(prmArguments.RequestID))
            {
                dicGetSiteControllersInfoCallbacks.TryAdd(prmArguments.RequestID, prmArguments.ResponseCallback);
                prmArguments.ResponseCallback = null;
            }

            var args = convertObjectTo<ValbeTix.GetSiteControllersInfoCallArguments> (prmArguments);

            args.ResponseCallback = GetSiteControllersInfo_Callback;

            rnblObj.GetSiteControllersInfo(args);
        }
        /// <summary>
        /// Both the result enum and the house-status dictionary are converted; the dictionary's
        /// integer keys survive the JSON trip. The DataSet goes through unconverted.
        /// </summary>
        private void GetSiteControllersInfo_Callback(ValbeTix.eRNBLResult prmResult, string prmRequestID, DataSet prmdsData, Dictionary<int, ValbeTix.clsHouseStatus> prmHousesStatus)
        {
            if (prmRequestID != null && dicGetSiteControllersInfoCallbacks.ContainsKey(prmRequestID))
            {
                 var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                 var houseStatus = convertObjectTo<Dictionary<int, Velvono.Interfaces.Models.clsHouseStatus>>(prmHousesStatus);
                 dicGetSiteControllersInfoCallbacks[prmRequestID](result, prmRequestID, prmdsData, houseStatus);

                GetControllersSiteInfoCallback getSiteControllersInfoCallback;
                dicGetSiteControllersInfoCallbacks.TryRemove(prmRequestID, out getSiteControllersInfoCallback);
            }
        }

        /// <summary>
        /// Get Controller Status
        /// </summary>
        /// <param name="prmArguments"></param>
        public void GetControllerStatus(GetControllerStatusCallArguments prmArguments)
        {
            // Same parking rules as GetTable, using the ResponseCallBack property.
            if (prmArguments.ResponseCallBack != null && !string.IsNullOrEmpty(prmArguments.RequestID) && !dicGetControllerStatusCallbacks.ContainsKey(prmArguments.RequestID))
            {
                dicGetControllerStatusCallbacks.TryAdd(prmArguments.RequestID, prmArguments.ResponseCallBack);
                prmArguments.ResponseCallBack = null;
            }
            var args = convertObjectTo<ValbeTix.GetControllerStatusCallArguments>(prmArguments);

            args.ResponseCallBack = GetControllerStatus_Callback;

            rnblObj.GetControllerStatus(args);
        }
        /// <summary>
        /// The controller status is converted to the interface model before the parked callback is
        /// called. The entry is then removed, so later replies with this ID are dropped.
        /// </summary>
        private void GetControllerStatus_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, string prmRequestID, ValbeTix.clsControllerStatus prmControllerStatus)
        {
            if (prmRequestID != null && dicGetControllerStatusCallbacks.ContainsKey(prmRequestID))
            {
                var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                var controllerStatus = convertObjectTo<Velvono.Interfaces.Models.clsControllerStatus>(prmControllerStatus);
                dicGetControllerStatusCallbacks[prmRequestID](result, prmHouseNumber, prmRoomNumber, prmRequestID, controllerStatus);

                GetControllerStatusCallback getControllerStatusCallback;
                dicGetControllerStatusCallbacks.TryRemove(prmRequestID, out getControllerStatusCallback);
            }

        }

        /// <summary>
        /// Get Controller Layout - Controller Dic of Kind 1 and Switches the order that assigned to each of them at same menu
        /// </summary>
        /// <param name="prmArguments"></param>
        public void GetControllerLayout(GetControllerMenuLayoutCallArguments prmArguments)
        {
            // Same parking rules as GetTable. Callbacks for layout requests are kept in their own
            // dictionary, so a RequestID already used by another operation does not collide here.
            if (prmArguments.ResponseCallback != null && !string.IsNullOrEmpty(prmArguments.RequestID) && !dicGetControllerMenuAndLayoutCallbacks.ContainsKey(prmArguments.RequestID))
            {
                dicGetControllerMenuAndLayoutCallbacks.TryAdd(prmArguments.RequestID, prmArguments.ResponseCallback);
                prmArguments.ResponseCallback = null;
            }
            var args = convertObjectTo<ValbeTix.GetControllerMenuLayoutCallArguments>(prmArguments);

            args.ResponseCallback = GetControllerLayout_Callback;

            rnblObj.GetControllerLayout(args);
        }
        /// <summary>
        /// The menu item is converted before the call, and the entry is removed only after the
        /// caller's callback returns.
        /// </summary>
        private void GetControllerLayout_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, ValbeTix.clsMenuItem prmMenu, string prmRequestID)
        {
            if (prmRequestID != null && dicGetControllerMenuAndLayoutCallbacks.ContainsKey(prmRequestID))
            {
                var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                var menu = convertObjectTo<Velvono.Interfaces.Models.clsMenuItem>(prmMenu);
                dicGetControllerMenuAndLayoutCallbacks[prmRequestID](result, prmHouseNumber, prmRoomNumber, menu, prmRequestID);

                GetControllerMenuAndLayoutCallback getControllerMenuAndLayoutCallback;
                dicGetControllerMenuAndLayoutCallbacks.TryRemove(prmRequestID, out getControllerMenuAndLayoutCallback);
            }
        }


        /// <summary>
        /// Save Controller
        /// </summary>
        /// <param name="prmArguments"></param>
        public void Save(SaveCallArguments prmArguments)
        {
            // Same parking rules as GetTable. A save with no callback or no RequestID is still
            // sent, but no reply reaches the caller.
            if (prmArguments.ResponseCallback != null && !string.IsNullOrEmpty(prmArguments.RequestID) && !dicSaveCallbacks.ContainsKey(prmArguments.RequestID))
            {
                dicSaveCallbacks.TryAdd(prmArguments.RequestID, prmArguments.ResponseCallback);
                prmArguments.ResponseCallback = null;
            }

            var args = convertObjectTo<ValbeTix.SaveCallArguments>(prmArguments);

            args.ResponseCallback = Save_Callback;

            rnblObj.Save(args);
        }

        /// <summary>
        /// The callback receives the converted result together with house, room and menu IDs
        /// exactly as the inner engine sent them.
        /// </summary>
        private void Save_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID)
        {
            if (prmRequestID != null && dicSaveCallbacks.ContainsKey(prmRequestID))
            {
                var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                dicSaveCallbacks[prmRequestID](result, prmHouseNumber, prmRoomNumber, prmMenuID, prmRequestID);

                SaveCallback saveCallback;
                dicSaveCallbacks.TryRemove(prmRequestID, out saveCallback);
            }
        }

        /// <summary>
        /// Send To All feature with Table ID to send
        /// </summary>
        /// <param name="prmArguments"></param>
        public void SendToAll(SendToAllCallArguments prmArguments)
        {
            // Same parking rules as GetTable, using the SendToAll dictionary.
            if (prmArguments.ResponseCallback != null && !string.IsNullOrEmpty(prmArguments.RequestID) && !dicSendToAllCallbacks.ContainsKey(prmArguments.RequestID))
            {
                dicSendToAllCallbacks.TryAdd(prmArguments.RequestID, prmArguments.ResponseCallback);
                prmArguments.ResponseCallback = null;
            }

            var args = convertObjectTo<ValbeTix.SendToAllCallArguments>(prmArguments);

            args.ResponseCallback = SendToAll_Callback;

            rnblObj.SendToAll(args);
        }

        /// <summary>
        /// Only the callback parked under this RequestID is called. The separate OnSendToAllStatus
        /// event is raised through its own handler above.
        /// </summary>
        private void SendToAll_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID)
        {
            if (prmRequestID != null && dicSendToAllCallbacks.ContainsKey(prmRequestID))
            {
                var result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                dicSendToAllCallbacks[prmRequestID](result, prmHouseNumber, prmRoomNumber, prmMenuID, prmRequestID);

                SendToAllCallback sendToAllCallback;
                dicSendToAllCallbacks.TryRemove(prmRequestID, out sendToAllCallback);
            }
        }

        /// <summary>
        /// Cancel Send To All feature with Table ID to send
        /// </summary>
        /// <param name="prmArguments"></param>
        public void CancelSendToAll(CancelSendToAllCallArguments prmArguments)
        {
            // This does not touch dicSendToAllCallbacks. A parked SendToAll callback stays there
            // until the inner engine replies with its RequestID.
            var args = convertObjectTo<ValbeTix.CancelSendToAllCallArguments>(prmArguments);

            rnblObj.CancelSendToAll(args);
        }


        #endregion

        #region RnblObj call methods without Callbacks

        /// <summary>
        /// This function will do connection clean up, For example: disable COM port
        /// </summary>
        public void Dispose()
        {
            // Only the inner engine is disposed. Parked callbacks and the event handlers attached
            // in registerEvents are left as they are.
            rnblObj.Dispose();
        }
        /// <summary>
        /// This function will do connection clean up, For example: disable COM port
        /// </summary>
        public bool Shutdown()
        {
            // Returns the inner engine's own result.
            return rnblObj.Shutdown();
        }
        /// <summary>
        /// Re-Scan Networks to Search for systems
        /// </summary>
        public void ReScanFarm()
        {
            rnblObj.ReScanFarm();
        }
        public void ReScanFarm(int prmNumberOfHouses)
        {
            rnblObj.ReScanFarm(prmNumberOfHouses);
        }
        /// <summary>
        /// The house list and the all-houses flag are both passed through unchanged.
        /// </summary>
        public void ReScanFarm(List<int> houseNumbersToScan, bool prmIsAllHousesRescan)
        {
            rnblObj.ReScanFarm(houseNumbersToScan, prmIsAllHousesRescan);
        }
        /// <summary>
        /// Save Farm Houses: Save changes and remove houses from the farm that not exist in the received list
        /// </summary>
        /// <param name="houseNumbers"></param>
        public void SaveFarmHouses(List<int> houseNumbers)
        {
            // The house-number list is passed through as is.
            rnblObj.SaveFarmHouses(houseNumbers);
        }
        /// <summary>
        /// Check Validition - Return the permited values of the requested field
        /// </summary>
        /// <param name="prmArgs"></param>
        /// <returns></returns>
        public clsCheckValidationResult CheckValidition(CheckValidationCallArguments prmArgs)
        {
            // Both directions are converted: the arguments into the inner type, and the inner
            // result back into a new interface object.
            var args = convertObjectTo<ValbeTix.CheckValidationCallArguments>(prmArgs);

            return convertObjectTo<Velvono.Interfaces.Models.clsCheckValidationResult>(rnblObj.CheckValidition(args));
        }

        /// <summary>
        /// Get Min Max Range for current field - Return min max range of the requested field
        /// </summary>
        /// <param name="prmArgs"></param>
        /// <param name="prmUserUnitSettings"></param>
        /// <returns></returns>
        public clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments prmArgs, object prmUserUnitSettings)
        {
            // Only the arguments and the result are converted; prmUserUnitSettings is handed to
            // the inner engine as the same object.
            var args = convertObjectTo<ValbeTix.GetMinMaxCallArguments>(prmArgs);

            return convertObjectTo<Velvono.Interfaces.Models.clsNumricMinMaxValueObject>(rnblObj.GetMinMaxValue(args, prmUserUnitSettings));
        }

        /// <summary>
        /// This function returns the supporetd langauges by the dalrazo
        /// </summary>
        /// <returns></returns>
        public Dictionary<string, int> GetSupportedLanguages()
        {
            // The dictionary is returned without conversion.
            return rnblObj.GetSupportedLanguages();
        }
        /// <summary>
        /// Check the avaliable baud rates
        /// </summary>
        /// <returns></returns>
        public static List<string> GetAvailableBaudRates()
        {
            // Static, so it can be called before any engine is constructed.
            return ValbeTix.clsRNBLEngine.GetAvailableBaudRates();
        }
        /// <summary>
        /// Check the avaliable COM Ports
        /// </summary>
        /// <returns></returns>
        public static List<string> GetAvaliableComPorts()
        {
            return ValbeTix.clsRNBLEngine.GetAvaliableComPorts();
        }
        /// <summary>
        /// Run touch activity opertaion
        /// </summary>
        public void InitializeTouch()
        {
            // Forwards directly, with no arguments to convert.
            rnblObj.InitializeTouch();
        }
        /// <summary>
        /// Function that attemt to acknoldement changes in lighting controller.All mentioned active house with changes will be changed
        /// </summary>
        /// <param name="prmHouseNumber"></param>
        public void ConfirmSwitchChanges(int prmHouseNumber)
        {
            // The house number is passed through unchanged.
            rnblObj.ConfirmSwitchChanges(prmHouseNumber);
        }
        /// <summary>
        /// Attemt to acknoldement temp reminder message from GUI
        /// </summary>
        /// <param name="prmHouseNumber"></param>
        public void ConfirmTempReminder(int prmHouseNumber)
        {
            // Forwards the house number to the inner engine unchanged.
            rnblObj.ConfirmTempReminder(prmHouseNumber);
        }
        /// <summary>
        /// Attemt to acknoldement warning message from GUI
        /// </summary>
        /// <param name="prmHouseNumber"></param>
        public void ConfirmWarning(int prmHouseNumber)
        {
            // Forwards the house number to the inner engine unchanged.
            rnblObj.ConfirmWarning(prmHouseNumber);
        }
        /// <summary>
        /// Function for sending login request from GUI. Usually from system Notification means window.
        /// </summary>
        /// <param name="prmHouseNumber"></param>
        /// <param name="prmUserName"></param>
        /// <param name="prmPassword"></param>
        public void LogIn(int prmHouseNumber, string prmUserName, string prmPassword)
        {
            // The user name and password are passed straight to the inner engine without
            // conversion.
            rnblObj.LogIn(prmHouseNumber, prmUserName, prmPassword);
        }
        /// <summary>
        /// Function for sending system password request from GUI. Usually from system Notification means window.
        /// </summary>
        /// <param name="prmHouseNumber"></param>
        public void SystemLocked(int prmHouseNumber)
        {
            rnblObj.SystemLocked(prmHouseNumber);
        }
        public Task<Dictionary<int, clsSiteMapItem>> GetSiteMapping()
        {
            throw new NotSupportedException();
        }
        /// <summary>
        /// Run COM Test
        /// </summary>
        /// <param name="prmArguments"></param>
        public bool RunComTest(ComTestCallArguments prmArguments)
        {
            // The slot is cleared first, so a test started without a callback also stops later
            // replies from reaching an earlier test's callback. Since there is one slot, a second
            // test replaces the first test's callback. The slot is not cleared after a reply, so
            // every reply until the next RunComTest goes to the same callback.
            comTestCallback = null;
            if (prmArguments.ResponseCallBack != null)
            {
                comTestCallback = prmArguments.ResponseCallBack;
                prmArguments.ResponseCallBack = null;
            }

            var args = convertObjectTo<ValbeTix.ComTestCallArguments>(prmArguments);

            args.ResponseCallBack = RunComTest_Callback;

            // Returns the inner engine's boolean as is; the callback, if any, reports the outcome
            // separately.
            return rnblObj.RunComTest(args);
        }
        /// <summary>
        /// With an empty slot the reply is dropped. Otherwise the result enum and the test result
        /// are converted and passed on together with the house number.
        /// </summary>
        private void RunComTest_Callback(ValbeTix.eRNBLResult prmResult, int prmHouseNumber, ValbeTix.clsComTestResult prmComTestResult)
        {
            if (comTestCallback != null)
            {
                eRNBLResult result = convertObjectTo<Velvono.Interfaces.Models.eRNBLResult>(prmResult);
                comTestCallback(result, prmHouseNumber, convertObjectTo<Velvono.Interfaces.Models.clsComTestResult>(prmComTestResult));
            }
        }

        /// <summary>
        /// Get the history logs tables
        /// </summary>
        /// <param name="prmGetHistoryTablesCallArguments"></param>
        /// <returns>tableID,(settingID,settingValue)</returns>
        public Dictionary<int, Dictionary<int, string>> GetHistoryTables(GetHistoryTablesCallArguments prmGetHistoryTablesCallArguments)
        {
            // The returned nested dictionary is not converted, because both sides use plain
            // dictionaries.
            var args = convertObjectTo<ValbeTix.GetHistoryTablesCallArguments>(prmGetHistoryTablesCallArguments);

            return rnblObj.GetHistoryTables(args);
        }
        public Dictionary<string, string> GetHouseInfo(int prmHouseNumber)
        {
            // Returned without conversion.
            return rnblObj.GetHouseInfo(prmHouseNumber);
        }
        public DataTable GetHouseInfoDT(int prmHouseNumber)
        {
            // The DataTable is returned without conversion.
            return rnblObj.GetHouseInfoDT(prmHouseNumber);
        }

        #endregion

        /// <summary>
        /// Copies an object into another type by serializing it to JSON and reading it back.
        /// Properties are matched by name, and target properties with no match keep their defaults.
        /// The result is always a new object, never the input itself. With default settings, enums
        /// are written as numbers and so arrive matched by value.
        /// </summary>
        private T convertObjectTo<T>(Object prmObject)
        {
            return JsonConvert.DeserializeObject<T>(JsonConvert.SerializeObject(prmObject));
        }
        /// <summary>
        /// Holds the GUIConfig exactly as the caller passed it. Assigning it later does not change
        /// the copy the inner engine received at construction.
        /// </summary>
        public GUIConfig GUIConfigSet { get; set; }

        public bool CancelHouseScan()
        {
            throw new NotSupportedException();
        }
    }
}
