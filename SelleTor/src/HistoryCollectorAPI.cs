/*
 * Runs a history collection over one or more RNBL engines and turns the tables they return into
 * exported files, which are then uploaded. StartHistoryCollector checks the arguments and fills
 * FTP fallbacks for JSON export, then starts RunTablesCollector on a background task. That method
 * reads silo data from a local HTTP service and gathers house info. It then registers one request
 * ID per table, per room when a house has rooms, and sends GetTable calls. Replies arrive in
 * RecieveTableCallBack, which stores each DataSet and, once a house or room has no pending IDs,
 * runs the configured exporters and uploaders. The request, response, house-info and silo maps are
 * instance state shared between the run task and those callbacks.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using log4net;
using RNBLEngine;
using SelleTor.Exporters;
using SelleTor.Model;
using SelleTor.Uploaders;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using DalraZo.Helpers;

namespace SelleTor
{
    public class HistoryCollectorAPI : IDisposable
    {
        /// <summary>
        /// A single named logger shared by every instance. Most failures in this class are logged
        /// or turned into notifications rather than rethrown.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger("SelleTor");

        /// <summary>
        /// The engine used for calls. InitControllers and GetHistoryTablesForHouses replace it, and
        /// RunTablesCollector switches it per house from _DicRNBLObjectsByHouseNumber, so after a
        /// run it holds the engine of the last house processed.
        /// </summary>
        private IRNBLEngine _rnblObj;
        private Task _historyCollectorTask;
        /// <summary>
        /// Copied into every ExportParams. It stays null until SetOpticFlockValue is called.
        /// </summary>
        private float? _OpticFlocValue = null;
        private CollectorSettings _historyCollectorSettings;
        // cancellation
        private CancellationToken _cancellationToken;
        /// <summary>
        /// Created here so that StopHistoryCollector and Dispose can call Cancel before any run has
        /// started. StartHistoryCollector replaces it with a fresh source for each run.
        /// </summary>
        private CancellationTokenSource _collectorTokenSource = new CancellationTokenSource();
        /// <summary>
        /// Cleared when a run starts. Set by StopHistoryCollector and by the cancellation handler
        /// in RunTablesCollector.
        /// </summary>
        private bool _isCollectorCanceled;

        /// <summary>
        /// Chosen per house in RunTablesCollector. It is false when the engine's runtime type is
        /// exactly clsRNBLEngine and true for any other implementation. It is passed to the XML and
        /// JSON exporters.
        /// </summary>
        private bool _isNewControllerType;
        /// <summary>
        /// Becomes true after the first successful listener registration in CollectSiloData, so
        /// each instance sends that registration only until one succeeds.
        /// </summary>
        public bool _isFeedCastServiceRegistered;

        #region Dictionaries

        // main hosue
        private Dictionary<int, Dictionary<int, string>> _selectedTablesByHouses = new Dictionary<int, Dictionary<int, string>>();
        /// <summary>
        /// Pending request IDs for the current run. The key is the house number when the house has
        /// no rooms, or the room number otherwise. A key is removed once all its IDs are answered,
        /// and an empty dictionary marks the end of the run.
        /// </summary>
        private Dictionary<int, System.Collections.Generic.List<string>> _tableRequestsByHouse = new Dictionary<int, List<string>>();

        /// <summary>
        /// Received DataSets, keyed like _tableRequestsByHouse and then by menu ID. The whole map
        /// is cleared once every pending request has been answered.
        /// </summary>
        private readonly Dictionary<int, Dictionary<int, DataSet>> _tableResponsesByHouse =
            new Dictionary<int, Dictionary<int, DataSet>>();

        /// <summary>
        /// House info strings per house number, including FarmName and DeviceId. For houses with
        /// rooms, the RoomNumber entry is rewritten by the room loop.
        /// </summary>
        private readonly Dictionary<int, Dictionary<string, string>> _housesInfo =
            new Dictionary<int, Dictionary<string, string>>();

        /// <summary>
        /// House info table per house number, as returned by GetHouseInfoDT. It goes to the
        /// exporters alongside _housesInfo.
        /// </summary>
        private readonly Dictionary<int, DataTable> _housesInfoDT =
            new Dictionary<int, DataTable>();

        /// <summary>
        /// The working folder after the possible drive switch. StartHistoryCollector sends exports
        /// to its CollectorOutput subfolder.
        /// </summary>
        private readonly string _workingFolder;
        /// <summary>
        /// Keeps the path exactly as the caller passed it, before any drive switch.
        /// </summary>
        private readonly string _licenseFolder;

        // set RNBL objs from main app
        private ConcurrentDictionary<int, IRNBLEngine> _DicRNBLObjectsByHouseNumber;

        // siloSettings

        private Dictionary<int, Dictionary<int, int>> _SiloSettingsByHouse = new Dictionary<int, Dictionary<int, int>>();

        #endregion Dictionaries

        /// <summary>
        /// The API basic constructor.
        /// </summary>
        /// <param name="workingFolder">The full path to the working folder.</param>
        /// <param name="dicRNBLObjectsByHouseNumber">used to set RNBL objs for Dispose</param>
        public HistoryCollectorAPI(string workingFolder, ConcurrentDictionary<int, IRNBLEngine> dicRNBLObjectsByHouseNumber = null)
        {
            // This may stay null until StartHistoryCollector supplies the engine map.
            _DicRNBLObjectsByHouseNumber = dicRNBLObjectsByHouseNumber;
            _licenseFolder = workingFolder;
            // Logging is pointed at the switched path, not at the one the caller passed.
            _workingFolder = Globals.SwitchPathToDriveDIfAvailable(workingFolder);
            Globals.SetLoggerPath(_workingFolder);
        }

        // colleciotn settings

        private RootBinData _rootBinData = new RootBinData();

        /// <summary>
        /// Fires when the collector sends a notification to the main app GUI.
        /// </summary>
        public event EventHandler<GUINotificationEventArgs> NotifyGUI;

        /// <summary>
        /// Init the RNBL and the HistoryCollectorAPI controllers.
        /// </summary>
        public IRNBLEngine InitControllers(string commPort, int baudrate, eCommType commType, string workingFolder, string inboxFolder, string outboxFolder, string completeFolder, string errorFolder, List<int> housesList, bool isOfflineCommunication)
        {
            // A previous engine is disposed before a new one is built, so at most one engine
            // created here is alive.
            if (_rnblObj != null)
            {
                _rnblObj.Dispose();
                _rnblObj = null;
            }

            var guiConfig = new GUIConfig
            {
                Baudrate = baudrate,
                CommunicationType = commType,
                COM_PORT = commPort,
                ProtocolCompleteFolder = completeFolder,
                ProtocolErrorFolder = errorFolder,
                ProtocolInboxFolder = inboxFolder,
                ProtocolOutboxFolder = outboxFolder,
                WorkingFolder = workingFolder,
                IsOfflineCommunication = isOfflineCommunication
            };

            // Handlers are attached before InitializeTouch is called on the new engine.
            _rnblObj = new clsRNBLEngine(eInterfaceConfiguration.None, guiConfig, housesList);
            RegisterEvents();
            _rnblObj.InitializeTouch();
            // The new engine is returned to the caller and also kept in _rnblObj for later calls.
            return _rnblObj;
        }

        /// <summary>
        /// Gets the history tables for the specified houses.
        /// The Collector will open as many tables as allowed by the RNBL.
        /// </summary>
        /// <param name="rnblObject">RNBL object for the house from the main app</param>
        /// <returns>
        /// A dictionary that gives us the history tables by house numeric ID, then by table name
        /// and corresponding ID.
        /// </returns>
        public Dictionary<int, Dictionary<int, string>> GetHistoryTablesForHouses(clsRNBLEngine rnblObject)
        {
            try
            {
                // A null engine returns null instead of throwing. A non-null engine replaces
                // _rnblObj, so later calls on this instance also use it.
                if (rnblObject == null) return null;
                _rnblObj = rnblObject;

                return GetHistoryTablesForHouses();
            }
            catch (Exception ex)
            {
                Log.Error("Failed to get history tables from RNBL.", ex);
                // Any engine failure is logged and returns null, the same result as a null
                // argument.
                return null;
            }
        }

        /// <summary>
        /// Starts the collector process.
        /// </summary>
        /// <param name="dicRnblObjectsByHouseNumber">The RNBL objects by house number.</param>
        /// <param name="settings">The collector settings, including the selected history tables by houses.</param>
        /// <param name="SiloSettingsByHouse">The silo settings by house.</param>
        /// <returns>
        /// True if the process started successfully, false otherwise.
        /// </returns>
        public bool StartHistoryCollector(ConcurrentDictionary<int, IRNBLEngine> dicRnblObjectsByHouseNumber, CollectorSettings settings, Dictionary<int, Dictionary<int, int>> SiloSettingsByHouse = null)
        {
            try
            {
                // A new start is refused only while the previous task is in the Running state. A
                // task that has finished or not yet started does not block it.
                if (_historyCollectorTask?.Status == TaskStatus.Running)
                {
                    Log.Error("Main Screen Collector already running.");
                    return false;
                }

                _isCollectorCanceled = false;

                // Argument failures are reported through the collector notification event with the
                // Failed state, in addition to the false return.
                if (dicRnblObjectsByHouseNumber == null)
                {
                    CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Error in running params, RNBL is empty.", false, CollectStateEnum.Failed, string.Empty);
                    return false;
                }

                _DicRNBLObjectsByHouseNumber = dicRnblObjectsByHouseNumber;

                if (settings == null)
                {
                    CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Error in running params, settings are empty.", false, CollectStateEnum.Failed, string.Empty);
                    return false;
                }

                //act4.8: if json and ftp not supplied then use sydanix ftp
                if (settings.ExportTypes.Contains(ExportTypeEnum.json) && string.IsNullOrWhiteSpace(settings.FtpHostAddress))
                {
                    // When JSON export has no host, the host comes from application settings, the
                    // port is 21 and the credentials come from appSettings. The caller's settings
                    // object is changed in place, so the fallback stays after this call.
                    settings.FtpHostAddress = Properties.Settings.Default.FallbackFtpHostAddress;
                    settings.FtpPortNumber = 21;
                    settings.FtpUserName = ConfigurationManager.AppSettings["FallbackFtpUserName"];
                    settings.FtpPassword = ConfigurationManager.AppSettings["FallbackFtpPassword"];
                    settings.FtpTargetFolder = "Sydanix";
                }

                // The path for saved files is overwritten on every start, whatever the caller set.
                _historyCollectorSettings = settings;
                settings.LocalFolderForSavedFile = _workingFolder + @"\CollectorOutput";

                // Each run gets a new source because a cancelled CancellationTokenSource cannot be
                // reset.
                _collectorTokenSource = new CancellationTokenSource();
                _cancellationToken = _collectorTokenSource.Token;
                // The token goes to Task.Run, so an already-cancelled token stops the task from
                // starting. It also goes to the collector, which checks it once per house.
                _historyCollectorTask = Task.Run(() => RunTablesCollector(settings.SelectedHistoryTablesByHouses, _cancellationToken), _cancellationToken);

                // When null is passed, the lookup in FillSiloCapacity throws inside its own catch,
                // and every export gets an empty capacity map.
                _SiloSettingsByHouse = SiloSettingsByHouse;
                return true;
            }
            catch (Exception ex)
            {
                Log.Error("Unable to start collector.", ex);
                return false;
            }
        }

        public FTPConnectionResult TestFtpConnection(CollectorSettings settings)
        {
            // The test is skipped and reported as a success when auto-collect is off, or when JSON
            // export would use the fallback host. That covers both a host that is not set yet and
            // one that StartHistoryCollector already filled in.
            if (!settings.IsAutoCollect
                || ((string.IsNullOrWhiteSpace(settings.FtpHostAddress)
                && settings.ExportTypes.Contains(ExportTypeEnum.json))
                || (settings.FtpHostAddress == Properties.Settings.Default.FallbackFtpHostAddress && settings.ExportTypes.Contains(ExportTypeEnum.json)))) //act4.8
            {
                return SkipTest();
            }

            // The result starts as a failure. A null or empty delivery list, one holding only
            // Email or unknown types, or an exception before any test completes all return this
            // failure.
            var ftpConnectionResult = new FTPConnectionResult
            {
                Success = false,
                ErrorMessage = FTPErrorMessageEnum.FailedToTestFTPConnection,
                ErrorType = FTPErrorTypeEnum.Exception
            };
            if (settings.DeliveryTypes == null)
            {
                return ftpConnectionResult;
            }

            try
            {
                // FTP and SFTP types are tested in list order, and each result replaces the
                // previous one. The loop stops at the first failure, so a success means every
                // tested type connected. Example: with Ftp then SFtp, an Ftp success followed by
                // an SFtp failure returns the SFtp failure.
                foreach (var dt in settings.DeliveryTypes)
                {
                    ICollectorUploader uploader;
                    switch (dt)
                    {
                        case DeliveryTypeEnum.Email:
                            Log.Error($"Unable to test ftp on {dt}");
                            continue;

                        case DeliveryTypeEnum.Ftp:
                            uploader = new FtpUploader();
                            break;

                        case DeliveryTypeEnum.SFtp:
                            uploader = new SftpUploader();
                            break;

                        default:
                            Log.Error($"{dt} is as unknown delivery type.");
                            continue;
                    }

                    Log.Debug($"Starting Test {dt} Connection.");
                    // An exception thrown after an earlier test passed is only logged, and the
                    // earlier result is returned.
                    ftpConnectionResult = uploader.TestConnection(settings);
                    Log.Debug($"Test {dt} Connection finished, returning {ftpConnectionResult.Success} result");
                    if (!ftpConnectionResult.Success)
                        break;
                }
            }
            catch (Exception e)
            {
                Log.Error("Error testing ftp connection.", e);
            }

            return ftpConnectionResult;
        }

        private FTPConnectionResult SkipTest()
        {
            // A success result with no error, used when no connection test applies.
            return new FTPConnectionResult
            {
                Success = true,
                ErrorMessage = FTPErrorMessageEnum.None,
                ErrorType = FTPErrorTypeEnum.None,
                ExceptionMessage = string.Empty
            };
        }

        /// <summary>
        /// Stops the history collector process.
        /// </summary>
        /// <returns>
        /// True if the process stopped successfully, false otherwise.
        /// </returns>
        public bool StopHistoryCollector()
        {
            // Cancellation is noticed only by the per-house check in RunTablesCollector. Requests
            // already sent are not withdrawn here, and the method returns true whatever the state
            // of the run.
            _collectorTokenSource.Cancel(true);
            _isCollectorCanceled = true;
            return true;
        }

        /// <summary>
        /// RNB full cleanup
        /// </summary>
        public void Dispose()
        {
            // The task and token source are disposed only when no run is active. A running task is
            // only signalled to cancel, because disposing a Task that has not completed throws
            // InvalidOperationException.
            _rnblObj?.Dispose();
            if (_historyCollectorTask == null || _historyCollectorTask.IsCompleted)
            {
                _historyCollectorTask?.Dispose();
                _collectorTokenSource?.Dispose();
            }
            else
            {
                _collectorTokenSource?.Cancel();
            }
        }

        private void DeleteAllFilesFromLocalFolder(string strPath)
        {
            try
            {
                // A null or empty path does nothing.
                if (string.IsNullOrEmpty(strPath))
                    return;

                DirectoryInfo di = new DirectoryInfo(strPath);
                var files = di.GetFiles();

                // Only the top-level files are deleted, not subfolders. The first failure is
                // logged and stops the remaining deletions.
                foreach (var fi in files)
                {
                    fi.Delete();
                }
            }
            catch (Exception ex)
            {
                Log.Error("Error deleting files", ex);
            }
        }

        // act4.8 - obsolete
        private bool IsUploadServiceIsRuning()
        {
            // Always returns false, so in RecieveTableCallBack the upload step depends only on the
            // export producing a path.
            Log.Info("The service FTPDataUploaderService is not running");
            return false;
        }

        #region Private methods

        /// <summary>
        /// Receive the response from each table.
        /// </summary>
        private void RecieveTableCallBack(eRNBLResult result, int fromHouse, int fromRoom, int menuId, string requestId,
            DataSet data)
        {
            // The key is the room when the room number is positive and the house otherwise,
            // matching how RunTablesCollector registered the IDs. Example: house 3, room 2 gives
            // key 2. House 3, room 0 gives key 3.
            int realKey = fromRoom > 0 ? fromRoom : fromHouse;
            // Replies for a key or ID not registered in the current run are ignored. That includes
            // replies arriving after a cancel or failure has cleared the pending map.
            if (!_tableRequestsByHouse.ContainsKey(realKey))
                return;

            if (!_tableRequestsByHouse[realKey].Contains(requestId))
                return;

            if (data != null)
            {
                if (_tableResponsesByHouse.ContainsKey(realKey))
                {
                    // A copy is stored, so the stored tables do not share the DataSet instance the
                    // engine passed in.
                    DataSet dataSetClone = data.Copy();
                    if (_tableResponsesByHouse[realKey].ContainsKey(menuId))
                    {
                        // A repeated reply for the same menu ID replaces the earlier DataSet
                        // instead of throwing on a duplicate key.
                        _tableResponsesByHouse[realKey][menuId] = dataSetClone;
                    }
                    else
                    {
                        _tableResponsesByHouse[realKey].Add(menuId, dataSetClone);
                    }
                }
                else
                {
                    _tableResponsesByHouse.Add(realKey, new Dictionary<int, DataSet>());
                    DataSet dataSetClone = data.Copy();
                    _tableResponsesByHouse[realKey].Add(menuId, dataSetClone);
                }
            }
            else
            {
                // A null result is stored as an empty DataSet, so the menu ID is still present in
                // TablesToExport.
                if (_tableResponsesByHouse.ContainsKey(realKey))
                {
                    if (_tableResponsesByHouse[realKey].ContainsKey(menuId))
                    {
                        _tableResponsesByHouse[realKey][menuId] = new DataSet();
                    }
                    else
                    {
                        _tableResponsesByHouse[realKey].Add(menuId, new DataSet());
                    }
                }
                else
                {
                    _tableResponsesByHouse.Add(realKey, new Dictionary<int, DataSet>());
                    _tableResponsesByHouse[realKey].Add(menuId, new DataSet());
                }
            }

            // Removing the answered ID means the export below runs once per key, when its last
            // pending ID is answered.
            _tableRequestsByHouse[realKey].Remove(requestId);
            if (_tableRequestsByHouse[realKey].Count == 0)
            {
                // Each configured export type gets its own exporter. Unknown types are logged and
                // skipped.
                foreach (var exportType in _historyCollectorSettings.ExportTypes)
                {
                    clsExporter exporter;
                    switch (exportType)
                    {
                        case ExportTypeEnum.MainScreenText:
                            exporter = new MainScreenTextExporter();
                            break;

                        case ExportTypeEnum.Excel:
                            exporter = new ExcelExporter();
                            break;

                        case ExportTypeEnum.xml:
                            exporter = new XMLExporter(this._isNewControllerType);
                            break;

                        case ExportTypeEnum.xmlSydaNix:
                            exporter = new XMLExporterSydaNix();
                            break;

                        case ExportTypeEnum.json:
                            exporter = new JSONExporter(this._isNewControllerType);
                            break;

                        default:
                            Log.Error($"{exportType} is as unknown export type.");
                            continue;
                    }

                    // TableToExport is the response for menu 0 if there is one, otherwise null.
                    // The full set is passed in TablesToExport.
                    DataSet curTableResponse = _tableResponsesByHouse[realKey].ContainsKey(0) ? _tableResponsesByHouse[realKey][0] : null;
                    // act4.8
                    Dictionary<int, int> SiloCapacity = FillSiloCapacity(fromHouse);
                    // House info, house table, selected tables and silo capacity are looked up by
                    // house number, while the responses use realKey.
                    ExportParams exportParams = new ExportParams
                    {
                        HouseInfo = _housesInfo[fromHouse],
                        HouseInfoDT = _housesInfoDT[fromHouse],
                        HouseNumber = fromHouse,
                        Path = _historyCollectorSettings.LocalFolderForSavedFile,
                        TableToExport = curTableResponse,
                        TablesToExport = _tableResponsesByHouse[realKey],
                        ListOfCommands = _selectedTablesByHouses[fromHouse],
                        DicMTecHousesDeviceIds = _historyCollectorSettings.DicMTecHousesDeviceIds,
                        SiloCapacity = SiloCapacity,
                        OpticFlocValue = this._OpticFlocValue
                    };
                    string filePath;
                    // The finally block disposes the exporter even when Export throws.
                    try
                    {
                        filePath = exporter.Export(exportParams);
                    }
                    finally
                    {
                        exporter.Dispose();
                    }
                    // A null path means there is nothing to upload for this export type.
                    if (filePath != null && !IsUploadServiceIsRuning())
                    {
                        // The same file is uploaded once per delivery type. Each outcome is
                        // reported as FileSent or FileSendingFailed together with the file path,
                        // and Email and unknown types are logged and skipped.
                        foreach (var deliveryTypeEnum in _historyCollectorSettings.DeliveryTypes)
                        {
                            ICollectorUploader uploader;
                            switch (deliveryTypeEnum)
                            {
                                case DeliveryTypeEnum.Email:
                                    Log.Error($"{deliveryTypeEnum} is not yet implemented.");
                                    continue;

                                case DeliveryTypeEnum.Ftp:
                                    uploader = new FtpUploader();
                                    break;

                                case DeliveryTypeEnum.SFtp:
                                    uploader = new SftpUploader();
                                    break;

                                default:
                                    Log.Error($"{deliveryTypeEnum} is as unknown delivery type.");
                                    continue;
                            }

                            var connectionResult = uploader.UploadFile(_historyCollectorSettings, filePath, false);
                            if (connectionResult.Success)
                            {
                                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "File sent successfully", true, CollectStateEnum.FileSent, filePath);
                            }
                            else
                            {
                                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, $"Sending file failed with the reason {connectionResult.ErrorMessage}", false, CollectStateEnum.FileSendingFailed, filePath);
                            }
                        }
                    }
                }

                // Removing the key marks this house or room as finished.
                _tableRequestsByHouse.Remove(realKey);
            }

            // When every key is gone, the stored responses are cleared and Completed is raised.
            // That happens once per run, on whichever callback answers the last ID.
            if (_tableRequestsByHouse.Count == 0)
            {
                _tableResponsesByHouse.Clear();
                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Collection Process Has Ended.", true, CollectStateEnum.Completed, string.Empty);
            }
        }

        /// <summary>
        /// Register all events we need from the RNBL.
        /// </summary>
        private void RegisterEvents()
        {
            // Subscribes to the engine built in InitControllers. Engines taken from the map during
            // a run are not subscribed here.
            _rnblObj.OnSiteControllersReady += RNBLObj_OnSiteControllersReady;
            _rnblObj.OnSystemNotification += RNBLObj_OnSystemNotification;
            _rnblObj.OnSystemStateChanged += RNBLObj_OnSystemStateChanged;
            _rnblObj.OnHousesFound += RNBLObj_OnHousesFound;
            _rnblObj.OnUnitsChanged += RNBLObj_OnUnitsChanged;
            _rnblObj.OnScanProgress += RNBLObj_OnScanProgress;
            _rnblObj.OnSystemConfigChange += RNBLObj_OnSystemConfigChange;
        }

        /// <summary>
        /// Gets the history tables for the specified houses.
        /// The Collector will open as many tables as allowed by the RNBL.
        /// </summary>
        /// <returns>
        /// A dictionary that gives us the history tables by house numeric ID, then by table name
        /// and corresponding ID.
        /// </returns>
        private Dictionary<int, Dictionary<int, string>> GetHistoryTablesForHouses()
        {
            // Each call is identified by a new GUID.
            var callArgs = new GetHistoryTablesCallArguments(Guid.NewGuid().ToString());
            return _rnblObj.GetHistoryTables(callArgs);
        }

        /// <summary>
        /// Runs the history tables collector.
        /// </summary>
        /// <param name="selectedHistoryTablesByHouses">
        /// The history tables collection from the main app, to specify which tables are to be
        /// collected.
        /// </param>
        private void RunTablesCollector(Dictionary<int, Dictionary<int, string>> selectedHistoryTablesByHouses,
                CancellationToken cancellationToken)
        {
            try
            {
                #region FeedCast Data Collection
                // Silo data is read first and kept in _rootBinData, where FindCapacityByBinID
                // reads it during the exports.
                this._rootBinData = this.CollectSiloData();
                #endregion FeedCast Data Collection

                bool isCommandSent = false;
                // Pending requests left from an earlier run are dropped before new IDs are
                // registered.
                _tableRequestsByHouse.Clear();
                _selectedTablesByHouses = selectedHistoryTablesByHouses;

                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Collection process started.", true, CollectStateEnum.Started, string.Empty);

                //loop on houses seleccted
                foreach (var curHouse in _selectedTablesByHouses)
                {
                    // Cancellation is checked only at the start of each house. The resulting
                    // OperationCanceledException is caught by the Cancelled handler below.
                    CheckCancellation(cancellationToken);
                    int numberOfRooms = 0;
                    string _strMacAddress = string.Empty;
                    // The MAC address is read again for every house and is used to build the
                    // default device ID.
                    using (LicenseValidator licence = new LicenseValidator())
                        _strMacAddress = licence.GetMacAddress(); //act4.7.8--> 

                    try
                    {
                        //act4.12.1 - moved up from down. intererate only RNBLObjects with existing keys
                        if (!_DicRNBLObjectsByHouseNumber.ContainsKey(curHouse.Key))
                        {
                            continue;
                        }
                        
                        if (!(_DicRNBLObjectsByHouseNumber[curHouse.Key] is null))
                            _rnblObj = _DicRNBLObjectsByHouseNumber[curHouse.Key];

                        //act4.8: isNewControllerType. if the object is clsRNBLEngine (CCS) then isNewControllerType = false
                        if (_rnblObj.GetType().Equals(typeof(clsRNBLEngine)))
                            this._isNewControllerType = false;
                        else
                            this._isNewControllerType = true;

                        DataTable dtHouseInfo = _rnblObj.GetHouseInfoDT(curHouse.Key);

                        if (_housesInfoDT.ContainsKey(curHouse.Key))
                            _housesInfoDT[curHouse.Key] = dtHouseInfo;
                        else
                            _housesInfoDT.Add(curHouse.Key, dtHouseInfo);

                        Dictionary<string, string> houseInfo = _rnblObj.GetHouseInfo(curHouse.Key);

                        // A configured farm name overrides the engine's value. When the engine has
                        // no FarmName, the setting is added, even if it is null.
                        if (houseInfo.ContainsKey("FarmName"))
                            houseInfo["FarmName"] = (_historyCollectorSettings.FarmName == null) ? houseInfo["FarmName"] : _historyCollectorSettings.FarmName;
                        else
                            houseInfo.Add("FarmName", _historyCollectorSettings.FarmName);

                        // A missing or non-numeric room count leaves numberOfRooms at 0, so the
                        // house is collected as a single unit.
                        if (houseInfo.ContainsKey("NumberOfRooms"))
                            if (!int.TryParse(houseInfo["NumberOfRooms"], out numberOfRooms))
                                numberOfRooms = 0;

                        //act4.7.9 return feature of deviceID
                        string _strDeviceId = $"{_strMacAddress}H{curHouse.Key}R"; //act4.7.8
                        // The default device ID is the MAC address, then "H", the house number and
                        // "R". For house 4 that is the MAC followed by H4R. It is added only when
                        // the engine did not supply a DeviceId.
                        if (!houseInfo.ContainsKey("DeviceId"))
                            houseInfo.Add("DeviceId", _strDeviceId); //act4.7.8

                        if (_housesInfo.ContainsKey(curHouse.Key))
                            _housesInfo[curHouse.Key] = houseInfo;
                        else
                            _housesInfo.Add(curHouse.Key, houseInfo);
                    }
                    catch (Exception ex)
                    {
                        // A house whose info cannot be read is skipped, and no request IDs are
                        // registered for it.
                        Log.Error($"Failed to read house info for house {curHouse.Key}.", ex);
                        continue;
                    }


                    // Maps a running index to a request ID, and the sending loops below use the
                    // IDs in the same order. Example: 2 rooms and 3 tables give indexes 0 to 5,
                    // room 1 first.
                    Dictionary<int, String> CurHouseCollectionTypes = new Dictionary<int, string>();
                    int requestsCounter = 0;

                    if (numberOfRooms == 0)
                    {
                        // All IDs for the house are registered before any GetTable call. Otherwise
                        // an early reply could empty the list and end the house before its other
                        // tables were requested.
                        _tableRequestsByHouse.Add(curHouse.Key, new List<string>());

                        foreach (var curTable in curHouse.Value)
                        {
                            string requestId = Guid.NewGuid().ToString();
                            _tableRequestsByHouse[curHouse.Key].Add(requestId);
                            CurHouseCollectionTypes.Add(requestsCounter, requestId);
                            requestsCounter++;
                        }
                    }
                    else
                    {
                        for (int roomCounter = 1; roomCounter <= numberOfRooms; roomCounter++) //act4.6.7.10 : act4.8 "<" -> "<="
                        {
                            // Room keys are the room numbers themselves, 1 through numberOfRooms.
                            _tableRequestsByHouse.Add(roomCounter, new List<string>());

                            foreach (var curTable in curHouse.Value)
                            {
                                string requestId = Guid.NewGuid().ToString();
                                _tableRequestsByHouse[roomCounter].Add(requestId);
                                CurHouseCollectionTypes.Add(requestsCounter, requestId);
                                requestsCounter++;
                            }
                        }
                    }

                    // Reset so that the sending order matches the registration order.
                    requestsCounter = 0;

                    if (numberOfRooms == 0)
                    {
                        foreach (var curTable in curHouse.Value)//loop on each scheculed table within a house
                        {
                            // A roomless house waits 3 seconds before each table request except
                            // the first.
                            if (requestsCounter > 0)
                                System.Threading.Thread.Sleep(3000); // wait 3 seconds between each file //act4.12.1 sleep 1000 -> 3000. because of missing ID data

                            // Room 0 sends the reply under the house key, and every reply is
                            // routed to RecieveTableCallBack.
                            GetTableCallArguments callArgs = new GetTableCallArguments(
                                CurHouseCollectionTypes[requestsCounter],
                                "HistoryCollector",
                                curHouse.Key,
                                0,
                                curTable.Key,
                                _rnblObj.GUIConfigSet.ClientLanguageIndex,
                                RecieveTableCallBack,
                                false,
                                true);

                            isCommandSent = true;
                            _rnblObj.GetTable(callArgs);
                            requestsCounter++;
                        }
                    }
                    else
                    {
                        for (int roomCounter = 1; roomCounter <= numberOfRooms; roomCounter++) //act4.6.7.10 : act4.8 "<" -> "<="
                        {
                            // Each room after the first waits 500 ms before its tables are
                            // requested.
                            if (roomCounter > 1)
                                System.Threading.Thread.Sleep(500);
                            if (_housesInfo.ContainsKey(curHouse.Key))
                            {
                                Dictionary<string, string> houseInfo = _housesInfo[curHouse.Key];
                                // RoomNumber is updated only when the engine supplied that key.
                                // The dictionary is the same instance stored in _housesInfo, so
                                // exports read whichever value the loop set last.
                                if (houseInfo.ContainsKey("RoomNumber"))

                                    //act5.0.0 - changed to match new ids of subRooms
                                    houseInfo["RoomNumber"] = roomCounter.ToString();

                                _housesInfo[curHouse.Key] = houseInfo;

                            }

                            foreach (var curTable in curHouse.Value)
                            {
                                // requestsCounter keeps counting across rooms, so this test skips
                                // the pause for the house's first two requests only. Example: 2
                                // rooms with 2 tables send indexes 0 and 1 without a pause, and 2
                                // and 3 after 500 ms.
                                if (requestsCounter > 1)
                                    System.Threading.Thread.Sleep(500);
                                GetTableCallArguments callArgs = new GetTableCallArguments(
                                   CurHouseCollectionTypes[requestsCounter],
                                    "HistoryCollector",
                                    curHouse.Key,
                                    roomCounter,
                                    curTable.Key,
                                    _rnblObj.GUIConfigSet.ClientLanguageIndex,
                                    RecieveTableCallBack,
                                    false,
                                    true);

                                isCommandSent = true;
                                _rnblObj.GetTable(callArgs);
                                requestsCounter++;
                            }
                        }
                    }
                }

                // When no request was sent, because every house was skipped or had no tables,
                // Failed is reported and pending keys are cleared.
                if (!isCommandSent)
                {
                    CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Could not get houses info.", false, CollectStateEnum.Failed, string.Empty);
                    _tableRequestsByHouse.Clear();
                }
            }
            catch (OperationCanceledException)
            {
                // After a cancel, clearing the pending map makes later replies fall out at the key
                // check in the callback.
                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Collection process canceled.", false, CollectStateEnum.Cancelled, string.Empty);
                _isCollectorCanceled = true;
                _tableRequestsByHouse.Clear();
            }

            catch (Exception)
            {
                // Any other exception is reported as a connection failure, without being logged.
                CollectorEvents.RaiseCollectorNotificationEvent(this, CollectTypeEnum.MainScreen, "Could not connect to houses.", false, CollectStateEnum.Failed, string.Empty);
                _tableRequestsByHouse.Clear();
            }
        }
        /// <summary>
        /// The HTTP work runs on a pool thread and Wait blocks the collector until it is done. Only
        /// the resulting dictionary decides what is returned.
        /// </summary>
        private RootBinData CollectSiloData()
        {
            Dictionary<string, string> dicOut = new Dictionary<string, string>();
            RootBinData rootBinData = new RootBinData();

            // act4.8: changed to async

            Task.Run(async () =>
            {
                using (var client = new HttpClient())
                {
                    try
                    {
                        // Reads the latest feed data from a service on the local machine. A
                        // non-success status throws and sets IsOK to false.
                        var apiEndpoint = $"http://localhost:34568/LBSService/FeedCast_LastRead";
                        var response = await client.GetAsync(apiEndpoint);
                        response.EnsureSuccessStatusCode();

                        var responseContent = await response.Content.ReadAsStringAsync();
                        if (responseContent != null)
                        {
                            dicOut["IsOK"] = "true";
                            dicOut["Data"] = responseContent;

                            // After a successful read, a listener registration is sent until one
                            // succeeds. A failure there also sets IsOK to false, discarding the
                            // data already read.
                            if (!_isFeedCastServiceRegistered)
                            {
                                var response_2 = $"http://localhost:34568/LBSService/RegisterListener?request=register&host=13579";
                                var response_21 = await client.GetAsync(response_2);
                                response_21.EnsureSuccessStatusCode();

                                var responseContent_21 = await response_21.Content.ReadAsStringAsync();

                                _isFeedCastServiceRegistered = true;
                            }

                            

                        }
                    }
                    catch (Exception)
                    {
                        dicOut["ErrorMessage"] = "Unable to read external device";
                        dicOut["IsOK"] = "false";
                    }

                }
            }).Wait();

            try
            {
                // Data is kept only when it parses and FeedCast_Status is "connected". A missing
                // key or a parse error is swallowed and leaves an empty RootBinData.
                if (dicOut["IsOK"] == "true")
                {
                    rootBinData = JsonConvert.DeserializeObject<RootBinData>(dicOut["Data"]);

                    if (rootBinData.FeedCast_Status != "connected")
                        rootBinData = new RootBinData();
                }
            }
            catch (Exception)
            {

            }

            return rootBinData;
        }

        private Dictionary<int, int> FillSiloCapacity(int houseNumber)
        {
            // For each silo setting of the house, a nonzero bin ID maps to that bin's feed level
            // and zero maps to -1. Example: {1:12, 2:0} gives {1: level of bin 12, 2: -1}. Any
            // exception returns the entries built so far.
            Dictionary<int, int> dicSiloCap = new Dictionary<int, int>();
            try
            {
                if (!_SiloSettingsByHouse.ContainsKey(houseNumber))
                    return dicSiloCap;
                foreach (KeyValuePair<int, int> record in _SiloSettingsByHouse[houseNumber])
                {
                    if (record.Value != 0)
                    {
                        dicSiloCap.Add(record.Key, FindCapacityByBinID(record.Value));
                    }
                    else
                    {
                        dicSiloCap.Add(record.Key, -1);
                    }
                }

                ;
            }
            catch (Exception)
            {

            }
            return dicSiloCap;
        }

        private int FindCapacityByBinID(int BinID)
        {
            // Every bin in every house is scanned, and a later match overwrites an earlier one. An
            // unmatched ID gives 0, and an exception returns whatever value had been found by
            // then.
            int capacity = 0;
            try
            {
                foreach (var house in this._rootBinData.Houses)
                {
                    foreach (var bin in house.bins)
                    {
                        if (bin.binID == BinID)
                        {
                            capacity = bin.feed_level;
                        }
                    }
                }
            }
            catch (Exception)
            {

            }


            return capacity;
        }

        public void SetOpticFlockValue(float OFValue)
        {
            // The value is used by every later export until it is set again.
            this._OpticFlocValue = OFValue;
        }


        private static void CheckCancellation(CancellationToken cancellationToken)
        {
            if (cancellationToken.IsCancellationRequested)
            {
                // Throws OperationCanceledException, which ends the current run.
                cancellationToken.ThrowIfCancellationRequested();
            }
        }

        #endregion Private methods

        #region RNBL Event Handlers

        private void RNBLObj_OnSystemConfigChange(IRNBLEngine prmSender, clsSystemConfig systemConfig)
        {
        }

        private void RNBLObj_OnScanProgress(IRNBLEngine prmSender, int houseNumber, int roomNumber, clsHouseScan houseScan)
        {
            // Forwards scan progress as tester notification text.
            CollectorEvents.RaiseTesterNotificationEvent(this,
                $"House #{houseNumber}: Update type-{houseScan.eScanUpdateType}, Update result-{houseScan.eScanUpdateResult}, Update message {houseScan.eScanUpdateMessage}-{houseScan.strController}",
                null);
        }

        private void RNBLObj_OnUnitsChanged(IRNBLEngine prmSender, int houseNumber, int roomNumber, clsUnits units)
        {
        }

        private void RNBLObj_OnHousesFound(IRNBLEngine prmSender, List<clsHouseStatus> housesFound)
        {
        }

        private void RNBLObj_OnSystemStateChanged(IRNBLEngine prmSender, eSystemStates enumNewState)
        {
            // Forwards each engine state change as a tester notification.
            CollectorEvents.RaiseTesterNotificationEvent(this, $"System state is: {enumNewState}", null);
        }

        private void RNBLObj_OnSystemNotification(IRNBLEngine prmSender, int houseNumber, int roomNumber, string tokenId,
            List<clsSystemNotification> lsNotification)
        {
            // Only the first notification in the list is reported.
            CollectorEvents.RaiseTesterNotificationEvent(this, $"House #{houseNumber}: Update message {lsNotification[0].NotificationMessage}", null);
        }

        private void RNBLObj_OnSiteControllersReady(IRNBLEngine prmSender, Dictionary<int, clsControllerLayout> siteControllers)
        {
            // When the engine reports its controllers ready, the history tables are fetched and
            // sent as the tester notification payload.
            Dictionary<int, Dictionary<int, string>> res = GetHistoryTablesForHouses();
            CollectorEvents.RaiseTesterNotificationEvent(this, "History tables received.", res);
        }

        #endregion RNBL Event Handlers
    }
}
