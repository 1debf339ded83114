/*
 * Connects the gateway to up to two communication engines, a classic RNBL engine and an RNBL Next
 * engine, and sends each house's requests to the engine that reported it. InitController runs on a
 * background task: it checks for the communicator service, resets per-house state, splits the
 * requested houses between the engines by RNBL Next's site mapping, and starts or rescans each
 * engine. Engine events return through the private RNBLObj_ handlers. These fill the
 * house-to-engine map and the house workspaces, track readiness per engine, and re-raise the
 * gateway's static events. Each request method stores a fresh GUID with a null value, calls the
 * engine with a callback that fills it, then polls until a value arrives, ControllerStatus leaves
 * Ready, or a timeout passes.
 */
using Newtonsoft.Json;
using DalnoMex;
using Velvono.Interfaces;
using Velvono.Interfaces.Enums;
using Velvono.Interfaces.Models;
using RNBLNext.Interface;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Core.LittleBird;
using DalraZo.Helpers;
using eSaveCommndDataResult = DalraZo.Contract.Enums.eSaveCommndDataResult;

namespace DalraZo.Core
{
  //The implementation of RNBL Communication and all the internal functionality required 
  //to maintain normal operation of this library.
  public static class clsRNBLAPI_Gateway
  {
    /// <summary>
    /// Most gateway-level signatures mirror an engine event handled further down. They drop the
    /// sender engine and add the shared CommandHelpers, so subscribers can reach the house
    /// workspaces without touching the engines.
    /// </summary>
    public delegate void OnAlarmChangedEventHandler(int prmHouseNumber, int prmRoomNumber, List<Velvono.Interfaces.Models.AlarmData> prmLsAlarm, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnControllerDTChangedEventHandler(int prmHouseNumber, int prmRoomNumber, clsOverviewStatus prmOverviewStatus, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnControllerLockChangedEventHandler(int prmHouseNumber, int prmRoomNumber, bool prmIsLocked, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnControllerStatusChangedEventHandler(int prmHouseNumber, int prmRoomNumber, clsControllerStatusResponse prmControllerStatusResponse, clsMngIns_CommandHelpers prmCommandHelpers);

    /// <summary>
    /// Takes no arguments. initLittleBirdService raises it only after the register request has
    /// returned a response without throwing.
    /// </summary>
    public delegate void OnLittleBirdServiceRegisteredEventHandler();

    public delegate void OnMenuChangeEventHandler(int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnScanProgressEventHandler(int prmHouseNumber, int prmRoomNumber, clsHouseScan prmHouseScan, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnSendToAllStatusEventHandler(int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnSetGeneratorProfileEventHandler(DataSet prmDataSet, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest);

    public delegate void OnSiteControllersReadyEventHandler(Dictionary<int, clsControllerLayout> prmSiteControllers, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnSiteControllersInfoProgressEventHandler(DataSet prmControllersInfo, Dictionary<int, clsHouseStatus> prmHousesStatus);

    public delegate void OnSiteMappingChangeEventHandler(Dictionary<int, clsSiteMapItem> prmDicSiteMapping);

    public delegate void OnSystemNotificationEventHandler(int prmHouseNumber, int prmRoomNumber, List<clsSystemNotification> prmLsNotification, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnSystemStateChangedEventHandler(eSystemStates prmEnumNewState, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnTempReminderMsgShowEventHandler(int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg, clsMngIns_CommandHelpers prmCommandHelpers);

    public delegate void OnUnifiedDashboardDataChangedEventHandler(clsSiteControllersInfoResponse prmSiteControllersInfo, clsMngIns_CommandHelpers prmCommandHelpers, IGatewayRequest prmGatewayRequest);

    public delegate void OnUnitsChangedEventHandler(int prmHouseNumber, int prmRoomNumber, clsUnits prmUnits);

    public delegate void OnWarningMsgShowEventHandler(int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg, clsMngIns_CommandHelpers prmCommandHelpers);

    /// <summary>
    /// The classic engine. It is created in InitController when at least one requested house is
    /// assigned to it, and shut down, disposed and set to null when none is. CancelHouseScan and
    /// GetSiteControllersInfo prefer it over RNBLNextObj through the ?? operator.
    /// </summary>
    public static IRNBLEngine RNBLObj = null; //Singleton class model
    /// <summary>
    /// Created only when the communicator service is running. Its site mapping decides which
    /// requested houses go to which engine, and it is the only engine subscribed to
    /// OnSiteMappingChange.
    /// </summary>
    public static IRNBLEngine RNBLNextObj = null; //Singleton class model
    /// <summary>
    /// A separate classic engine used only by RunComTest. It is created on the first test with a
    /// 9600 baud serial configuration and then reused. Its GUIConfig keeps the COM port of that
    /// first call, while later calls pass their own port through ComTestCallArguments.
    /// </summary>
    private static IRNBLEngine runComTestRNBLObj;
    // hold true only if RNBLNextObj init was started
    private static bool isRNBLNextObjInitialized = false;
    // hold true only if RNBLObj init is complete
    public static bool IsRNBLInitialized { get; set; } = false;
    /// <summary>
    /// Backing field for ControllerStatus. Several threads read and write it: engine event
    /// handlers, InitController's task and every wait loop.
    /// </summary>
    private static eSystemStates _controllerStatus;
    /// <summary>
    /// Written by RunComTest_Callback. RunComTest resets it to null before starting a test, so
    /// WaitForRunComTestToBeReady treats any non-null value as that test's result.
    /// </summary>
    private static clsComTestResult comTestResult = null; //Singleton class model
    /// <summary>
    /// SetLittleBirdHousesData replaces it as a whole, keyed by house number. GetCommandData reads
    /// it to overlay bin feed levels onto the feed inventory table of the main tables.
    /// </summary>
    public static Dictionary<int, clsHouseItem> DicLittleBirdHousesData = new Dictionary<int, clsHouseItem>();
    public static clsMngIns_Log LogManagerObj;
    /// <summary>
    /// Holds one IsReady flag per engine. InitController recreates it on every run, initRNBLEngine
    /// and rescanRNBLEngine add their engine with the flag cleared, and the state and site-ready
    /// handlers set it. isAllRNBLEnginesReady reads it to decide when gateway events are forwarded.
    /// </summary>
    private static ConcurrentDictionary<IRNBLEngine, clsRNBLRuntimeInfo> DicRNBLEnginesRuntimeInfo { get; set; }
    public static string GatewayCode { get; set; }
    public static eHouseType GatewayType { get; set; }
    public static clsMngIns_CommandHelpers CommandHelpers { get; set; }
    public static DataTable MainScreenMDT { get; set; }
    public static List<string> AvailableBaudRates { get; set; }
    public static List<string> AvaliableComPorts { get; set; }
    /// <summary>
    /// Set to NEW at the start of each InitController and afterwards to whatever state any engine
    /// reports. Every WaitFor…RequestToBeReady loop keeps polling only while this equals Ready, so
    /// any other state ends the wait early.
    /// </summary>
    public static eSystemStates ControllerStatus { get => _controllerStatus; set => _controllerStatus = value; }
    /// <summary>
    /// Event raised when alarm changes
    /// </summary>
    public static event OnAlarmChangedEventHandler OnAlarmChanged;

    /// <summary>
    /// Event raised when controller datetime changes.
    /// </summary>
    public static event OnControllerDTChangedEventHandler OnControllerDTChanged;

    /// <summary>
    /// Event raised when controller lock changes.
    /// </summary>
    public static event OnControllerLockChangedEventHandler OnControllerLockChanged;

    /// <summary>
    /// Event raised when menu changes.
    /// </summary>
    public static event OnMenuChangeEventHandler OnMenuChange;

    /// <summary>
    /// Event raised when system notification is given
    /// </summary>
    public static event OnSystemNotificationEventHandler OnSystemNotification;

    /// <summary>
    /// Event raised when the static state of the library has been updated.
    /// </summary>
    public static event OnSystemStateChangedEventHandler OnSystemStateChanged;

    /// <summary>
    /// Event raised when termperature reminder message should be displayed on UI.
    /// </summary>
    public static event OnTempReminderMsgShowEventHandler OnTempReminderMsgShow;

    /// <summary>
    /// Event raised when warning message should be displayed on UI.
    /// </summary>
    public static event OnWarningMsgShowEventHandler OnWarningMsgShow;

    /// <summary>
    /// Event raised when site controllers are ready
    /// </summary>
    public static event OnSiteControllersReadyEventHandler OnSiteControllersReady;

    /// <summary>
    /// Event raised when unit channges
    /// </summary>
    public static event OnUnitsChangedEventHandler OnUnitsChanged;

    /// <summary>
    /// Event raised when house scan progresses
    /// </summary>
    public static event OnScanProgressEventHandler OnScanProgress;

    /// <summary>
    /// Event raised when site mapping changes
    /// </summary>
    public static event OnSiteMappingChangeEventHandler OnSiteMappingChange;

    /// <summary>
    /// Event raised when little Bird service register
    /// </summary>
    public static event OnLittleBirdServiceRegisteredEventHandler OnLittleBirdServiceRegistered;

    /// <summary>
    /// Event raised when get site controller
    /// </summary>
    public static event OnSiteControllersInfoProgressEventHandler OnSiteControllersInfoProgress;

    /// <summary>
    /// Event raised when SendToAll method give error response
    /// </summary>
    public static event OnSendToAllStatusEventHandler OnSendToAllStatus;

    /// <summary>
    /// ConcurrentDictionary that hold get command data GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsResponseCommandData> DicActiveGetCommandRequests { get; set; }

    /// <summary>
    /// ConcurrentDictionary that hold get menu data GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsMenuItem> DicActiveGetMenuRequests { get; set; }

    /// <summary>
    /// ConcurrentDictionary that hold get site controllers info GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsSiteControllersInfoResponse> DicActiveGetSiteControllersInfoRequests { get; set; }

    /// <summary>
    /// ConcurrentDictionary that hold save request GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsResponseSaveData> DicActiveSaveRequests { get; set; }

    /// <summary>
    /// ConcurrentDictionary that hold sendToAll request GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsResponseSaveData> DicActiveSendToAllRequests { get; set; }

    /// <summary>
    /// ConcurrentDictionary that hold getControllerStatus request GUID and data
    /// </summary>
    public static ConcurrentDictionary<string, clsControllerStatusResponse> DicActiveGetControllerStatusRequests { get; set; }
    /// <summary>
    /// ConcurrentDictionary that Link between house number and RNBL Library interface instance object
    /// </summary>
    public static ConcurrentDictionary<int, IRNBLEngine> DicRNBLObjectsByHouseNumber { get; set; }

    /// <summary>
    /// true when first SignalrUser sign
    /// </summary>
    public static bool IsFirstSignalrUserConnected { get; set; }

    /// <summary>
    /// List of system notification that hold before first signalrUser connected
    /// </summary>
    public static List<clsSystemNotification> LstTempSystemNotification { get; set; }

    /// <summary>
    /// Set by CheckIsCommunicationServiceRunning. Only the Running value brings RNBL Next into use,
    /// and it also switches the classic engine from serial port to communicator-service mode.
    /// </summary>
    public static clsGatewayInfo.eCommunicationServiceStatus CommunicationServiceStatus { get; set; }

    /// <summary>
    /// Trun true on 'InitController' start
    /// Trun false when 'InitController' ends
    /// </summary>
    public static bool IsInitControllerInProgress { get; set; }

    /// <summary>
    /// Trun true when a house scan starts
    /// Trun false when all engines are ready or the house scan timed out
    /// </summary>
    public static bool IsHouseScanInProgress { get; set; }

    public static void SetControllerToReadyState()
    {
    }

    /// <summary>
    /// Check if communication service is running.
    /// </summary>
    public static void CheckIsCommunicationServiceRunning()
    {
      // The configured service executable only has to exist on disk to count as configured. If it
      // is missing, the status is Not_Configured and no process polling is done.
      CommunicationServiceStatus = File.Exists(clsMngStat_AppSettings.CommunicatorServiceExeName) ? clsGatewayInfo.eCommunicationServiceStatus.Configured_NotRunning : clsGatewayInfo.eCommunicationServiceStatus.Not_Configured;

      if (CommunicationServiceStatus == clsGatewayInfo.eCommunicationServiceStatus.Configured_NotRunning)
      {
        // Counts the failed process lookups. The do/while always checks at least once, even when
        // the configured number of tries is zero or less.
        var check_Tries = 0;
        // Running processes are matched by the executable's file name without its folder or
        // extension.
        var serviceName = Path.GetFileNameWithoutExtension(clsMngStat_AppSettings.CommunicatorServiceExeName);

        // Stops at the first lookup that finds a process. Otherwise it sleeps after every miss,
        // including the last one. With 3 tries and a 500 ms interval, a service that never starts
        // costs about 1.5 s and the status stays Configured_NotRunning.
        do
        {
          var adminProcesses = Process.GetProcessesByName(serviceName);
          var isServiceRunning = adminProcesses.Length > 0;

          if (isServiceRunning)
          {
            CommunicationServiceStatus = clsGatewayInfo.eCommunicationServiceStatus.Running;
            break;
          }
          ++check_Tries;
          Thread.Sleep(clsMngStat_AppSettings.CheckIfCommunicatorServiceIsRunningIntervalInMilliseconds);
        } while (check_Tries < clsMngStat_AppSettings.NumberOfTimesToCheckIfCommunicatorServiceIsRunning);
      }
    }

    /// <summary>
    /// CancelHouseScan
    /// </summary>
    public static bool CancelHouseScan()
    {
      // Asks only one engine to cancel: the classic engine when it exists, otherwise RNBL Next.
      // Returns false when neither engine exists.
      IRNBLEngine currRNBLEngineObj = RNBLObj ?? RNBLNextObj;
      return currRNBLEngineObj != null && currRNBLEngineObj.CancelHouseScan();
    }

    /// <summary>
    /// InitController
    /// </summary>
    public static void InitController(string prmGatewayAliasName, string prmComPort, string prmGlobalFolderAvailbleForWritingFiles, string prmRNBLWorkingFolder, string prmProtocolInboxFolder, string prmProtocolOutboxFolder, string prmProtocolErrorFolder, string prmProtocolCompleteFolder, string prmGatewayInboxFolder, string prmGatewayOutboxFolder, string prmGatewayErrorFolder, string prmGatewayCompleteFolder, int prmBaudrate, Dictionary<int, string> prmDicHouseNumbersToScan, eHouseType prmFarmType, bool prmIsOfflineCommunication, Dictionary<string, string> prmDicRNBLAppSettings, bool prmIsAllHousesRescan)
    {
      // Calls made while an initialization is still running, or with a null or empty house list,
      // return at once and do nothing. The real work happens on a background task, so this method
      // returns before any engine has started.
      if (!IsInitControllerInProgress && prmDicHouseNumbersToScan != null && prmDicHouseNumbersToScan.Count > 0)
      {
        IsInitControllerInProgress = true;
        // The task returned for the async lambda is not kept, so failures show up only through the
        // catch block below, which logs them. The finally block resets the progress flag when the
        // lambda ends.
        Task.Factory.StartNew(async () =>
        {
          try
          {
            LogManagerObj.AddInfoMessageToAllLogs("clsRNBLAPI_Gateway.InitController => start");
            IsInitControllerInProgress = true;
            // Collects the houses for the classic engine. It is filled from the site mapping, or
            // with every requested house when the communicator service is not running.
            Dictionary<int, string> dicRNBLHousesToScan = new Dictionary<int, string>();
            // Blocks this background thread for up to the number of tries times the interval while
            // it looks for the service process.
            CheckIsCommunicationServiceRunning();
            // Recreated on every run, so readiness from an earlier scan is forgotten. Only the
            // engines started or rescanned below take part in the next all-ready check.
            DicRNBLEnginesRuntimeInfo = new ConcurrentDictionary<IRNBLEngine, clsRNBLRuntimeInfo>();

            // init CommandHelpers of house workspace
            if (CommandHelpers == null)
            {
              // Created once and kept across later initializations. Subscribers receive this same
              // instance with every forwarded event.
              CommandHelpers = new clsMngIns_CommandHelpers(LogManagerObj);
            }

            // delete house workspace if exists
            if (CommandHelpers.DicHouseWorkSpaces == null)
            {
              // The workspace map is created on the first run only. Later runs reset it either
              // fully or per house.
              CommandHelpers.DicHouseWorkSpaces = new ConcurrentDictionary<int, clsMngIns_HouseWorkSpace>();
            }
            else if (prmIsAllHousesRescan)
            {
              // A full rescan drops every workspace. OnSiteControllersReady rebuilds them as the
              // engines report their houses.
              CommandHelpers.DicHouseWorkSpaces.Clear();
            }
            else
            {
              // A partial rescan removes only the requested houses. For example, with workspaces
              // for houses 1, 2 and 3, a rescan of {2} keeps 1 and 3 untouched.
              foreach (int currHouseNumber in prmDicHouseNumbersToScan.Keys)
              {
                clsMngIns_HouseWorkSpace houseWorkSpaceObj;
                CommandHelpers.DicHouseWorkSpaces.TryRemove(currHouseNumber, out houseWorkSpaceObj);
              }
            }

            //init DicRNBLObjectsByHouseNumber
            if (DicRNBLObjectsByHouseNumber == null)
            {
              // The house-to-engine map routes every per-house request. It is created on the first
              // run only.
              DicRNBLObjectsByHouseNumber = new ConcurrentDictionary<int, IRNBLEngine>();
            }
            else if (prmIsAllHousesRescan) //delete DicRNBLObjectsByHouseNumber when rescan all houses 
            {
              // After this clear, every per-house request is denied or returns null until
              // OnSiteControllersReady re-adds the houses.
              DicRNBLObjectsByHouseNumber.Clear();
            }
            else //delete DicRNBLObjectsByHouseNumber only for scanned houses if rescan
            {
              // Removing the rescanned houses lets OnSiteControllersReady assign them again. That
              // handler adds a house only when it is missing, so a house left in the map would
              // stay with its old engine.
              foreach (int currHouseNumber in prmDicHouseNumbersToScan.Keys)
              {
                IRNBLEngine rnblObj;
                DicRNBLObjectsByHouseNumber.TryRemove(currHouseNumber, out rnblObj);
              }
            }

            // Every wait loop stops polling as soon as the state is not Ready, so callers already
            // waiting fall out of their loops.
            ControllerStatus = eSystemStates.NEW;
            //Singleton class model - gateway don't support multiple instancess of IRNBLEngine
            DicActiveGetCommandRequests = new ConcurrentDictionary<string, clsResponseCommandData>();
            DicActiveGetMenuRequests = new ConcurrentDictionary<string, clsMenuItem>();
            DicActiveGetSiteControllersInfoRequests = new ConcurrentDictionary<string, clsSiteControllersInfoResponse>();
            DicActiveSaveRequests = new ConcurrentDictionary<string, clsResponseSaveData>();
            DicActiveSendToAllRequests = new ConcurrentDictionary<string, clsResponseSaveData>();
            DicActiveGetControllerStatusRequests = new ConcurrentDictionary<string, clsControllerStatusResponse>();

            //Call RNBL's InitializeFarm 
            if (!IsRNBLInitialized)
            {
              // Runs only while no engine has been initialized, for example on the first call or
              // after Shutdown. In that case both existing engines are shut down before being
              // disposed, so the code below builds fresh ones.
              MainScreenMDT = clsRNBLAPI.GetMainScreenMDT();
              if (RNBLNextObj != null)
              {
                RNBLNextObj.Shutdown();
                RNBLNextObj.Dispose();
                RNBLNextObj = null;
              }
              if (RNBLObj != null)
              {
                RNBLObj.Shutdown();
                RNBLObj.Dispose();
                RNBLObj = null;
              }
            }
            // RNBL Next takes part only when the communicator service process was found. Otherwise
            // every requested house goes to the classic engine.
            if (CommunicationServiceStatus == clsGatewayInfo.eCommunicationServiceStatus.Running)
            {
              GUIConfig guiObjRNBLNext = new GUIConfig();
              guiObjRNBLNext.AppSettingsDictionary = prmDicRNBLAppSettings;
              guiObjRNBLNext.COM_PORT = prmComPort;
              guiObjRNBLNext.WorkingFolder = prmRNBLWorkingFolder;
              guiObjRNBLNext.Baudrate = prmBaudrate;
              guiObjRNBLNext.ProtocolInboxFolder = prmProtocolInboxFolder;
              guiObjRNBLNext.ProtocolOutboxFolder = prmProtocolOutboxFolder;
              guiObjRNBLNext.ProtocolErrorFolder = prmProtocolErrorFolder;
              guiObjRNBLNext.ProtocolCompleteFolder = prmProtocolCompleteFolder;
              guiObjRNBLNext.GatewayInboxFolder = prmGatewayInboxFolder;
              guiObjRNBLNext.GatewayOutboxFolder = prmGatewayOutboxFolder;
              guiObjRNBLNext.GatewayErrorFolder = prmGatewayErrorFolder;
              guiObjRNBLNext.GatewayCompleteFolder = prmGatewayCompleteFolder;
              guiObjRNBLNext.IsOfflineCommunication = prmIsOfflineCommunication;
              guiObjRNBLNext.FarmType = prmFarmType;
              // RNBL Next always talks over TCP. The classic engine's transport is chosen further
              // down.
              guiObjRNBLNext.CommunicationType = eCommType.Tcp;

              // create RNBL Next engine if missing - need to prevent NullReferenceException when calling RNBLNextObj.GetSiteMapping
              if (RNBLNextObj == null)
              {
                // The RNBL Next engine is built without a house list. Only the site-mapping
                // handler is attached here, and the other nine handlers are attached later by
                // initRNBLEngine. Clearing the flag makes sure that initRNBLEngine runs for this
                // new instance.
                RNBLNextObj = new RNBLNext.Interface.clsRNBLEngine(eInterfaceConfiguration.Unique, guiObjRNBLNext);
                RNBLNextObj.OnSiteMappingChange += RNBLNextObj_OnSiteMappingChange;
                isRNBLNextObjInitialized = false;
              }
              
              // The mapping is keyed by house number. A null or empty mapping leaves both split
              // dictionaries empty, so every requested house goes to RNBL Next through the loop
              // below.
              Dictionary<int, clsSiteMapItem> dicSiteMapping = await RNBLNextObj.GetSiteMapping();
              Dictionary<int, string> dicHousesToScan = new Dictionary<int, string>();
              if (dicSiteMapping != null && dicSiteMapping.Count > 0)
              {
                // Only requested houses are split. For example, mapping {1: ELEMENT, 2: another
                // type, 5: PIGGUARD} with requested {1, 2, 3} gives classic {2} and Next {1}.
                // House 5 is ignored and house 3 is added by the loop below.
                dicRNBLHousesToScan = dicSiteMapping.Where(site => !isUseRNBLNextEngine(site.Value.HouseType) && prmDicHouseNumbersToScan.ContainsKey(site.Key)).ToDictionary(site => site.Key, site => string.Empty);
                dicHousesToScan = dicSiteMapping.Where(site => isUseRNBLNextEngine(site.Value.HouseType) && prmDicHouseNumbersToScan.ContainsKey(site.Key)).ToDictionary(site => site.Key, site => string.Empty);
              }
              //add the rest of houses to scan using RNBL Next
              foreach (int currHouseNumber in prmDicHouseNumbersToScan.Keys)
              {
                if (!dicRNBLHousesToScan.ContainsKey(currHouseNumber) && !dicHousesToScan.ContainsKey(currHouseNumber))
                {
                  dicHousesToScan.Add(currHouseNumber, string.Empty);
                }
              }
              if (dicHousesToScan.Count > 0)
              {
                // The first initialization of the Next engine, or any run after Shutdown has
                // cleared IsRNBLInitialized, goes through initRNBLEngine. Later runs rescan the
                // same instance, which avoids attaching its event handlers a second time.
                if (!IsRNBLInitialized || !isRNBLNextObjInitialized)
                {
                  // Set before the init task starts, so the next InitController call takes the
                  // rescan branch for this engine.
                  isRNBLNextObjInitialized = true;
                  initRNBLEngine(RNBLNextObj, guiObjRNBLNext, dicHousesToScan.Keys.ToList());
                }
                else
                {
                  rescanRNBLEngine(RNBLNextObj, dicHousesToScan.Keys.ToList(), prmIsAllHousesRescan);
                }
              }
            }
            else
            {
              // Without the communicator service, the site mapping is not consulted and every
              // requested house goes to the classic engine.
              dicRNBLHousesToScan = prmDicHouseNumbersToScan;
            }

            //using RNBL Housese
            if (dicRNBLHousesToScan.Count > 0)
            {
              // Unlike the Next configuration, the classic one also carries the global writable
              // folder and the gateway alias as the farm name.
              GUIConfig guiObj = new GUIConfig();
              guiObj.AppSettingsDictionary = prmDicRNBLAppSettings;
              guiObj.COM_PORT = prmComPort;
              guiObj.WorkingFolder = prmRNBLWorkingFolder;
              guiObj.GlobalFolderAvailbleForWritingFiles = prmGlobalFolderAvailbleForWritingFiles;
              guiObj.Baudrate = prmBaudrate;
              guiObj.FarmName = prmGatewayAliasName;
              guiObj.ProtocolInboxFolder = prmProtocolInboxFolder;
              guiObj.ProtocolOutboxFolder = prmProtocolOutboxFolder;
              guiObj.ProtocolErrorFolder = prmProtocolErrorFolder;
              guiObj.ProtocolCompleteFolder = prmProtocolCompleteFolder;
              guiObj.GatewayInboxFolder = prmGatewayInboxFolder;
              guiObj.GatewayOutboxFolder = prmGatewayOutboxFolder;
              guiObj.GatewayErrorFolder = prmGatewayErrorFolder;
              guiObj.GatewayCompleteFolder = prmGatewayCompleteFolder;
              guiObj.IsOfflineCommunication = prmIsOfflineCommunication;
              guiObj.FarmType = prmFarmType;

              // The classic engine uses the communicator service when it is running, and the
              // serial port otherwise.
              if (CommunicationServiceStatus == clsGatewayInfo.eCommunicationServiceStatus.Running)
              {
                guiObj.CommunicationType = eCommType.CommunicatorService;
              }
              else
              {
                guiObj.CommunicationType = eCommType.SerialPort;
              }

              if (RNBLObj == null)
              {
                // A new classic engine receives the house list both in its constructor and in
                // InitializeFarm. An existing one is only rescanned, because its handlers are
                // already attached.
                RNBLObj = new RNBLEngine.clsRNBLEngine(eInterfaceConfiguration.Unique, guiObj, dicRNBLHousesToScan.Keys.ToList());
                initRNBLEngine(RNBLObj, guiObj, dicRNBLHousesToScan.Keys.ToList());
              }
              else
              {
                rescanRNBLEngine(RNBLObj, dicRNBLHousesToScan.Keys.ToList(), prmIsAllHousesRescan);
              }
            }
            //no houses found in mapping with RNBL Houses
            else if (RNBLObj != null)
            {
              // When no requested house is assigned to the classic engine, an existing classic
              // engine is shut down, disposed and set to null.
              RNBLObj.Shutdown();
              RNBLObj.Dispose();
              RNBLObj = null;
            }

            // Registration runs right after the engines' tasks are started. The engines may still
            // be scanning at this point.
            initLittleBirdService();

            LogManagerObj.AddInfoMessageToAllLogs("clsRNBLAPI_Gateway.InitController => end");
          }
          catch (Exception ex)
          {
            LogManagerObj.AddExceptionMessageToLog(ex, "clsRNBLAPI_Gateway.InitController");
          }
          finally
          {
            // Runs whether or not an exception occurred, so a failed run does not block later
            // InitController calls.
            IsInitControllerInProgress = false;
          }
        });
      }
    }

    /// <summary>
    /// Initialize little bird service
    /// </summary>
    private static void initLittleBirdService()
    {
      // Registration is skipped when the URL is blank or not a well-formed URI. Both relative and
      // absolute forms are accepted.
      if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.LittleBirdRegisterListenerUrl) && Uri.IsWellFormedUriString(clsMngStat_AppSettings.LittleBirdRegisterListenerUrl, System.UriKind.RelativeOrAbsolute))
      {
        try
        {
          // Sends a GET request whose query holds request=register and the local web app port as
          // the host value. The response body is read and thrown away.
          HttpWebRequest request = (HttpWebRequest)WebRequest.Create(string.Format("{0}?request=register&host={1}", clsMngStat_AppSettings.LittleBirdRegisterListenerUrl, clsMngStat_AppSettings.LocalWepAppPortNumber));
          HttpWebResponse response = (HttpWebResponse)request.GetResponse();

          using (StreamReader stream = new StreamReader(response.GetResponseStream()))
          {
            stream.ReadToEnd();
          }

          // Reached only when GetResponse did not throw. HttpWebRequest throws a WebException for
          // non-success status codes, so in that case the event is not raised.
          if (OnLittleBirdServiceRegistered != null)
          {
            OnLittleBirdServiceRegistered();
          }
        }
        catch (Exception ex)
        {
          // Errors are logged and not rethrown, so a registration failure does not stop
          // InitController.
          LogManagerObj.AddExceptionMessageToLog(ex, string.Format("initLittleBirdService => LittleBirdRegisterListenerUrl = {0}", clsMngStat_AppSettings.LittleBirdRegisterListenerUrl));
        }
      }
    }

    /// <summary>
    /// The function set the little bird data from the request
    /// </summary>
    /// <param name="prmHousesData"></param>
    public static void SetLittleBirdHousesData(clsLittleBirdHousesData prmHousesData)
    {
      // A new dictionary replaces the old one, so a null or empty input removes all bin data that
      // GetCommandData would otherwise overlay.
      DicLittleBirdHousesData = new Dictionary<int, clsHouseItem>();

      if (prmHousesData != null && prmHousesData.LstHouses != null && prmHousesData.LstHouses.Count > 0)
      {
        foreach (clsHouseItem currHouse in prmHousesData.LstHouses)
        {
          // If the input repeats a house number, the first occurrence wins and later ones are
          // skipped.
          if (!DicLittleBirdHousesData.ContainsKey(currHouse.HouseNaumber))
          {
            // The bin lookup is built on the input house object itself, so the caller's objects
            // are changed.
            currHouse.DicBins = new Dictionary<int, clsBinItem>();

            if (currHouse.LstBins != null && currHouse.LstBins.Count > 0)
            {
              foreach (clsBinItem currBin in currHouse.LstBins)
              {
                // If a house repeats a bin number, the first bin with that number wins.
                if (!currHouse.DicBins.ContainsKey(currBin.BinNumber))
                {
                  currHouse.DicBins.Add(currBin.BinNumber, currBin);
                }
              }
            }

            DicLittleBirdHousesData.Add(currHouse.HouseNaumber, currHouse);
          }
        }
      }
    }

    /// <summary>
    /// Check if house use RNBL Next engine
    /// </summary>
    /// <param name="prmControllerType">controller type</param>
    /// <returns>true if use RNBL Next</returns>
    private static bool isUseRNBLNextEngine(ControllerType prmControllerType)
    {
      // Exactly five controller types are served by RNBL Next. Any other type goes to the classic
      // engine when it appears in the site mapping.
      bool isUseRNBLNext = false; //holds returned value
      // the Element family that RNBL Next serves (its virtual table reports ELEMENT, PIGGUARD and SUPERGUARD)
      if (prmControllerType == ControllerType.MasterEA10_ECI || prmControllerType == ControllerType.EA10_ECI
        || prmControllerType == ControllerType.ELEMENT || prmControllerType == ControllerType.PIGGUARD || prmControllerType == ControllerType.SUPERGUARD)
      {
        isUseRNBLNext = true;
      }
      return isUseRNBLNext;
    }

    /// <summary>
    /// Check if all rnbl engines are ready
    /// </summary>
    /// <returns>return true if all RNBL Engine state are 'Idle'</returns>
    private static bool isAllRNBLEnginesReady()
    {
      // Starts as false, so a null or empty runtime map counts as not ready even though no engine
      // is waiting. For example, with two engines where only one is ready, the result is false.
      bool isAllRNBLEnginesReady = false; //holds returned value
      
      if (DicRNBLEnginesRuntimeInfo != null && DicRNBLEnginesRuntimeInfo.Count > 0)
      {
        if (!DicRNBLEnginesRuntimeInfo.Any(runtimeInfo => runtimeInfo.Value.IsReady == false))
        {
          isAllRNBLEnginesReady = true;
        }
      }
      
      return isAllRNBLEnginesReady;
    }

    /// <summary>
    /// Start RNBL Engine initialize in a new task
    /// </summary>
    /// <param name="prmRNBLEngine">RNBL Engine</param>
    /// <param name="prmGuiObj">GUI Configuration</param>
    /// <param name="prmLstHouseNumbersToScan">List of house that should be scanned</param>
    private static void initRNBLEngine(IRNBLEngine prmRNBLEngine, GUIConfig prmGuiObj, List<int> prmLstHouseNumbersToScan)
    {
      // Runs on its own task so InitController does not block on the farm initialization.
      Task.Factory.StartNew(() =>
      {
        try
        {
          // The engine's entry is added if missing, and its flag is cleared so readiness reflects
          // this initialization.
          if (!DicRNBLEnginesRuntimeInfo.ContainsKey(prmRNBLEngine))
          {
            DicRNBLEnginesRuntimeInfo.TryAdd(prmRNBLEngine, new clsRNBLRuntimeInfo());
          }
          DicRNBLEnginesRuntimeInfo[prmRNBLEngine].IsReady = false;

          // Nine handlers are attached every time this runs, and nothing here detaches them.
          // initRNBLEngine should therefore run only once per engine instance, with later scans
          // going through rescanRNBLEngine.
          prmRNBLEngine.OnAlarmChanged += new Velvono.Interfaces.OnAlarmChangedEventHandler(RNBLObj_OnAlarmChanged);
          prmRNBLEngine.OnMenuChange += new Velvono.Interfaces.OnMenuChangeEventHandler(RNBLObj_OnMenuChange);
          prmRNBLEngine.OnSystemNotification += new Velvono.Interfaces.OnSystemNotificationEventHandler(RNBLObj_OnSystemNotification);
          prmRNBLEngine.OnSystemStateChanged += new Velvono.Interfaces.OnSystemStateChangedEventHandler(RNBLObj_OnSystemStateChanged);
          prmRNBLEngine.OnSiteControllersReady += new Velvono.Interfaces.OnSiteControllersReadyEventHandler(RNBLObj_OnSiteControllersReady);
          prmRNBLEngine.OnTempReminderMsgShow += new Velvono.Interfaces.OnTempReminderMsgShowEventHandler(RNBLObj_OnTempReminderMsgShow);
          prmRNBLEngine.OnWarningMsgShow += new Velvono.Interfaces.OnWarningMsgShowEventHandler(RNBLObj_OnWarningMsgShow);
          prmRNBLEngine.OnScanProgress += new Velvono.Interfaces.OnScanProgressEventHandler(RNBLObj_OnScanProgress);
          prmRNBLEngine.OnSendToAllStatus += new Velvono.Interfaces.OnSendToAllStatusEventHandler(RNBLObj_OnSendToAllStatus);

          // One flag is shared by both engines. It is set before InitializeFarm has finished, and
          // InitController uses it to choose between initializing and rescanning.
          IsRNBLInitialized = true; //set flag

          // An empty list selects the whole-farm overload. A non-empty list limits initialization
          // to those houses.
          if (prmLstHouseNumbersToScan.Count == 0)
          {
            prmRNBLEngine.InitializeFarm();
          }
          else
          {
            prmRNBLEngine.InitializeFarm(prmLstHouseNumbersToScan);
          }
        }
        catch (Exception ex)
        {
          LogManagerObj.AddExceptionMessageToLog(ex, string.Format("clsRNBLAPI_Gateway.initRNBLEngine => {0}", prmRNBLEngine.Name));
        }
      });
    }

    /// <summary>
    /// Start RNBL Engine rescan in a new task
    /// </summary>
    /// <param name="prmRNBLEngine">RNBL Engine</param>
    /// <param name="prmLstHouseNumbersToScan">List of house that should be scanned</param>
    /// <param name="prmIsAllHousesRescan">IsAllHousesRescan</param>
    private static void rescanRNBLEngine(IRNBLEngine prmRNBLEngine, List<int> prmLstHouseNumbersToScan, bool prmIsAllHousesRescan)
    {
      // Clears the engine's ready flag the same way as initRNBLEngine but attaches no handlers.
      // The engine must already have gone through initRNBLEngine to raise gateway events.
      Task.Factory.StartNew(() =>
      {
        try
        {
          if (!DicRNBLEnginesRuntimeInfo.ContainsKey(prmRNBLEngine))
          {
            DicRNBLEnginesRuntimeInfo.TryAdd(prmRNBLEngine, new clsRNBLRuntimeInfo());
          }
          DicRNBLEnginesRuntimeInfo[prmRNBLEngine].IsReady = false;

          // An empty list rescans the whole farm. Otherwise only the listed houses are rescanned,
          // and the all-houses flag is passed to the engine.
          if (prmLstHouseNumbersToScan.Count == 0)
          {
            prmRNBLEngine.ReScanFarm();
          }
          else
          {
            prmRNBLEngine.ReScanFarm(prmLstHouseNumbersToScan, prmIsAllHousesRescan);
          }
        }
        catch (Exception ex)
        {
          LogManagerObj.AddExceptionMessageToLog(ex, string.Format("clsRNBLAPI_Gateway.rescanRNBLEngine => {0}", prmRNBLEngine.Name));
        }
      });
    }

    /// <summary>
    /// Perform a stop to RNBLObj library when shutting down the server.
    /// </summary>
    public static void Shutdown()
    {
      // Engines are shut down only while the shared flag is set, and they are neither disposed nor
      // set to null. The next InitController sees the flag cleared, so it shuts them down again,
      // disposes them and builds new ones.
      if (RNBLObj != null && IsRNBLInitialized)
      {
        RNBLObj.Shutdown();
      }
      if (RNBLNextObj != null && IsRNBLInitialized)
      {
        RNBLNextObj.Shutdown();
      }
      IsRNBLInitialized = false; //set to false when rnbl library initialize and shutdown
    }

    /// <summary>
    /// Run ComTest
    /// </summary>
    /// <param name="prmComPortToCheck">ComPortToCheck</param>
    /// <returns>clsComTestResult object</returns>
    public static clsComTestResult RunComTest(string prmComPortToCheck)
    {
      // The test always runs at 9600 baud. Its callback writes into the shared comTestResult field
      // rather than returning a value.
      ComTestCallArguments comTestParams = new ComTestCallArguments(prmComPortToCheck, 9600, 1, new ComTestCallback(RunComTest_Callback));
      clsComTestResult result = null;

      if (runComTestRNBLObj == null)
      {
        runComTestRNBLObj = new RNBLEngine.clsRNBLEngine(eInterfaceConfiguration.Gateway, new GUIConfig { COM_PORT = prmComPortToCheck, Baudrate = 9600, CommunicationType = Velvono.Interfaces.Models.eCommType.SerialPort, WorkingFolder = clsMngStat_AppSettings.RNBLWorkingFolder });
      }
      // Cleared before the test starts, so a result left over from an earlier test cannot be
      // mistaken for this one.
      comTestResult = null;
      // When the engine refuses to start a test, the refusal is reported as a busy port with a
      // "please wait" message.
      if (runComTestRNBLObj.RunComTest(comTestParams))
      {
        WaitForRunComTestToBeReady();
        if (comTestResult != null)
        {
          result = comTestResult;
        }
        else
        {
          // A test that produced no result within the wait limit is also reported as a busy port,
          // with a timeout message naming the port.
          result = new clsComTestResult();
          result.ComTestResult = eComTestResult.Com_Port_Already_In_Use;
          result.Message = string.Format("Timeout expired checking {0}", prmComPortToCheck);
        }
      }
      else
      {
        result = new clsComTestResult();
        result.ComTestResult = eComTestResult.Com_Port_Already_In_Use;
        result.Message = "Com test is already running please wait.";
      }

      // The bypass setting forces an OK status on every path but keeps the message that was set
      // above.
      if (clsMngStat_AppSettings.BypassComPortCheck)
      {
        result.ComTestResult = eComTestResult.Com_Port_Status_OK;
      }

      return result;
    }

    /// <summary>
    /// May run on an engine thread. WaitForRunComTestToBeReady notices the new value through
    /// polling.
    /// </summary>
    private static void RunComTest_Callback(eRNBLResult prmResult, int prmHouseNumber, clsComTestResult prmComTestResult)
    {
      comTestResult = prmComTestResult;
    }

    /// <summary>
    /// The function is waiting for run com test result value to be different then null before proceed.
    /// </summary>
    public static void WaitForRunComTestToBeReady()
    {
      // Polls every ThreadSleepMilliseconds until a result arrives or
      // MaxWaitForRunComTestRequestInSeconds passes. For example, with 10 s and 100 ms it checks
      // about 100 times. It never throws, so the caller has to check the field for null.
      DateTime timeoutExpireDT = DateTime.Now;

      while (true)
      {
        if (comTestResult != null)
        {
          break;
        }

        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForRunComTestRequestInSeconds && comTestResult == null)
        {
          break;
        }
        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
    }

    /// <summary>
    /// Holds the Input arguments and executes the GetSiteControllersInfo process
    /// </summary>
    /// <param name="prmGetSiteControllersInfoParams"></param>
    public static clsSiteControllersInfoResponse GetSiteControllersInfo(clsGetSiteControllersInfoParams prmGetSiteControllersInfoParams)
    {
      clsSiteControllersInfoResponse result = null;
      // This call is not routed per house. It goes to the classic engine when it exists, otherwise
      // to RNBL Next, and the result is null when neither exists.
      IRNBLEngine currRNBLEngineObj = RNBLObj ?? RNBLNextObj;

      if (currRNBLEngineObj != null)
      {
        GetSiteControllersInfoCallArguments prmGetSiteControllersInfoCallArguments = new GetSiteControllersInfoCallArguments(null, prmGetSiteControllersInfoParams.UserToken, prmGetSiteControllersInfoParams.ClientLanguageIndex, new GetControllersSiteInfoCallback(GetSiteControllersInfo_Callback));
        prmGetSiteControllersInfoCallArguments.RequestID = Guid.NewGuid().ToString();
        // The entry is stored with a null value before the engine is called, so even a callback
        // that arrives at once finds its request.
        DicActiveGetSiteControllersInfoRequests.TryAdd(prmGetSiteControllersInfoCallArguments.RequestID, result);

        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before GetSiteControllersInfo", eLogActionType.RnblServiceBeforeGetSiteControllersInfo, null, null, null, currRNBLEngineObj.Name);
        currRNBLEngineObj.GetSiteControllersInfo(prmGetSiteControllersInfoCallArguments);
        // Throws on timeout. Returns null without waiting when ControllerStatus is not Ready.
        result = WaitForGetSiteControllersInfoRequestToBeReady(prmGetSiteControllersInfoCallArguments.RequestID);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After GetSiteControllersInfo", eLogActionType.RnblServiceAfterGetSiteControllersInfo, null, null, null, currRNBLEngineObj.Name);
      }

      return result;
    }

    private static void GetSiteControllersInfo_Callback(eRNBLResult prmResult, string prmRequestID, DataSet prmdsData, Dictionary<int, clsHouseStatus> prmHousesStatus)
    {
      clsSiteControllersInfoResponse siteControllersInfoResponse = null;
      // A response is stored only while the request is still pending and the dataset is non-null.
      // A null dataset leaves the entry null, so the caller keeps waiting until its timeout.
      if (DicActiveGetSiteControllersInfoRequests.TryGetValue(prmRequestID, out siteControllersInfoResponse) && prmdsData != null)
      {
        //Add last call result table to dataset
        clsRNBLAPI.AddResultToDataSet(prmdsData, prmResult);
        siteControllersInfoResponse = new clsSiteControllersInfoResponse { dsData = prmdsData, DicHousesStatus = prmHousesStatus };
        DicActiveGetSiteControllersInfoRequests[prmRequestID] = siteControllersInfoResponse;
      }
    }

    /// <summary>
    /// This function waits until the request for GetSiteControllersInfo is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    public static clsSiteControllersInfoResponse WaitForGetSiteControllersInfoRequestToBeReady(string prmRequestID)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsSiteControllersInfoResponse resultObj = null;

      // Loops while the controller is Ready and the entry still exists. It leaves on a non-null
      // value, a missing entry or another state. After
      // MaxWaitForGetSiteControllersInfoRequestInSeconds it removes the entry and throws.
      while (ControllerStatus == eSystemStates.Ready && DicActiveGetSiteControllersInfoRequests.TryGetValue(prmRequestID, out resultObj))
      {
        if (resultObj != null)
        {
          break;
        }

        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForGetSiteControllersInfoRequestInSeconds)
        {
          DicActiveGetSiteControllersInfoRequests.TryRemove(prmRequestID, out resultObj);
          throw new Exception("WaitForGetSiteControllersInfoRequestToBeReady timeout expired.");
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      // The returned value is the one removed here. A response that lands after the loop's last
      // check is therefore still returned, and a missing entry gives null.
      DicActiveGetSiteControllersInfoRequests.TryRemove(prmRequestID, out resultObj);

      return resultObj;
    }

    /// <summary>
    /// This function waits until the request for GetControllerStatus is completed.
    /// </summary>
    /// <param name="prmGetControllerStatusCallArguments"></param>
    public static clsControllerStatusResponse GetControllerStatus(GetControllerStatusCallArguments prmGetControllerStatusCallArguments)
    {
      clsControllerStatusResponse result = null;
      // A house missing from the engine map returns null without calling any engine.
      if (DicRNBLObjectsByHouseNumber.ContainsKey(prmGetControllerStatusCallArguments.TargetHouseNumber))
      {
        IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmGetControllerStatusCallArguments.TargetHouseNumber];
        prmGetControllerStatusCallArguments.RequestID = Guid.NewGuid().ToString();
        DicActiveGetControllerStatusRequests.TryAdd(prmGetControllerStatusCallArguments.RequestID, result);

        // The caller's argument object is changed: its RequestID and callback are replaced before
        // it is sent.
        prmGetControllerStatusCallArguments.ResponseCallBack = new GetControllerStatusCallback(GetControllerStatus_Callback);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before GetControllerStatus", eLogActionType.RnblServiceBeforeCheckValidition, null, prmGetControllerStatusCallArguments.TargetHouseNumber, null, currRNBLEngine.Name);
        currRNBLEngine.GetControllerStatus(prmGetControllerStatusCallArguments);
        result = WaitForGetControllerStatusRequestToBeReady(prmGetControllerStatusCallArguments.RequestID);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After GetControllerStatus", eLogActionType.RnblServiceAfterCheckValidition, null, prmGetControllerStatusCallArguments.TargetHouseNumber, null, currRNBLEngine.Name);
      }
      return result;
    }

    private static void GetControllerStatus_Callback(eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, string prmRequestID, clsControllerStatus prmControllerStatus)
    {
      clsControllerStatusResponse controllerStatusResponse = null;
      // Any outcome is stored, including failure results, together with the house and room the
      // engine reports. The caller receives these inside clsControllerStatusResponse.
      if (DicActiveGetControllerStatusRequests.TryGetValue(prmRequestID, out controllerStatusResponse))
      {
        controllerStatusResponse = new clsControllerStatusResponse(prmControllerStatus, prmResult);
        controllerStatusResponse.HouseNumber = prmHouseNumber;
        controllerStatusResponse.RoomNumber = prmRoomNumber;
        DicActiveGetControllerStatusRequests[prmRequestID] = controllerStatusResponse;
      }
    }

    /// <summary>
    /// This function waits until the request for GetControllerStatus is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    public static clsControllerStatusResponse WaitForGetControllerStatusRequestToBeReady(string prmRequestID)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsControllerStatusResponse resultObj = null;

      while (ControllerStatus == eSystemStates.Ready && DicActiveGetControllerStatusRequests.TryGetValue(prmRequestID, out resultObj))
      {
        if (resultObj != null)
        {
          break;
        }

        // Uses the command-data timeout setting, not a setting of its own.
        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds)
        {
          DicActiveGetControllerStatusRequests.TryRemove(prmRequestID, out resultObj);
          throw new Exception("WaitForGetControllerStatusRequestToBeReady timeout expired.");
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      DicActiveGetControllerStatusRequests.TryRemove(prmRequestID, out resultObj);

      return resultObj;
    }

    /// <summary>
    /// This function waits until the request for get menu is completed.
    /// </summary>
    /// <param name="prmGetControllerMenuLayoutCallArguments"></param>
    /// <param name="prmAccessType"></param>
    public static clsMenuItem GetMenu(GetControllerMenuLayoutCallArguments prmGetControllerMenuLayoutCallArguments, DalraZo.Contract.VelvonoUsers.Enums.eAccessType prmAccessType)
    {
      clsMenuItem result = null;

      // An unknown house returns null. The workspace menu is updated from the unfiltered result
      // before permissions are applied, so the workspace keeps the full menu.
      if (DicRNBLObjectsByHouseNumber.ContainsKey(prmGetControllerMenuLayoutCallArguments.HouseNumber))
      {
        IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmGetControllerMenuLayoutCallArguments.HouseNumber];
        prmGetControllerMenuLayoutCallArguments.RequestID = Guid.NewGuid().ToString();
        DicActiveGetMenuRequests.TryAdd(prmGetControllerMenuLayoutCallArguments.RequestID, result);
        prmGetControllerMenuLayoutCallArguments.ResponseCallback = new GetControllerMenuAndLayoutCallback(GetMenu_Callback);
        currRNBLEngine.GetControllerLayout(prmGetControllerMenuLayoutCallArguments);
        result = WaitForGetMenuRequestToBeReady(prmGetControllerMenuLayoutCallArguments.RequestID);

        //update workspace menu for the house
        if (result != null && CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmGetControllerMenuLayoutCallArguments.HouseNumber))
        {
          CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].Menu = result;
          CommandHelpers.DicHouseWorkSpaces[prmGetControllerMenuLayoutCallArguments.HouseNumber].DicMenuItemsForLayout = clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(result);
        }
        if (result != null)
        {
          // Only the copy returned to the caller has the local-users entry hidden for restricted
          // access types.
          result = setMenuPermissionsForUser(result, prmAccessType);
        }
      }

      return result;
    }

    /// <summary>
    /// returns the Menu with the corresponding permissions needed for the user
    /// </summary>
    /// <param name="prmMenu"></param>
    /// <param name="prmAccessType"></param>
    /// <returns></returns>
    private static clsMenuItem setMenuPermissionsForUser(clsMenuItem prmMenu, DalraZo.Contract.VelvonoUsers.Enums.eAccessType prmAccessType)
    {
      // Other access types get the same instance back. Guest, System and Admin get a deep copy
      // made by a Newtonsoft JSON round trip, so marking the copy leaves the cached workspace menu
      // untouched.
      clsMenuItem permissionsMenu = prmMenu;
      switch (prmAccessType)
      {
        case DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Guest:
        case DalraZo.Contract.VelvonoUsers.Enums.eAccessType.System:
        case DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Admin:
          bool isFound = false;
          permissionsMenu = JsonConvert.DeserializeObject<clsMenuItem>(JsonConvert.SerializeObject(prmMenu));
          // Checks each top-level item and then its children, two levels deep, and stops after the
          // first item it marks. An item already marked "menu-ignored" does not count as found, so
          // the search goes on past it.
          foreach (clsMenuItem item in permissionsMenu.SubMenus)
          {
            if (item.ID == clsRNBLAPI.C_LocalUsersMenuID && !item.lsMenuCss.Contains("menu-ignored"))
            {
              item.lsMenuCss.Add("menu-ignored");
              isFound = true;
            }
            foreach (clsMenuItem innerItem in item.SubMenus)
            {
              if (innerItem.ID == clsRNBLAPI.C_LocalUsersMenuID && !innerItem.lsMenuCss.Contains("menu-ignored"))
              {
                innerItem.lsMenuCss.Add("menu-ignored");
                isFound = true;
                break;
              }
              if (isFound) break;
            }
            if (isFound) break;
          }
          break;
        default:
          permissionsMenu = prmMenu;
          break;
      }
      return permissionsMenu;
    }

    /// <summary>
    /// Stores whatever menu the engine sends, including null. A null menu keeps the waiting caller
    /// polling until its timeout.
    /// </summary>
    private static void GetMenu_Callback(eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu, string prmRequestID)
    {
      clsMenuItem menuItem = null;
      if (DicActiveGetMenuRequests.TryGetValue(prmRequestID, out menuItem))
      {
        menuItem = prmMenu;
        DicActiveGetMenuRequests[prmRequestID] = menuItem;
      }
    }

    /// <summary>
    /// This function waits until the request for get menu is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    public static clsMenuItem WaitForGetMenuRequestToBeReady(string prmRequestID)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsMenuItem resultObj = null;

      // Uses the same poll-and-remove pattern as the site-info wait, with the command-data
      // timeout. On timeout it throws after removing the entry.
      while (ControllerStatus == eSystemStates.Ready && DicActiveGetMenuRequests.TryGetValue(prmRequestID, out resultObj))
      {
        if (resultObj != null)
        {
          break;
        }

        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds)
        {
          DicActiveGetMenuRequests.TryRemove(prmRequestID, out resultObj);
          throw new Exception("WaitForGetMenuRequestToBeReady timeout expired.");
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      DicActiveGetMenuRequests.TryRemove(prmRequestID, out resultObj);

      return resultObj;
    }

    /// <summary>
    /// This function waits until the request for GetCommandData is completed.
    /// </summary>
    /// <param name="prmGetTableCallArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    public static clsResponseCommandData GetCommandData(GetTableCallArguments prmGetTableCallArguments, IGatewayRequest prmGatewayRequest)
    {
      // Returns null only if the wait below returns null. Its exception paths make that impossible
      // when the call succeeds.
      clsResponseCommandData result = null;

      //Check if house number don't exists and/or user permissions not allowed (Guest/System/Local Users Page)
      if (!DicRNBLObjectsByHouseNumber.ContainsKey(prmGetTableCallArguments.TargetHouseNumber) ||
        prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Guest ||
        prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.System ||
        (prmGetTableCallArguments.MenuID == clsRNBLAPI.C_LocalUsersMenuID && prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Admin))
      {
        // A denied request never reaches an engine. The caller gets an empty dataset holding only
        // a result table with API_ACCESS_DENIED. Denial covers unknown houses, Guest and System
        // users, and Admin users asking for the local-users menu.
        result = new clsResponseCommandData(prmGetTableCallArguments.TargetHouseNumber, prmGetTableCallArguments.MenuID, null, new DataSet());
        clsRNBLAPI.AddResultToDataSet(result.dsData, eRNBLResult.API_ACCESS_DENIED);
        return result;
      }

      IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmGetTableCallArguments.TargetHouseNumber];
      prmGetTableCallArguments.RequestID = Guid.NewGuid().ToString();
      prmGetTableCallArguments.ResponseCallBack = new GetTableCallback(GetCommandData_Callback);
      // The entry is registered with a null value before GetTable is called, so the callback can
      // fill it.
      DicActiveGetCommandRequests.TryAdd(prmGetTableCallArguments.RequestID, null);
      LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before GetCommandData", eLogActionType.RnblServiceBeforeGetCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);
      currRNBLEngine.GetTable(prmGetTableCallArguments);
      // Throws on timeout, on an empty or missing dataset, or when ControllerStatus is not Ready.
      // On success the result and its dataset are therefore non-null.
      result = WaitForGetCommandDataRequestToBeReady(prmGetTableCallArguments.RequestID);
      LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After GetCommandData", eLogActionType.RnblServiceAfterGetCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);

      //readonly - start
      // if displayer - set readonly access to the command data
      if (prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Displayer && result.dsData.Tables.Contains("MDT"))
      {
        foreach (DataRow currRow in result.dsData.Tables["MDT"].Rows)
        {
          // Displayer users get every MDT row flagged as read-only with the string "TRUE". Other
          // access types leave the flags as the engine set them.
          currRow["IsReadOnly"] = "TRUE";
        }
      }
      //readonly - end
      //if it's main menu or quick table - add additional MDT  
      if (prmGetTableCallArguments.MenuID == clsRNBLAPI.C_MainTable || prmGetTableCallArguments.MenuID == clsRNBLAPI.C_FastMainTable || prmGetTableCallArguments.MenuID == clsRNBLAPI.C_MainTableForComparison)
      {
        if (result != null && result.dsData != null)
        {
          if (result.dsData.Tables.Contains("MDT"))
          {
            result.dsData.Tables.Remove("MDT");
          }
          // A copy is added because a DataTable can belong to only one DataSet. The shared
          // MainScreenMDT stays free for later requests.
          result.dsData.Tables.Add(MainScreenMDT.Copy());

          // Bin data is overlaid only when this house has LittleBird data and the dataset contains
          // the feed inventory table.
          if (DicLittleBirdHousesData != null && DicLittleBirdHousesData.ContainsKey(prmGetTableCallArguments.TargetHouseNumber) &&
            result.dsData.Tables.Contains(clsRNBLAPI.C_FeedInvTableName))
          {
            clsHouseItem currHouseItem = DicLittleBirdHousesData[prmGetTableCallArguments.TargetHouseNumber];

            if (currHouseItem.DicBins != null && currHouseItem.DicBins.Count > 0)
            {
              DataTable currDT = result.dsData.Tables[clsRNBLAPI.C_FeedInvTableName];

              if (currDT.Columns.Contains("ParameterValue") && currDT.Columns.Contains("ParameterDisplayName"))
              {
                foreach (DataRow currRow in currDT.Rows)
                {
                  // The display name is read as an integer bin number through ChkNullInt. Rows
                  // whose number matches a known bin get that bin's feed level.
                  int currDispalyName = DalraZo.Helpers.clsHelperMngStat_Convert.ChkNullInt(currRow["ParameterDisplayName"]);

                  if (currHouseItem.DicBins.ContainsKey(currDispalyName))
                  {
                    currRow["ParameterValue"] = currHouseItem.DicBins[currDispalyName].FeedLevel;

                    if (currDT.Columns.Contains("ParameterPrecent"))
                    {
                      if (currHouseItem.DicBins[currDispalyName].FeedLevel > 0 && currHouseItem.DicBins[currDispalyName].MaxCapacity > 0)
                      {
                        // Percentage is the feed level times 100 divided by the capacity. For
                        // example, a level of 500 with a capacity of 2000 gives 25. A zero or
                        // negative level or capacity gives 0, which also avoids dividing by zero.
                        currRow["ParameterPrecent"] = Convert.ToInt32(currHouseItem.DicBins[currDispalyName].FeedLevel * 100 / currHouseItem.DicBins[currDispalyName].MaxCapacity);
                      }
                      else
                      {
                        currRow["ParameterPrecent"] = 0;
                      }
                    }
                  }
                }
              }
            }
          }
        }
      }

      return result;
    }

    /// <summary>
    /// get command data callback
    /// </summary>
    /// <param name="prmResult">eRNBLResult object</param>
    /// <param name="prmHouseNumber">house number</param>
    /// <param name="prmRoomNumber">room number</param>
    /// <param name="prmMenuID">menu id number</param>
    /// <param name="prmRequestID">request id</param>
    /// <param name="prmdsData">dataset of the command data</param>
    private static void GetCommandData_Callback(eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID, DataSet prmdsData)
    {
      // Fills only requests that are still pending and only when a dataset is present. A null
      // dataset leaves the entry null until the waiting caller times out.
      if (DicActiveGetCommandRequests.ContainsKey(prmRequestID) && prmdsData != null)
      {
        //Add last call result table to dataset
        clsRNBLAPI.AddResultToDataSet(prmdsData, prmResult);

        clsResponseCommandData response = new clsResponseCommandData(prmHouseNumber, prmMenuID, prmRequestID, prmdsData);
        DicActiveGetCommandRequests[prmRequestID] = response;
      }
    }

    /// <summary>
    /// This function waits until the request for GetCommandData is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    public static clsResponseCommandData WaitForGetCommandDataRequestToBeReady(string prmRequestID)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsResponseCommandData currDataObj = null;

      // Same loop as the other waits, limited by MaxWaitForCommandDataRequestInSeconds.
      while (ControllerStatus == eSystemStates.Ready && DicActiveGetCommandRequests.TryGetValue(prmRequestID, out currDataObj))
      {
        if (currDataObj != null)
        {
          break;
        }
        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds)
        {
          DicActiveGetCommandRequests.TryRemove(prmRequestID, out currDataObj);

          // The entry removed at timeout is written into the exception message. The try/catch
          // keeps a serialization failure from replacing the timeout exception.
          string currDataObjStr = "";
          try
          {
            currDataObjStr = clsHelperMngStat_Serialization.JsonSerializeNewton(currDataObj);
          }
          catch (Exception ex)
          {
            currDataObjStr = string.Format("Exception on serialize currDataObjStr: '{0}'", ex.ToString());
          }

          throw new Exception(string.Format("WaitForGetCommandDataRequestToBeReady timeout expired. currDataObj: '{0}'", currDataObjStr));
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      // Also catches the cases where the loop ended because the entry was missing or the
      // controller left Ready. Those leave currDataObj null, so callers receive an exception
      // rather than a null.
      if (currDataObj == null || currDataObj.dsData == null || currDataObj.dsData.Tables == null || currDataObj.dsData.Tables.Count == 0)
      {
        LogManagerObj.AddInfoMessageToLog("**clsRNBLAPI_Gateway.WaitForGetCommandDataRequestToBeReady - DataSet from RNBL Response Object on dalraZo is empty");
        if (DicActiveGetCommandRequests.ContainsKey(prmRequestID))
        {
          DicActiveGetCommandRequests.TryRemove(prmRequestID, out currDataObj);
        }
        throw new Exception(string.Format("WaitForGetCommandDataRequestToBeReady empty data received"));
      }
      DicActiveGetCommandRequests.TryRemove(prmRequestID, out currDataObj);

      return currDataObj;
    }

    /// <summary>
    /// This function saves the data and, unless sending to all, waits until the save request is completed.
    /// </summary>
    /// <param name="prmSaveCallArguments"></param>
    /// <param name="prmIsSendToAll"></param>
    /// <param name="prmLstHouseNumbers"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    public static clsResponseSaveData SaveData(SaveCallArguments prmSaveCallArguments, bool prmIsSendToAll, List<int> prmLstHouseNumbers, IGatewayRequest prmGatewayRequest)
    {
      // Stays null only on the paths that assign it below. The registrations use it as the initial
      // null value.
      clsResponseSaveData result = null;

      //Check if house number don't exists and/or user permissions not allowed (Guest/Displayer/System)
      if (!DicRNBLObjectsByHouseNumber.ContainsKey(prmSaveCallArguments.TargetHouseNumber) ||
        prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Guest ||
        prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.System ||
        prmGatewayRequest.GatewayRequestMetadata.UserAccessType == DalraZo.Contract.VelvonoUsers.Enums.eAccessType.Displayer)
      {
        // A denied save never reaches an engine. It returns Failed with the API_ACCESS_DENIED code
        // for unknown houses and for Guest, System and Displayer users. Admin users may save.
        result = new clsResponseSaveData(prmSaveCallArguments.TargetHouseNumber, prmSaveCallArguments.MenuID, null, eSaveCommndDataResult.Failed, (int)eRNBLResult.API_ACCESS_DENIED);
        return result;
      }

      IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmSaveCallArguments.TargetHouseNumber];
      clsResponseSaveData responseSaveData = null;

      if (prmIsSendToAll)
      {
        // Builds a send-to-all request from the save arguments, using the target house, the house
        // list, the menu, the data and the language. Its callback is set on the next lines.
        SendToAllCallArguments sendToAllCallArguments = new SendToAllCallArguments(null, prmSaveCallArguments.TokenID, prmSaveCallArguments.TargetHouseNumber, prmLstHouseNumbers, prmSaveCallArguments.MenuID, prmSaveCallArguments.DataToTransmit, prmSaveCallArguments.ClientLanguageIndex, null);
        sendToAllCallArguments.RequestID = Guid.NewGuid().ToString();
        sendToAllCallArguments.ResponseCallback = new SendToAllCallback(SendToAll_Callback);

        DicActiveSendToAllRequests.TryAdd(sendToAllCallArguments.RequestID, result);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before SendToAll", eLogActionType.RnblServiceBeforeSaveCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);
        // Send-to-all does not wait. The caller gets Success with code 1 at once. The real outcome
        // arrives later through SendToAll_Callback and the gateway's OnSendToAllStatus event.
        currRNBLEngine.SendToAll(sendToAllCallArguments);
        responseSaveData = new clsResponseSaveData(sendToAllCallArguments.TargetHouseNumber, sendToAllCallArguments.MenuID, sendToAllCallArguments.RequestID, eSaveCommndDataResult.Success, 1);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After SendToAll", eLogActionType.RnblServiceAfterSaveCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);
      }
      else
      {
        prmSaveCallArguments.RequestID = Guid.NewGuid().ToString();
        prmSaveCallArguments.ResponseCallback = new SaveCallback(SaveData_Callback);

        DicActiveSaveRequests.TryAdd(prmSaveCallArguments.RequestID, result);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before SaveCommandData", eLogActionType.RnblServiceBeforeSaveCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);
        currRNBLEngine.Save(prmSaveCallArguments);
        // A single save waits for its callback. A timeout produces a Timeout result here rather
        // than an exception.
        responseSaveData = WaitForSaveDataRequestToBeReady(prmSaveCallArguments.RequestID, prmSaveCallArguments, prmGatewayRequest);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After SaveCommandData", eLogActionType.RnblServiceAfterSaveCommandData, prmGatewayRequest, null, null, currRNBLEngine.Name);
      }

      // Null means the wait found no entry, for example when ControllerStatus was not Ready or a
      // reset notification had cleared the pending saves. The caller then gets the result of the
      // constructor that takes false.
      if (responseSaveData == null) //response will be null when it is wait to long for save
      {
        result = new clsResponseSaveData(false);
      }
      else
      {
        result = responseSaveData;
      }
      return result;
    }

    /// <summary>
    /// save data callback
    /// </summary>
    /// <param name="prmResult">eRNBLResult object</param>
    /// <param name="prmHouseNumber">house number</param>
    /// <param name="prmRoomNumber">room number</param>
    /// <param name="prmMenuID">menu id number</param>
    /// <param name="prmRequestID">request id</param>
    private static void SaveData_Callback(eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID)
    {
      clsResponseSaveData response = null;
      // API_SUCCESS maps to Success and any other result to Failed. The raw engine result is kept
      // as an int code.
      if (DicActiveSaveRequests.TryGetValue(prmRequestID, out response))
      {
        eSaveCommndDataResult saveRespons = eSaveCommndDataResult.Failed;
        if (prmResult == eRNBLResult.API_SUCCESS)
        {
          saveRespons = eSaveCommndDataResult.Success;
        }

        response = new clsResponseSaveData(prmHouseNumber, prmMenuID, prmRequestID, saveRespons, (int)prmResult);

        DicActiveSaveRequests[prmRequestID] = response;
      }
    }

    /// <summary>
    /// This function waits until the request for save is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    /// <param name="prmSaveCallArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    public static clsResponseSaveData WaitForSaveDataRequestToBeReady(string prmRequestID, SaveCallArguments prmSaveCallArguments, IGatewayRequest prmGatewayRequest)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsResponseSaveData resultObj = null;

      // Unlike the read waits, a timeout here does not throw. It stores a Timeout response with
      // code 10, stops polling, and returns that response through the final TryRemove.
      while (ControllerStatus == eSystemStates.Ready && DicActiveSaveRequests.TryGetValue(prmRequestID, out resultObj))
      {
        if (resultObj != null)
        {
          break;
        }
        
        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds)
        {
          resultObj = new clsResponseSaveData(prmSaveCallArguments.TargetHouseNumber, prmSaveCallArguments.MenuID, prmRequestID, eSaveCommndDataResult.Timeout, 10); //RNBL libary didn't return a valid response.
          DicActiveSaveRequests.AddOrUpdate(prmRequestID, resultObj, (key, oldValue) => resultObj);
          LogManagerObj.AddFullCommandDataMessageToLog("RNBL WaitForSaveDataRequestToBeReady Timout Expired", eLogActionType.None, prmGatewayRequest);
          break;
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      DicActiveSaveRequests.TryRemove(prmRequestID, out resultObj);

      return resultObj;
    }

    /// <summary>
    /// SendToAll callback
    /// </summary>
    /// <param name="prmResult">eRNBLResult object</param>
    /// <param name="prmHouseNumber">house number</param>
    /// <param name="prmRoomNumber">room number</param>
    /// <param name="prmMenuID">menu id number</param>
    /// <param name="prmRequestID">request id</param>
    private static void SendToAll_Callback(eRNBLResult prmResult, int prmHouseNumber, int prmRoomNumber, int prmMenuID, string prmRequestID)
    {
      clsResponseSaveData response = null;
      // Uses the same success or failure mapping as SaveData_Callback, but fills the send-to-all
      // map.
      if (DicActiveSendToAllRequests.TryGetValue(prmRequestID, out response))
      {
        eSaveCommndDataResult saveRespons = eSaveCommndDataResult.Failed;
        if (prmResult == eRNBLResult.API_SUCCESS)
        {
          saveRespons = eSaveCommndDataResult.Success;
        }

        response = new clsResponseSaveData(prmHouseNumber, prmMenuID, prmRequestID, saveRespons, (int)prmResult);

        DicActiveSendToAllRequests[prmRequestID] = response;
      }
    }

    /// <summary>
    /// This function waits until the request for SendToAll is completed.
    /// </summary>
    /// <param name="prmRequestID"></param>
    /// <param name="prmSendToAllArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    public static clsResponseSaveData WaitForSendToAllRequestToBeReady(string prmRequestID, SendToAllCallArguments prmSendToAllArguments, IGatewayRequest prmGatewayRequest)
    {
      DateTime timeoutExpireDT = DateTime.Now;
      clsResponseSaveData resultObj = null;

      // Mirrors the save wait. It uses the same MaxWaitForSaveDataRequestInSeconds setting and the
      // same Timeout response with code 10.
      while (ControllerStatus == eSystemStates.Ready && DicActiveSendToAllRequests.TryGetValue(prmRequestID, out resultObj))
      {
        if (resultObj != null)
        {
          break;
        }

        if ((DateTime.Now - timeoutExpireDT).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds)
        {
          resultObj = new clsResponseSaveData(prmSendToAllArguments.TargetHouseNumber, prmSendToAllArguments.MenuID, prmRequestID, eSaveCommndDataResult.Timeout, 10);
          DicActiveSendToAllRequests.AddOrUpdate(prmRequestID, resultObj, (key, oldValue) => resultObj);
          LogManagerObj.AddFullCommandDataMessageToLog("RNBL WaitForSendToAllRequestToBeReady Timout Expired", eLogActionType.None, prmGatewayRequest);
          break;
        }

        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
      DicActiveSendToAllRequests.TryRemove(prmRequestID, out resultObj);

      return resultObj;
    }

    /// <summary>
    /// checks the validation of a selected item in a table with the controller
    /// </summary>
    /// <param name="prmCheckValidationCallArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    /// <returns></returns>
    public static clsCheckValidationResult CheckValidition(CheckValidationCallArguments prmCheckValidationCallArguments, IGatewayRequest prmGatewayRequest)
    {
      clsCheckValidationResult result = null;
      // A synchronous engine call with no pending-request map. An unknown house returns null.
      if (DicRNBLObjectsByHouseNumber.ContainsKey(prmCheckValidationCallArguments.TargetHouseNumber))
      {
        IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmCheckValidationCallArguments.TargetHouseNumber];

        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before CheckValidition", eLogActionType.RnblServiceBeforeCheckValidition, prmGatewayRequest, null, null, currRNBLEngine.Name);
        result = currRNBLEngine.CheckValidition(prmCheckValidationCallArguments);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After CheckValidition", eLogActionType.RnblServiceAfterCheckValidition, prmGatewayRequest, null, null, currRNBLEngine.Name);
      }
      return result;
    }

    /// <summary>
    /// this function get the maximum and minimum values 
    /// </summary>
    /// <param name="prmGetMinMaxCallArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    /// <param name="prmUserUnitSettings"></param>
    /// <returns></returns>
    public static clsNumricMinMaxValueObject GetMinMaxValue(GetMinMaxCallArguments prmGetMinMaxCallArguments, IGatewayRequest prmGatewayRequest, clsMngIns_UnitConverterSettings prmUserUnitSettings)
    {
      clsNumricMinMaxValueObject result = null;
      // Also synchronous. The user's unit settings are passed to the engine so it can return the
      // limits for them. An unknown house returns null.
      if (DicRNBLObjectsByHouseNumber.ContainsKey(prmGetMinMaxCallArguments.HouseNumber))
      {
        IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmGetMinMaxCallArguments.HouseNumber];

        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before GetMinMaxValue", eLogActionType.RnblServiceBeforeGetMinMaxValue, prmGatewayRequest, null, null, currRNBLEngine.Name);
        result = currRNBLEngine.GetMinMaxValue(prmGetMinMaxCallArguments, prmUserUnitSettings);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After GetMinMaxValue", eLogActionType.RnblServiceAfterGetMinMaxValue, prmGatewayRequest, null, null, currRNBLEngine.Name);
      }
      return result;
    }

