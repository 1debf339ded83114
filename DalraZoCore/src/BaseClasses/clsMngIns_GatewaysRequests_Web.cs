/*
 * Base gateway-request manager that declares the gateway events and holds process-wide managers in
 * static properties. It also offers virtual hooks for login, gateway registration, connection,
 * settings, responses and licensing. In this class the hooks do nothing or return null, so a
 * derived class has to override them to act. Init fills the static log, language and scheduler
 * references, starts the scheduler and stores the database manager. Each Raise method forwards a
 * gateway notification to the handlers subscribed to the matching event, and does nothing when
 * none are subscribed.
 */
using Newtonsoft.Json.Linq;
using Owin;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using LorviNor.Contract;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Web;
using DalraZo.Contract;
using DalraZo.Core.Enums;
using DalraZo.Helpers;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.ScheduledTasks;
using DalraZo.Helpers.Services;
using DalraZo.Core.Collect;
using System.Data.SqlClient;

namespace DalraZo.Core.BaseClasses
{
    public class clsMngIns_GatewaysRequests_Web
    {
        /// <summary>
        /// Signature shared by OnGatewayConnected and OnGatewayDisconnected; the flag reports
        /// whether gateway settings changed, and the disconnect raiser always passes false.
        /// </summary>
        public delegate void OnGatewayStateChangedEventHandler(clsMngIns_CommandHelpers prmCommandHelpers, bool prmIsChangedGatewaySettings);

        //================================================================================
        //Events
        public event clsRNBLAPI_Gateway.OnAlarmChangedEventHandler OnAlarmChanged;
        public event clsRNBLAPI_Gateway.OnControllerDTChangedEventHandler OnControllerDTChanged;
        public event clsRNBLAPI_Gateway.OnMenuChangeEventHandler OnMenuChange;
        public event clsRNBLAPI_Gateway.OnSystemNotificationEventHandler OnSystemNotification;
        public event clsRNBLAPI_Gateway.OnSystemStateChangedEventHandler OnSystemStateChanged;
        public event clsRNBLAPI_Gateway.OnTempReminderMsgShowEventHandler OnTempReminderMsgShow;
        public event clsRNBLAPI_Gateway.OnWarningMsgShowEventHandler OnWarningMsgShow;
        public event clsRNBLAPI_Gateway.OnSendToAllStatusEventHandler OnSendToAllStatus;
        public event OnGatewayStateChangedEventHandler OnGatewayConnected;
        public event OnGatewayStateChangedEventHandler OnGatewayDisconnected;
        public event clsRNBLAPI_Gateway.OnUnifiedDashboardDataChangedEventHandler OnUnifiedDashboardDataChanged;
        /// <summary>
        /// Uses the same delegate type as OnUnifiedDashboardDataChanged but keeps its own
        /// subscriber list, raised only by RaiseOnHouseDashboardDataChanged.
        /// </summary>
        public event clsRNBLAPI_Gateway.OnUnifiedDashboardDataChangedEventHandler OnHouseDashboardDataChanged;
        public event clsRNBLAPI_Gateway.OnControllerStatusChangedEventHandler OnControllerStatusChanged;
        public event clsRNBLAPI_Gateway.OnSetGeneratorProfileEventHandler OnSetGeneratorProfileChanged;
        /// <summary>
        /// Raised by RaiseOnSetCollectLogsEvent with collector event args and a list of
        /// data-collect log records.
        /// </summary>
        public event OnDataCollectStateChangedEventHandler OnDataCollectStateChangedEvent;
        //================================================================================
        //Props
        public static clsMngIns_Log LogManagerObj { get; private set; }
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; private set; }
        /// <summary>
        /// Static and publicly settable, so every caller reads the same instance; nothing in this
        /// class assigns it.
        /// </summary>
        public static clsMngIns_GatewaysRequests_Web Instace { get; set; }
        /// <summary>
        /// Assigned and started by Init; a second Init replaces the reference and starts the new
        /// scheduler as well.
        /// </summary>
        public static clsManager_ScheduledTasks ScheduledTasksManager { get; set; }
        public static Version AppVersion { get; set; }
        //================================================================================
        public virtual void Init(clsMngIns_Log prmLogManagerObj, clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj, clsManager_ScheduledTasks prmScheduledTasksManagerObj, clsMngIns_WebDB prmWebDBObj)
        {
            // These assignments write static properties, so calling Init on any instance changes
            // them for all instances.
            LogManagerObj = prmLogManagerObj;
            MultiLanguageManagerObj = prmMultiLanguageManagerObj;
            ScheduledTasksManager = prmScheduledTasksManagerObj;
            // Start runs on the passed scheduler at once; a null scheduler throws
            // NullReferenceException here, after the log and language managers are set and before
            // WebDBObj is stored.
            ScheduledTasksManager.Start();
            WebDBObj = prmWebDBObj;
        }

        /// <summary>
        /// The base version does nothing with the OWIN app builder; a subclass can register SignalR
        /// on it.
        /// </summary>
        public virtual void InitSignalr(IAppBuilder app)
        {

        }