    /// <summary>
    /// Holds the Input arguments and executes the CancelSendToAll process
    /// </summary>
    /// <param name="prmCancelSendToAllCallArguments"></param>
    /// <param name="prmGatewayRequest">IGatewayRequest instance object</param>
    public static void CancelSendToAll(CancelSendToAllCallArguments prmCancelSendToAllCallArguments, IGatewayRequest prmGatewayRequest)
    {
      // A request for an unknown house does nothing and returns no result.
      if (DicRNBLObjectsByHouseNumber.ContainsKey(prmCancelSendToAllCallArguments.HouseNumber))
      {
        IRNBLEngine currRNBLEngine = DicRNBLObjectsByHouseNumber[prmCancelSendToAllCallArguments.HouseNumber];
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - Before CancelSendToAll", eLogActionType.RnblServiceBeforeCancelSendToAll, prmGatewayRequest, null, null, currRNBLEngine.Name);
        currRNBLEngine.CancelSendToAll(prmCancelSendToAllCallArguments);
        LogManagerObj.AddFullCommandDataMessageToLog("**RNBL Service - After CancelSendToAll", eLogActionType.RnblServiceAfterCancelSendToAll, prmGatewayRequest, null, null, currRNBLEngine.Name);
      }
    }

    /// <summary>
    /// On site controller ready event handler
    /// </summary>
    /// <param name="prmSender">RNBL engine</param>
    /// <param name="prmSiteControllers">site controllers</param>
    private static void RNBLObj_OnSiteControllersReady(IRNBLEngine prmSender, Dictionary<int, clsControllerLayout> prmSiteControllers)
    {
      try
      {
        // Each engine raises this after its scan. With two engines the handler runs twice, once
        // per sender.
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("RNBL Event OnSiteControllersReady => Start", eLogActionType.RNBLEventOnSiteControllersReadyStart, prmSender.Name);

        // Marks only the reporting engine as ready. Engines missing from the runtime map are
        // ignored.
        if (DicRNBLEnginesRuntimeInfo != null && DicRNBLEnginesRuntimeInfo.ContainsKey(prmSender))
          DicRNBLEnginesRuntimeInfo[prmSender].IsReady = true;
        //Init and save DicSupportedLanguages
        clsRNBLAPI.DicSupportedLanguages = clsRNBLAPI.GetSupportedLanguages(prmSender);
        //Init and save MainScreenMDT
        clsRNBLAPI.MainScreenMDT = clsRNBLAPI.GetMainScreenMDT();

        // Created here too, because this handler may run while InitController has not yet built
        // the map.
        if (CommandHelpers.DicHouseWorkSpaces == null)
        {
          CommandHelpers.DicHouseWorkSpaces = new ConcurrentDictionary<int, clsMngIns_HouseWorkSpace>();
        }

        if (prmSiteControllers != null && prmSiteControllers.Count > 0)
        {
          LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnSiteControllersReady => {0} Houses Found", prmSiteControllers.Count), eLogActionType.RNBLEventOnSiteControllersReadyHousesFound, prmSender.Name);

          //foreach house we will create new house instacne and add insert to memory variables (DicRNBLObjectsByHouseNumber and DicHouseWorkSpaces)
          foreach (int currHouseNum in prmSiteControllers.Keys)
          {
            clsControllerLayout currControllerLayout = prmSiteControllers[currHouseNum];

            //add or update house model to DicHouseWorkSpaces
            if (!CommandHelpers.DicHouseWorkSpaces.ContainsKey(currHouseNum))
            {
              CommandHelpers.DicHouseWorkSpaces[currHouseNum] = new clsMngIns_HouseWorkSpace { HouseNumber = currHouseNum };
            }

            clsMngIns_HouseWorkSpace currHouseWorkSpaceObj = CommandHelpers.DicHouseWorkSpaces[currHouseNum];
            currHouseWorkSpaceObj.Menu = currControllerLayout.Menu;
            currHouseWorkSpaceObj.DicMenuItemsForLayout = clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(currControllerLayout.Menu);
            currHouseWorkSpaceObj.DicSupportedLanguages = clsRNBLAPI.DicSupportedLanguages;
            //add rooms
            currHouseWorkSpaceObj.Rooms = currControllerLayout.HouseStatus.Rooms;
            //add House Controller Type Info
            if (currControllerLayout.ControllerInfo != null)
            {
              currHouseWorkSpaceObj.HouseControllerTypeInfo = clsRNBLAPI.GetControllerTypeInfo(currControllerLayout.ControllerInfo);
              // Major version 7 sets the touch flag. Other versions leave the flag as it was.
              if (currControllerLayout.ControllerInfo.ControllerVersionMajor == 7)
              {
                currHouseWorkSpaceObj.IsTouchController = true;
              }
            }
            //add reference number to selected house on DicRNBLObjectsByHouseNumber
            if (!DicRNBLObjectsByHouseNumber.ContainsKey(currHouseNum))
            {
              DicRNBLObjectsByHouseNumber.TryAdd(currHouseNum, prmSender);
            }
          }

          //only when gateway is menu let user enter unlock menu because house scan is completed
          if (ControllerStatus != eSystemStates.Ready)
          {
            ControllerStatus = eSystemStates.Ready;
          }
        }
        else
        {
          LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("RNBL Event OnSiteControllersReady => Empty Farm", eLogActionType.RNBLEventOnSiteControllersReadyEmptyFarm, prmSender.Name);
        }
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("RNBL Event OnSiteControllersReady => End", eLogActionType.RNBLEventOnSiteControllersReadyEnd, prmSender.Name);

        // The gateway event is raised only once every tracked engine is ready. With two engines,
        // the second to report raises it, passing only its own houses.
        bool isAllEnginesReady = isAllRNBLEnginesReady();
        if (OnSiteControllersReady != null & isAllEnginesReady)
        {
          OnSiteControllersReady(prmSiteControllers, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnSiteControllersReady", prmSender.Name);
      }
    }

    /// <summary>
    /// Controller state Changed event handler.
    /// Handle 'Gateway' and 'Advanced Multi House' mode
    /// </summary>
    /// <param name="prmSender"></param>
    /// <param name="enumNewState">Server mode</param>
    private static void RNBLObj_OnSystemStateChanged(IRNBLEngine prmSender, eSystemStates enumNewState)
    {
      try
      {
        LogManagerObj.AddInfoMessageToAllLogs(string.Format("RNBL Event OnSystemStateChanged => prmEnumNewState: {0}", enumNewState), eLogActionType.RNBLEventOnSystemStateChanged, prmSender.Name);
        // Any engine's report becomes the gateway-wide state. One engine reporting Searching
        // therefore stops the wait loops of requests going to the other engine.
        ControllerStatus = enumNewState;

        //wait for farm initialize and house discover to complete
        bool isAllEnginesReady = true;

        // holds true only on one of the following cases 
        // 1. READY - when the engine completed the house scan
        // 2. COMMUNICATION - when unable too connect to controller
        if (enumNewState == eSystemStates.Ready || enumNewState == eSystemStates.COMMUNICATION)
        {
          if (DicRNBLEnginesRuntimeInfo != null && DicRNBLEnginesRuntimeInfo.ContainsKey(prmSender))
          {
            DicRNBLEnginesRuntimeInfo[prmSender].IsReady = true;
          }
          isAllEnginesReady = isAllRNBLEnginesReady();
          if(isAllEnginesReady)
          {
            IsHouseScanInProgress = false;
          }
        }
        // a house scan started - watch its progress
        else if (enumNewState == eSystemStates.Searching && !IsHouseScanInProgress)
        {
          IsHouseScanInProgress = true;
          Task.Factory.StartNew(() =>
          {
            WaitForHouseScanToBeReady();
          });
        }

        // For states other than Ready and COMMUNICATION the flag stays true, so they are forwarded
        // at once. For example, with engines A and B, A's Ready is held back while B scans, and
        // B's Ready is forwarded.
        if (OnSystemStateChanged != null & isAllEnginesReady)
        {
          OnSystemStateChanged(enumNewState, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnSystemStateChanged", prmSender.Name);
      }
    }

    /// <summary>
    /// System notification event handler.
    /// </summary>
    /// <param name="prmSender"></param>
    /// <param name="prmHouseNumber"></param>
    /// <param name="prmRoomNumber"></param>
    /// <param name="prmUserToken">User token</param>
    /// <param name="prmLstNotification">System notification list</param>
    private static void RNBLObj_OnSystemNotification(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, string prmUserToken, List<clsSystemNotification> prmLstNotification)
    {
      try
      {
        // An empty list is ignored completely. Only the first notification is logged, and only its
        // type decides whether pending requests are reset.
        if (prmLstNotification.Count > 0)
        {
          LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnSystemNotification => prmHouseNumber: {0}, prmRoomNumber: {1}, NotificationType: {2}, NotificationMessage: {3}", prmHouseNumber, prmRoomNumber, prmLstNotification[0].NotificationType, prmLstNotification[0].NotificationMessage), eLogActionType.RNBLEventOnSystemNotification, prmSender.Name);

          // Until the first SignalR user connects, notifications are buffered for
          // HandleFirstSignalrUserConnected. They are still forwarded below as well.
          if (!IsFirstSignalrUserConnected)
          {
            if (LstTempSystemNotification == null)
            {
              LstTempSystemNotification = new List<clsSystemNotification>();
            }
            LstTempSystemNotification.AddRange(prmLstNotification);
          }

          List<clsSystemNotification> currSystemNotification = prmLstNotification;
          if (prmLstNotification[0].NotificationType == eNotificationType.ItemReset || prmLstNotification[0].NotificationType == eNotificationType.ResetAll)
          {
            // A reset drops every pending read and save. Their waiters then find no entry:
            // GetCommandData throws "empty data received", and a save returns the false response.
            DicActiveGetCommandRequests.Clear();
            DicActiveSaveRequests.Clear();
          }

          if (OnSystemNotification != null && currSystemNotification.Count > 0)
          {
            //Massage to all house - set prmHouseNumber with -1
            if (prmHouseNumber == 0)
            {
              // House 0 is rewritten as -1 for subscribers. Other house numbers pass through
              // unchanged.
              prmHouseNumber = -1;
            }
            OnSystemNotification(prmHouseNumber, prmRoomNumber, currSystemNotification, CommandHelpers);
          }
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnSystemNotification", prmSender.Name);
      }
    }

    /// <summary>
    /// Read the Menu from the library.
    /// </summary>
    private static void RNBLObj_OnMenuChange(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, clsMenuItem prmMenu)
    {
      try
      {
        // Used only for the log line, so a null menu or a null SubMenus list still logs 0 instead
        // of throwing.
        int prmMenuCounter = 0;
        if (prmMenu != null && prmMenu.SubMenus != null)
        {
          prmMenuCounter = prmMenu.SubMenus.Count;
        }
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnMenuChange => prmHouseNumber: {0}, prmRoomNumber: {1}, prmMenu.SubMenus.Count: {2}", prmHouseNumber, prmRoomNumber, prmMenuCounter), eLogActionType.RNBLEventOnMenuChange, prmSender.Name);

        //update house workspace menu for the house
        if (CommandHelpers.DicHouseWorkSpaces.ContainsKey(prmHouseNumber))
        {
          CommandHelpers.DicHouseWorkSpaces[prmHouseNumber].Menu = prmMenu;
          CommandHelpers.DicHouseWorkSpaces[prmHouseNumber].DicMenuItemsForLayout = clsMngIns_CommandHelpers.CreateDicMenuItemsForLayout(prmMenu);
        }

        if (OnMenuChange != null)
        {
          OnMenuChange(prmHouseNumber, prmRoomNumber, prmMenu, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnMenuChange", prmSender.Name);
      }
    }

    /// <summary>
    /// Handle alarm change event from library notification.
    /// </summary>
    /// <param name="prmHouseNumber">The house number.</param>
    /// <param name="lsAlarm">The List of alarms.</param>
    private static void RNBLObj_OnAlarmChanged(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, List<AlarmData> lsAlarm)
    {
      try
      {
        // Logs the event, then forwards the alarm list unchanged with the shared CommandHelpers.
        // Exceptions from subscribers are logged, not rethrown.
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnAlarmChanged => prmHouseNumber: {0}, prmRoomNumber: {1}", prmHouseNumber, prmRoomNumber), eLogActionType.RNBLEventOnAlarmChanged, prmSender.Name);

        if (OnAlarmChanged != null)
        {
          OnAlarmChanged(prmHouseNumber, prmRoomNumber, lsAlarm, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnAlarmChanged", prmSender.Name);
      }
    }

    /// <summary>
    /// Check the Temerature Reminder Message.
    /// </summary>
    private static void RNBLObj_OnTempReminderMsgShow(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, clsTempReminderStatus prmTempReminderMsg)
    {
      try
      {
        // Forwards the reminder with the shared CommandHelpers. Confirmation comes back through
        // ConfirmTempReminder, which is routed by house number.
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnTempReminderMsgShow => prmHouseNumber: {0}, prmRoomNumber: {1}", prmHouseNumber, prmRoomNumber), eLogActionType.RNBLEventOnTempReminderMsgShow, prmSender.Name);

        if (OnTempReminderMsgShow != null)
        {
          OnTempReminderMsgShow(prmHouseNumber, prmRoomNumber, prmTempReminderMsg, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnTempReminderMsgShow", prmSender.Name);
      }
    }

    /// <summary>
    /// Check for warning messages.
    /// </summary>
    private static void RNBLObj_OnWarningMsgShow(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, clsWarningStatus prmWarningMsg)
    {
      try
      {
        // Forwards the warning with the shared CommandHelpers. Confirmation comes back through
        // ConfirmWarning.
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnWarningMsgShow => prmHouseNumber: {0}, prmRoomNumber: {1}", prmHouseNumber, prmRoomNumber), eLogActionType.RNBLEventOnWarningMsgShow, prmSender.Name);

        if (OnWarningMsgShow != null)
        {
          OnWarningMsgShow(prmHouseNumber, prmRoomNumber, prmWarningMsg, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnWarningMsgShow", prmSender.Name);
      }
    }

    /// <summary>
    /// Shared with WaitForHouseScanToBeReady. Each scan-progress event moves it forward, which
    /// postpones the scan timeout.
    /// </summary>
    private static DateTime lastHouseScanProgressDT;
    /// <summary>
    /// event that returns house scan status 
    /// </summary>
    /// <param name="prmHouseNumber"></param>
    /// <param name="prmRoomNumber"></param>
    /// <param name="prmHouseScan"></param>
    private static void RNBLObj_OnScanProgress(IRNBLEngine prmSender, int prmHouseNumber, int prmRoomNumber, clsHouseScan prmHouseScan)
    {
      try
      {
        // Stamped before logging and forwarding, so the watchdog sees progress even if a
        // subscriber throws.
        lastHouseScanProgressDT = DateTime.Now;
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnScanProgress => prmHouseNumber: {0}", prmHouseNumber), eLogActionType.RNBLEventOnScanProgress, prmSender.Name);

        if (OnScanProgress != null)
        {
          OnScanProgress(prmHouseNumber, prmRoomNumber, prmHouseScan, CommandHelpers);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnScanProgress", prmSender.Name);
      }
    }

    /// <summary>
    /// Attached only to the RNBL Next engine, in InitController. The mapping is forwarded without
    /// CommandHelpers.
    /// </summary>
    private static void RNBLNextObj_OnSiteMappingChange(IRNBLEngine prmSender, Dictionary<int, clsSiteMapItem> prmDicSiteMapping)
    {
      try
      {
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("RNBL Event OnSiteMappingChange", eLogActionType.RNBLEventOnSiteMappingChange, prmSender.Name);

        if (OnSiteMappingChange != null)
        {
          OnSiteMappingChange(prmDicSiteMapping);
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLNextObj_OnSiteMappingChange", prmSender.Name);
      }
    }

    /// <summary>
    /// Reports the outcome of a send-to-all that SaveData returned early. Subscribers get the house
    /// number, the engine result and the error text.
    /// </summary>
    private static void RNBLObj_OnSendToAllStatus(IRNBLEngine prmSender, int prmHouseNumber, eRNBLResult prmResult, string prmErrMsg)
    {
      try 
      { 
        LogManagerObj.AddFullLogDetailsModeInfoMassageToLog(string.Format("RNBL Event OnSendToAllStatus => prmHouseNumber: {0}, prmResult: {1}, prmErrMsg: {2}", prmHouseNumber, prmResult, prmErrMsg), eLogActionType.RNBLEventSendToAllStatus, prmSender.Name);

        if (OnSendToAllStatus != null)
        {
          OnSendToAllStatus(prmHouseNumber, prmResult, prmErrMsg, CommandHelpers); 
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "RNBLObj_OnSendToAllStatus", prmSender.Name);
      }
    }

    /// <summary>
    /// The function is waiting for ControllerStatus value to be ready or in error before proceed.
    /// </summary>
    public static void WaitForControllerToBeReady()
    {
      // The deadline is computed once, before polling starts.
      DateTime timeoutExpireDT = DateTime.Now.AddSeconds(clsMngStat_AppSettings.MaxWaitForControllerToGetReadyInSeconds);

      // Stops on Ready, on ERROR, or at the deadline, checking every ThreadSleepMilliseconds.
      while (ControllerStatus != eSystemStates.Ready && ControllerStatus != eSystemStates.ERROR && timeoutExpireDT > DateTime.Now)
      {
        Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }

      // ERROR returns normally, so callers must check ControllerStatus themselves. For example,
      // with a 60 s limit and the status stuck at Searching, a TimeoutException is thrown after
      // about 60 s.
      if (ControllerStatus != eSystemStates.Ready && ControllerStatus != eSystemStates.ERROR)
      {
        throw new TimeoutException("WaitForControllerToBeReady timeout expired.");
      }
    }

    /// <summary>
    /// After receiving the first user connection notification, it handles OnSystemNotification event.
    /// </summary>
    public static void HandleFirstSignalrUserConnected()
    {
      // Only the first call has any effect. After it, new notifications are no longer buffered.
      if (!IsFirstSignalrUserConnected)
      {
        IsFirstSignalrUserConnected = true;

        if (OnSystemNotification != null && LstTempSystemNotification != null && LstTempSystemNotification.Count > 0)
        {
          // The buffer is detached before the event is raised. The flushed notifications are sent
          // with house and room set to -1.
          List<clsSystemNotification> currSystemNotification = LstTempSystemNotification;
          LstTempSystemNotification = null;
          OnSystemNotification(-1, -1, currSystemNotification, CommandHelpers);
        }
      }
    }

    /// <summary>
    /// Send confirm temp reminder notification.
    /// </summary>
    public static void ConfirmTempReminder(int prmHouseNumber)
    {
      IRNBLEngine currRNBLEngine;
      // Does nothing when the map is missing or the house is unknown. Otherwise the house's own
      // engine receives the confirmation.
      if (DicRNBLObjectsByHouseNumber != null && DicRNBLObjectsByHouseNumber.TryGetValue(prmHouseNumber, out currRNBLEngine))
      {
        currRNBLEngine.ConfirmTempReminder(prmHouseNumber);
      }
    }

    /// <summary>
    /// Send confirm warning notification.
    /// </summary>
    public static void ConfirmWarning(int prmHouseNumber)
    {
      IRNBLEngine currRNBLEngine;
      // Routed the same way as ConfirmTempReminder.
      if (DicRNBLObjectsByHouseNumber != null && DicRNBLObjectsByHouseNumber.TryGetValue(prmHouseNumber, out currRNBLEngine))
      {
        currRNBLEngine.ConfirmWarning(prmHouseNumber);
      }
    }

    /// <summary>
    /// This function watches the house scan and reports a timeout state when no progress arrives in time.
    /// </summary>
    public static void WaitForHouseScanToBeReady()
    {
      // The progress clock is reset at start so each scan gets the full
      // MaxWaitForHouseScanInMinutes window.
      lastHouseScanProgressDT = DateTime.Now;

      // Ends when the state handler clears the flag after all engines report Ready or
      // COMMUNICATION, or when the timeout below clears it.
      while (IsHouseScanInProgress)
      {
        // Measures the time since the last progress event. For example, with 5 minutes and
        // progress at minutes 0 and 3 but none after, the scan times out just after minute 8.
        if ((DateTime.Now - lastHouseScanProgressDT).TotalMinutes > clsMngStat_AppSettings.MaxWaitForHouseScanInMinutes)
        {
          IsHouseScanInProgress = false;

          if (DicRNBLEnginesRuntimeInfo.Count > 0)
          {
            // ScanTimeout is fed through the normal state handler, with the first engine the
            // runtime map enumerates as the sender. That sets ControllerStatus and forwards the
            // state, since ScanTimeout leaves the all-ready flag true.
            RNBLObj_OnSystemStateChanged(DicRNBLEnginesRuntimeInfo.First().Key, eSystemStates.ScanTimeout);
          }
        }
        else
        {
          Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
        }
      }
    }

    public static void SaveFarmHouses(List<int> prmHouseNumbers)
    {
      if (DicRNBLObjectsByHouseNumber != null)
      {
        // Iterates the per-house map, so an engine serving several houses receives the full list
        // once per house. For example, if engine A serves houses 1 and 2 and engine B serves house
        // 3, A is called twice and B once.
        foreach (IRNBLEngine currRNBLEngineObj in DicRNBLObjectsByHouseNumber.Values)
        {
          currRNBLEngineObj.SaveFarmHouses(prmHouseNumbers);
        }
      }
    }
  }
}