        /// <summary>
        /// Instance-level, unlike the static managers; set by Init or assigned directly.
        /// </summary>
        public clsMngIns_WebDB WebDBObj { get; set; }

        /// <summary>
        /// All three current-user accessors return null in this class.
        /// </summary>
        public virtual clsFarmUser CurrUser { get { return null; } }
        public virtual clsGatewayConnections CurrUser_ConnectedGatewayObj { get { return null; } }
        public virtual dynamic CurrUser_ConnectedGatewayClient { get { return null; } }

        /// <summary>
        /// The base hooks from here to the licensing region are empty or return null, so calling
        /// them on this class has no effect.
        /// </summary>
        public virtual void CleanOldGatewayRequests()
        {
        }

        public virtual clsGatewayConnections RegisterGateway(clsGatewayInfo prmGatewayInfo, string prmConnectionId) { return null; }
        public virtual void UpdateGatewayInfo(string gatewayName, bool prmIsUpdateOnlyNetworkState) { }
        public virtual void RegisterGatewayInCentralWebServer(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
        }
        public virtual void SetGatewayDisconnected(clsGatewayInfo prmGatewayInfo, string prmSignalrConnectionID)
        {
        }
        public virtual void UpdateGatewayHouseScanStatus(string prmGatewayName, eSystemStates prmSystemState)
        {
        }

        /// <summary>
        /// The base returns null rather than a login result, so code calling this class directly
        /// gets null back.
        /// </summary>
        public virtual clsCheckLoginResult ConnectToGateway(clsFarmUser prmFarmUser, string prmGatewayCode, string prmGatewayAliasName, string prmLanguageName)
        {
            return null;
        }

        public virtual clsCheckLoginResult ConnectGatewayToPreviousVersionServer(clsGatewayInfo prmGatewayInfo, Contract.clsFarmConnection prmFarmConnection, clsFarmUser prmFarmUser, string prmLanguageName)
        {
            return null;
        }

        /// <summary>
        /// The analytics ID defaults to null and the native-app flag to false; the base returns
        /// null.
        /// </summary>
        public virtual clsCheckLoginResult Login(string prmUserName, string prmPassword, string prmLanguageName, string prmAnalyticsID = null, bool prmIsNativeAppLogin = false)
        {
            return null;
        }

        /// <summary>
        /// The account ID list defaults to null and the alias-availability flag to false; the base
        /// returns null.
        /// </summary>
        public virtual clsHelper_ServiceSaveReponse SaveGatewayInfo(clsGatewayInfo prmGatewayInfo, string prmGatewayCodeToRepalce, int prmUserID, List<int> prmLstAccountIDs = null, bool prmIsOnlyCheckIfGatewayAliasNameIsAvailable = false)
        {
            return null;
        }

        /// <summary>
        /// Takes the same trailing parameters as SaveGatewayInfo, including the alias-availability
        /// flag; the base returns null.
        /// </summary>
        public virtual clsHelper_ServiceSaveReponse SaveAlarmSettings(clsAlarmSettings prmAlarmSettingsObj, string prmGatewayCodeToRepalce, int prmUserID, List<int> prmLstAccountIDs = null, bool prmIsOnlyCheckIfGatewayAliasNameIsAvailable = false)
        {
            return null;
        }

        /// <summary>
        /// Generic over the response payload type; the base returns null at once without waiting.
        /// </summary>
        public virtual clsGatewayResponse<TResponse> WaitForGatewayReponse<TResponse>(clsGatewayConnections currGatewayObj, string prmRequestID)
        {
            return null;
        }

        /// <summary>
        /// The base ignores the gateway name and the response object.
        /// </summary>
        public virtual void SetResponse<TResponse>(string prmGatewayName, clsGatewayResponse<TResponse> prmGatewayResponseObj)
        {
        }
        public virtual object GetConnectedGatewayClient(clsGatewayConnections prmGateway)
        {
            return null;
        }

        #region Gateway API Wrapper

        #region Gateway 

        /// <summary>
        /// The gateway API wrappers return null in the base.
        /// </summary>
        public virtual string GetGatewayServerUrl(clsGatewayInfo prmGatewayInfo) { return null; }

        public virtual clsCommunicationStatus GetGatewayCommunicationStatus(clsCommunicationStatus prmGatewayCommStatusRequest)
        { return null; }

        #endregion
        #region License
        /// <summary>
        /// License parameters arrive as an enum-keyed dictionary of untyped values; both license
        /// calls return null here.
        /// </summary>
        public virtual clsLicenseInfo ActivateGatewayLicense(Dictionary<eLicenseParams, object > prmDicLicenseParams) { return null; }
        public virtual clsLicenseInfo CheckActiveGatewayLicense(Dictionary<eLicenseParams, object> prmDicLicenseParams) { return null; }
        #endregion

        #endregion


        #region Gateway Command Raisers

        /// <summary>
        /// Each raiser checks for subscribers, then invokes them synchronously on the calling
        /// thread in subscription order; with no subscribers the call does nothing.
        /// </summary>
        public virtual void RaiseOnAlarmChangedEvent(int prmHouseNumber, int prmRoomNumber, List<AlarmData> prmLsAlarm, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnAlarmChanged != null)
            {
                this.OnAlarmChanged(prmHouseNumber, prmRoomNumber, prmLsAlarm, prmCommandHelpers);
            }
        }

        /// <summary>
        /// Passes the collector event args and the log record list through unchanged to
        /// OnDataCollectStateChangedEvent.
        /// </summary>
        public virtual void RaiseOnSetCollectLogsEvent(SelleTor.Model.CollectorNotificationEventArgs prmEvent, List<clsDataCollectLogRecord> prmQueLogRecords)
        {
            if (this.OnDataCollectStateChangedEvent != null)
            {
                this.OnDataCollectStateChangedEvent(prmEvent, prmQueLogRecords);
            }
        }

        public virtual void RaiseOnTempReminderMsgShowEvent(int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnTempReminderMsgShow != null)
            {
                this.OnTempReminderMsgShow(prmHouseNumber, prmRoomNumber, prmTempReminderMsg, prmCommandHelpers);
            }
        }

        public virtual void RaiseOnWarningMsgShowEvent(int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnWarningMsgShow != null)
            {
                this.OnWarningMsgShow(prmHouseNumber, prmRoomNumber, prmWarningMsg, prmCommandHelpers);
            }
        }

        /// <summary>
        /// Carries a house number but no room number, together with a result code and an error
        /// message.
        /// </summary>
        public virtual void RaiseOnSendToAllStatusEvent(int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnSendToAllStatus != null)
            {
                this.OnSendToAllStatus(prmHouseNumber, prmResult, prmErrMsg, prmCommandHelpers);
            }
        }

        public virtual void RaiseOnControllerDTChangedEvent(int prmHouseNumber, int prmRoomNumber, clsOverviewStatus prmOverviewStatus, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnControllerDTChanged != null)
            {
                this.OnControllerDTChanged(prmHouseNumber, prmRoomNumber, prmOverviewStatus, prmCommandHelpers);
            }
        }

        public virtual void RaiseOnMenuChangeEvent(int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnMenuChange != null)
            {
                this.OnMenuChange(prmHouseNumber, prmRoomNumber, prmMenu, prmCommandHelpers);
            }
        }

        public virtual void RaiseOnSetGeneratorProfile(DataSet ds, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            // The null-conditional Invoke does the subscriber check and the call in one step,
            // reading the event field once.
            this.OnSetGeneratorProfileChanged?.Invoke(ds, prmCommandHelpers, prmGatewayRequest);
        }
        
        public virtual void RaiseOnSystemNotificationEvent(int prmHouseNumber, int prmRoomNumber, List<clsSystemNotification> prmLsNotification, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnSystemNotification != null)
            {
                this.OnSystemNotification(prmHouseNumber, prmRoomNumber, prmLsNotification, prmCommandHelpers);
            }
        }

        /// <summary>
        /// Passes only the new state and the helpers, with no house or room number.
        /// </summary>
        public virtual void RaiseOnSystemStateChangedEvent(eSystemStates prmEnumNewState, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnSystemStateChanged != null)
            {
                this.OnSystemStateChanged(prmEnumNewState, prmCommandHelpers);
            }

        }

        public virtual void RaiseOnGatewayConnectedEvent(clsMngIns_CommandHelpers prmCommandHelpers, bool prmIsChangedGatewaySettings)
        {
            if (this.OnGatewayConnected != null)
            {
                this.OnGatewayConnected(prmCommandHelpers, prmIsChangedGatewaySettings);
            }
        }

        public virtual void RaiseOnGatewayDisconnectedEvent(clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnGatewayDisconnected != null)
            {
                // Hard-codes false for the settings-changed flag, since this raiser takes no such
                // parameter.
                this.OnGatewayDisconnected(prmCommandHelpers, false);
            }
        }

        public virtual void RaiseOnUnifiedDashboardDataChanged(clsSiteControllersInfoResponse prmSiteControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            if (this.OnUnifiedDashboardDataChanged != null)
            {
                this.OnUnifiedDashboardDataChanged(prmSiteControllersInfo, prmCommandHelpers, prmGatewayRequest);
            }
        }

        /// <summary>
        /// Raises the house-level event, not OnUnifiedDashboardDataChanged, even though both take
        /// identical arguments.
        /// </summary>
        public virtual void RaiseOnHouseDashboardDataChanged(clsSiteControllersInfoResponse prmSiteControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest)
        {
            if (this.OnHouseDashboardDataChanged != null)
            {
                this.OnHouseDashboardDataChanged(prmSiteControllersInfo, prmCommandHelpers, prmGatewayRequest);
            }
        }

        public virtual void RaiseOnControllerStatusChangedEvent(int prmHouseNumber, int prmRoomNumber, clsControllerStatusResponse prmControllerStatusResponse, clsMngIns_CommandHelpers prmCommandHelpers)
        {
            if (this.OnControllerStatusChanged != null)
            {
                this.OnControllerStatusChanged(prmHouseNumber, prmRoomNumber, prmControllerStatusResponse, prmCommandHelpers);
            }
        }
        #endregion
    }
}
