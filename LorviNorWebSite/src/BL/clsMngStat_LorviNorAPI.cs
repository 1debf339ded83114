/*
 * Drives software upgrades, rollbacks and firmware updates for the web site, and proxies settings,
 * machine name and restart requests to the local system. InitLorviNorAPIObject builds the path and
 * connection parameters and creates the shared upgrade API object in clsGlobals. The static
 * properties hold the state shared between calls: download, version info and progress.
 * StartLorviNor and StartFirmwareUpdate start background tasks that update
 * CurrentLorviNorProgressObj, and clients poll it through GetCurrentLorviNorProgress. The HTTP
 * helpers post JSON to service operations on the host taken from MainAppUrl, and return empty
 * results when that fails.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;

using Microsoft.Win32;

using Newtonsoft.Json;

using LorviNor.CriticalUpgrades;
using LorviNor.Enums;
using LorviNor.Helpers.Services;




namespace LorviNor.WebSite.BL
{
    /// <summary>
    /// Static facade, so every request in the process shares one set of upgrade state through the
    /// properties and fields below.
    /// </summary>
    public static class clsMngStat_LorviNorAPI
    {
        #region Properties

        /// <summary>
        /// Download state object. InitLorviNorAPIObject creates it only when it is null, so it
        /// survives re-initialisation and the download methods below return this same instance.
        /// </summary>
        public static clsMngIns_LorviNorDownload LorviNorDownload { get; set; }
        /// <summary>
        /// Version and update information returned by GetLorviNorInfo. Like LorviNorDownload, it is
        /// created once and then refreshed in place.
        /// </summary>
        public static clsMngIns_LorviNorInfo LorviNorInfo { get; set; }
        /// <summary>
        /// Progress of the running or most recent upgrade, firmware update or rollback. The
        /// background tasks write its flags and log lines, and callers read it while they poll. A
        /// new instance replaces it whenever a run starts.
        /// </summary>
        public static clsMngIns_LorviNorProgress CurrentLorviNorProgressObj { get; set; }

        public static int C_CriticalLorviNorDeviceTypeID = 99;

        /// <summary>
        /// Serialises the check-then-start step in StartFirmwareUpdate and StartLorviNor, so two
        /// concurrent callers cannot both see that no upgrade is running and each launch a task.
        /// </summary>
        private static readonly object upgradeStartLock = new object();


        #endregion

        #region Public Methods

        /// <summary>
        /// Builds the parameter dictionary for the upgrade API, creates a new clsLorviNorAPI,
        /// stores it in clsGlobals.CurrentLorviNorObj and subscribes to its critical-error event.
        /// It also makes sure LorviNorInfo and LorviNorDownload exist. It can be called repeatedly:
        /// each call replaces the global API object.
        /// </summary>
        public static clsLorviNorAPI InitLorviNorAPIObject()
        {
            Dictionary<eSystemActionParameter, object> DicExternalParameters = new Dictionary<eSystemActionParameter, object>();

            // The order of the Add calls matters, because later entries are derived by reading
            // earlier ones back out of the dictionary. Adding a key twice would throw.
            DicExternalParameters.Add(eSystemActionParameter.ProdPath, clsMngStat_AppSettings.ProdPath);

            
            DicExternalParameters.Add(eSystemActionParameter.UpgradePath, clsMngStat_AppSettings.UpgradePath);
            // Plain concatenation relies on UpgradePath ending with a separator. For example, an
            // UpgradePath of D:\Up\ gives D:\Up\CurrentVersion\ here and D:\Up\UpgradeProgress\ on
            // the next line.
            DicExternalParameters.Add(eSystemActionParameter.CurrentVersionPath, DicExternalParameters[eSystemActionParameter.UpgradePath].ToString() + "CurrentVersion\\");
            DicExternalParameters.Add(eSystemActionParameter.UpgradeProgressPath, DicExternalParameters[eSystemActionParameter.UpgradePath].ToString() + "UpgradeProgress\\");

            // Both the new-files and the backup folders sit inside the progress folder. For
            // example, D:\Up\ yields D:\Up\UpgradeProgress\NewVersionFiles\.
            DicExternalParameters.Add(eSystemActionParameter.NewFolderPath, DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString() + "NewVersionFiles\\");
            DicExternalParameters.Add(eSystemActionParameter.BackupFolderPath, DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString() + "BackupOldVersionFiles\\");
            // The folder for the previous current version is derived from the current-version path
            // by a shared helper, with the two flags passed as given.
            DicExternalParameters.Add(eSystemActionParameter.OldCurrentVersionPath, LorviNor.Contract.clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), false, true));

            // Path.Combine supplies a separator if needed, whereas the status file name on the
            // next line is appended directly to the progress path, which already ends in a
            // backslash.
            DicExternalParameters.Add(eSystemActionParameter.UpgradeLogFilenamePath, Path.Combine(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString(), "UpgradeLog.txt"));
            DicExternalParameters.Add(eSystemActionParameter.UpgradeProgressFilename, DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString() + "UpgradeStatus.json");



            // The database file path is built from ProdPath with Path.Combine and wrapped in a
            // connection string that the API object receives under ComboxSqlCeConnStr.
            string destDBFile = Path.Combine(DicExternalParameters[eSystemActionParameter.ProdPath].ToString(), "DalraZo.WebSite", "GatewayDB.sdf");
            string sConnString = string.Format("Data Source={0}; Max Database Size=4091;", destDBFile);



            DicExternalParameters.Add(eSystemActionParameter.ComboxSqlCeConnStr, sConnString);

         
            // These application folder paths are concatenated directly onto ProdPath, so ProdPath
            // must end with a separator for them to be valid.
            DicExternalParameters.Add(eSystemActionParameter.Touch_DalraZoFolder, DicExternalParameters[eSystemActionParameter.ProdPath].ToString() + "WebApps\\DalraZo.WebSite");
            DicExternalParameters.Add(eSystemActionParameter.Touch_WrapperAppFolder, DicExternalParameters[eSystemActionParameter.ProdPath].ToString() + "WrapperApp\\");
            DicExternalParameters.Add(eSystemActionParameter.ServiceActivatorAppFolder, DicExternalParameters[eSystemActionParameter.ProdPath].ToString() + "DalraZo.ServiceActivator");
            DicExternalParameters.Add(eSystemActionParameter.Touch_RNBLFolder, DicExternalParameters[eSystemActionParameter.ProdPath].ToString() + "WebApps\\VELVONO\\ValbeTix");

            // Each call creates a fresh API object from the freshly built parameters, so any
            // earlier parameter changes on the previous object, such as SourcePath, are not
            // carried over.
            LorviNor.clsGlobals.CurrentLorviNorObj = new clsLorviNorAPI(DicExternalParameters, clsMngStat_AppSettings.ProductType);
            // The handler mirrors the API object's critical-error changes onto the current
            // progress object, when one exists.
            LorviNor.clsGlobals.CurrentLorviNorObj.OnSetCriticalError += CurrentLorviNorObj_OnSetCriticalError;

            if (null == LorviNorInfo)
            {
                LorviNorInfo = new clsMngIns_LorviNorInfo();
            }

            // Copies the crash flag the new API object reports about the previous run into the
            // shared info object.
            LorviNorInfo.IsLastLorviNorCrashed = LorviNor.clsGlobals.CurrentLorviNorObj.IsLastLorviNorCrashed;

            // A critical error already recorded by the API replaces any existing progress object
            // with a new one flagged as critical, so pollers see the error even though no run is
            // active.
            if (LorviNor.clsGlobals.CurrentLorviNorObj.IsCriticalError)
            {
                CurrentLorviNorProgressObj = new clsMngIns_LorviNorProgress { IsCriticalError = true };
            }

            if (null == LorviNorDownload)
            {
                LorviNorDownload = new clsMngIns_LorviNorDownload();
            }
            return LorviNor.clsGlobals.CurrentLorviNorObj;
        }


        /// <summary>
        /// Event catcher from <see cref="clsLorviNorAPI.OnSetCriticalError"/> event
        /// setting <see cref="CurrentLorviNorProgressObj.IsCriticalError"/> according to <paramref name="prmIsCriticalError"/>
        /// </summary>
        /// <param name="prmIsCriticalError"></param>
        private static void CurrentLorviNorObj_OnSetCriticalError(bool prmIsCriticalError)
        {
            // No progress object yet means no run has started, so there is nothing to flag and the
            // event is ignored.
            if (null != CurrentLorviNorProgressObj)
            {
                CurrentLorviNorProgressObj.IsCriticalError = prmIsCriticalError;
            }
        }

        /// <summary>
        /// Returns the shared info object refreshed from the API object, creating the API object
        /// first if it does not exist yet.
        /// </summary>
        public static clsMngIns_LorviNorInfo GetLorviNorInfo()
        {
            if (null == LorviNor.clsGlobals.CurrentLorviNorObj)
            {
                InitLorviNorAPIObject();
            }

            if (null != LorviNor.clsGlobals.CurrentLorviNorObj)
            {
                // The crash flag is refreshed only when no upgrade is running. During a run, the
                // value captured earlier is kept, so a run in progress is not reported as the last
                // crash.
                if ((null == CurrentLorviNorProgressObj) || (!(CurrentLorviNorProgressObj.IsUpgradeRunning)))
                {
                    LorviNorInfo.IsLastLorviNorCrashed = LorviNor.clsGlobals.CurrentLorviNorObj.IsLastLorviNorCrashed;
                }

                // Reloads the API's version data before it is copied, so the fields below reflect
                // the current state on disk.
                LorviNor.clsGlobals.CurrentLorviNorObj.InitLorviNorInfo();

                if (null != LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo)
                {
                    LorviNorInfo.CurrentVersion = LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo.Version;
                    // Formats the upgrade time as the current culture's short date followed by a
                    // 24-hour time, for example "<short date> 14:05".
                    LorviNorInfo.LastUpgrade = string.Format("{0} {1}", LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo.UpgradeDT.ToShortDateString(), LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo.UpgradeDT.ToString("HH:mm"));
                    LorviNorInfo.CurrVersionBuild = LorviNor.clsGlobals.CurrentLorviNorObj.CurrenctVersionInfo.BuildNumber.ToString();
                }

                // The list of updates is rebuilt on every call. The setting limits the search to
                // removable drives when it is enabled.
                LorviNorInfo.LstAvailableUpdates = LorviNor.clsGlobals.CurrentLorviNorObj.FindAvailableUpdates(clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives);
            }
            return LorviNorInfo;
        }


        /// <summary>
        /// Starts a firmware update in a background task and returns the progress object right
        /// away. The task extracts the firmware folder for prmFirmwareType from the selected update
        /// archive, asks the main application to apply it, then polls until the application reports
        /// that it is done. If a run is already in progress, nothing starts and the existing
        /// progress object is returned.
        /// </summary>
        public static clsMngIns_LorviNorProgress StartFirmwareUpdate(LorviNor.Classes.clsAvailableUpdate prmSelectedUpdate, string prmFirmwareType)
        {
            lock (upgradeStartLock)
            {
            if ((null == CurrentLorviNorProgressObj) || (!(CurrentLorviNorProgressObj.IsUpgradeRunning)))
            {
                // The new progress object is marked running inside the lock, so a second caller
                // sees it as busy before the task has started.
                CurrentLorviNorProgressObj = new clsMngIns_LorviNorProgress { IsFirmwareUpdate = true, IsUpgradeRunning = true };

                CurrentLorviNorProgressObj.LstUserLogLines = new List<LorviNor.Classes.clsLogLine>();
                CurrentLorviNorProgressObj.LstUserLogLines.Add(new LorviNor.Classes.clsLogLine(
                    DateTime.Now, "AP_FirmwareUpdate_Started", LorviNor.Enums.eLogStatus.eStart));

                // The task is not awaited. Its outcome is reported only through the flags and log
                // lines of CurrentLorviNorProgressObj.
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        string serializedSelectedUpdate = string.Empty;
                        // Serialisation is only for the log message. A failure here falls back to
                        // a placeholder text rather than aborting the update.
                        try
                        {
                            serializedSelectedUpdate = JsonConvert.SerializeObject(prmSelectedUpdate);
                        }
                        catch
                        {
                            serializedSelectedUpdate = "--- failed to serialize prmSelectedUpdate ---";
                        }

                        clsGlobals.LogManagerObj.AddInfoMessageToLog($"Before StartFirmwareUpdate ==> prmSelectedUpdate: {serializedSelectedUpdate}");

                        CurrentLorviNorProgressObj.IsFirmwareUpdate = true;
                        CurrentLorviNorProgressObj.IsUpgradeRunning = true;
                        CurrentLorviNorProgressObj.IsUpgradeCompleted = false;
                        CurrentLorviNorProgressObj.IsRollback = false;

                        // The archive must still exist at the path taken from the selected update,
                        // otherwise the run fails through the catch below.
                        if (!(File.Exists(prmSelectedUpdate.FullFilePath)))
                        {
                            throw new Exception("Last lorvinor software not found.");
                        }

                        CurrentLorviNorProgressObj.TargetVersionInfo = prmSelectedUpdate;

                        clsMngIns_LorviNorDownload.AddLorviNorLogRecord(LorviNor.Contract.Enums.eUpgradeActionTypes.eInstallStart);


                        // The target is ProdPath\SystemServices\Firmware\<firmware type>.
                        string firmwareBaseFolder = Path.Combine(clsMngStat_AppSettings.ProdPath, "SystemServices\\Firmware");
                        string firmwareFolder = Path.Combine(firmwareBaseFolder, prmFirmwareType);
                        // Rejects firmware types that would resolve outside the base folder, such
                        // as "..\x". An empty type is also rejected, because the check requires a
                        // trailing separator: the base folder itself does not start with "base\".
                        if (!IsPathInsideFolder(firmwareFolder, firmwareBaseFolder))
                        {
                            throw new Exception(string.Format("Invalid firmware type '{0}'.", prmFirmwareType));
                        }

                        // Deleting and recreating the folder leaves it empty, so files from an
                        // earlier firmware package cannot remain next to the new ones.
                        if (Directory.Exists(firmwareFolder))
                        {
                            Directory.Delete(firmwareFolder, true);
                        }

                        if (!(Directory.Exists(firmwareFolder)))
                        {
                            Directory.CreateDirectory(firmwareFolder);
                        }

                        // Zip entry names use forward slashes, so the relative path is converted
                        // and lower-cased to match the lower-cased entry names. For type "ABC"
                        // this gives "systemservices/firmware/abc".
                        string targetUpgradeZipPath = (@"SystemServices\Firmware").ToLower().Replace("\\", "/");
                        targetUpgradeZipPath = targetUpgradeZipPath + "/" + prmFirmwareType.ToLower();

                        // Becomes true at the first matching entry. The first non-matching entry
                        // after that ends the scan, so only one contiguous run of matching entries
                        // is extracted.
                        bool isFirmwareZipSectionStarted = false;

                        CurrentLorviNorProgressObj.LstUserLogLines.Add(new LorviNor.Classes.clsLogLine(
                            DateTime.Now, "AP_FirmwareUpdate_Start_Extracting_Files", LorviNor.Enums.eLogStatus.eDetails));

                        using (ZipArchive archive = ZipFile.Open(prmSelectedUpdate.FullFilePath, ZipArchiveMode.Read))
                        {
                            // One MD5 instance is reused to checksum both the archive entry and
                            // the extracted file, so each pair can be compared.
                            using (MD5 md5Hash = MD5.Create())
                            {
                                string actualCheckSum;
                                string extractFilePath;
                                string targetCheckSum;
                                int retriesCount;

                                foreach (ZipArchiveEntry entry in archive.Entries)
                                {
                                    //NOTE:  extract only files with this path -> 'SystemServices/Firmware/<firmware-type>'
                                    if (entry.FullName.ToLower().Contains(targetUpgradeZipPath))
                                    {
                                        isFirmwareZipSectionStarted = true;

                                        // Entries ending in "/" are directory markers. They are
                                        // skipped, because directories are created from file paths
                                        // below.
                                        if (!entry.FullName.EndsWith("/"))
                                        {
                                            using (Stream stream = entry.Open())
                                            {
                                                // The checksum of the entry's contents as stored in
                                                // the archive is the reference value for the
                                                // extracted copy.
                                                actualCheckSum = LorviNor.Contract.clsMngStat_FileSystemHelpers.GetFileCheckSum(stream, md5Hash);
                                            }

                                            // Keeps the part of the entry name after the firmware
                                            // prefix and converts it to a Windows path. For
                                            // example, "Pkg/SystemServices/Firmware/abc/sub/f.bin"
                                            // becomes "\sub\f.bin", which is then appended to the
                                            // firmware folder. The lower-cased name is used only
                                            // to find the index, so the original casing is kept.
                                            extractFilePath = entry.FullName.Substring(entry.FullName.ToLower().IndexOf(targetUpgradeZipPath) + targetUpgradeZipPath.Length).Replace(@"/", @"\");
                                            extractFilePath = firmwareFolder + extractFilePath;

                                            // Rejects entries whose remaining path, for example
                                            // one containing "..", would resolve outside the
                                            // firmware folder.
                                            if (!IsPathInsideFolder(extractFilePath, firmwareFolder))
                                            {
                                                throw new Exception(string.Format("Invalid entry {0} in upd archive.", entry.FullName));
                                            }

                                            Directory.CreateDirectory(Path.GetDirectoryName(extractFilePath));

                                            // Extracts, re-reads and checksums the file, making up
                                            // to three attempts until the extracted copy matches
                                            // the entry.
                                            retriesCount = 0;
                                            do
                                            {
                                                entry.ExtractToFile(extractFilePath, true);

                                                using (Stream stream = File.OpenRead(extractFilePath))
                                                {
                                                    targetCheckSum = LorviNor.Contract.clsMngStat_FileSystemHelpers.GetFileCheckSum(stream, md5Hash);
                                                }

                                                retriesCount++;
                                            } while (retriesCount < 3 && targetCheckSum != actualCheckSum);

                                            // After three mismatching attempts the run is aborted.
                                            // The catch marks it as a critical error.
                                            if (targetCheckSum != actualCheckSum && retriesCount == 3)
                                            {
                                                throw new Exception(string.Format("Fail to extract file {0} from upd archive to {1} after trying {2} times.", entry.FullName, extractFilePath, retriesCount));
                                            }
                                        }
                                    
                                    }
                                    else if (isFirmwareZipSectionStarted)
                                    {
                                        break;
                                    }
                                    
                                }
                            }
                        }

                        CurrentLorviNorProgressObj.LstUserLogLines.Add(new LorviNor.Classes.clsLogLine(
                            DateTime.Now, "AP_FirmwareUpdate_Done_Extracting_Files", LorviNor.Enums.eLogStatus.eDetails));


                        Dictionary<string, object> updateSettings;
                        // The main application receives the extracted folder and the firmware type
                        // as the two settings of its start request.
                        updateSettings = new Dictionary<string, object>
                        {
                            {"UpdateFolderPath", firmwareFolder},
                            {"FirmwareType", prmFirmwareType}
                        };

                        Dictionary<string, object> results = SendFirmwareUpdateRequest(updateSettings);
                        // SendFirmwareUpdateRequest returns an empty dictionary on any failure, so
                        // a missing IsSuccess key is treated the same as a false value.
                        if (results.ContainsKey("IsSuccess") && Convert.ToBoolean(results["IsSuccess"]))
                        {
                            bool isFirmwareUpdateCompleted = false;
                            do
                            {
                                // Polls the status operation until IsUpdateDone equals 1. Any
                                // failed or incomplete status response aborts the run with an
                                // exception instead of retrying.
                                results = GetFirmwareUpdateStatus();

                                if (results.ContainsKey("IsSuccess") && Convert.ToBoolean(results["IsSuccess"]) && results.ContainsKey("IsUpdateDone"))
                                {
                                    isFirmwareUpdateCompleted = (Convert.ToInt32(results["IsUpdateDone"]) == 1);
                                }
                                else
                                {
                                    throw new Exception("GetFirmwareUpdateStatus Failed");
                                }

                                if (!isFirmwareUpdateCompleted)
                                {
                                    // Waits the configured interval between status polls. There is
                                    // no overall limit on the number of polls.
                                    Thread.Sleep(clsMngStat_AppSettings.FirmwareUpdateStatusPollingInMs);
                                }
                            } while (!isFirmwareUpdateCompleted);
                        }
                        else
                        {
                            throw new Exception("SendFirmwareUpdateRequest Failed");
                        }



                        clsMngIns_LorviNorDownload.AddLorviNorLogRecord(LorviNor.Contract.Enums.eUpgradeActionTypes.eInstallEnd);

                        clsGlobals.LogManagerObj.AddInfoMessageToLog("After StartFirmwareUpdate");

                        CurrentLorviNorProgressObj.LstUserLogLines.Add(new LorviNor.Classes.clsLogLine(
                            DateTime.Now, "AP_FirmwareUpdate_Done", LorviNor.Enums.eLogStatus.eStart));
                    }
                    catch (Exception exc)
                    {
                        
                        CurrentLorviNorProgressObj.LstUserLogLines.Add(new LorviNor.Classes.clsLogLine(
                        DateTime.Now, "AP_FirmwareUpdate_Failed", LorviNor.Enums.eLogStatus.eError));

                        // A failure at any step, including extraction, request or polling, ends
                        // here and is shown to pollers as a critical error.
                        CurrentLorviNorProgressObj.IsCriticalError = true;
                        clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "clsMngStat_LorviNorAPI.StartFirmwareUpdate");
                    }
                    finally
                    {
                        // Whatever the outcome, the run is marked completed and no longer running,
                        // which allows a new run to start.
                        CurrentLorviNorProgressObj.IsUpgradeCompleted = true;
                        CurrentLorviNorProgressObj.IsUpgradeRunning = false;
                    }

                });
            }
            }

            return CurrentLorviNorProgressObj;
        }
        

        /// <summary>
        /// Starts an upgrade or rollback in a background task through the shared API object, and
        /// returns the progress after a short wait. If a run is already in progress, it only
        /// refreshes and returns the existing progress.
        /// </summary>
        public static clsMngIns_LorviNorProgress StartLorviNor(LorviNor.Classes.clsAvailableUpdate prmSelectedUpgrade, bool prmIsRollBack)
        {
            lock (upgradeStartLock)
            {
            if (null == CurrentLorviNorProgressObj ||
                !CurrentLorviNorProgressObj.IsUpgradeRunning)
            {
                // The device type is set from the selected upgrade before the API object is
                // rebuilt on the next lines.
                clsGlobals.SetUpgradeDeviceType(prmSelectedUpgrade);
                CurrentLorviNorProgressObj = new clsMngIns_LorviNorProgress();

                // Rebuilds the API object so the run uses freshly derived parameters. This also
                // resets the CurrentLorviNorObj that the task below uses.
                InitLorviNorAPIObject();
                CurrentLorviNorProgressObj.IsUpgradeRunning = true;

                //NOTE: wait 500 milliseconds after starting the upgrade task, so the upgrade has started before the current progress is returned to the calling client
                int waitTimeBeforeStartingUpgradeThread = 500;

                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        string serializedSelectedUpgrade = string.Empty;
                        try
                        {
                            serializedSelectedUpgrade = JsonConvert.SerializeObject(prmSelectedUpgrade);
                        }
                        catch
                        {
                            serializedSelectedUpgrade = "--- failed to serialize prmSelectedUpgrade ---";
                        }

                        clsGlobals.LogManagerObj.AddInfoMessageToLog($"Before StartLorviNor ==> prmIsRollBack: {prmIsRollBack}, prmSelectedUpgrade: {serializedSelectedUpgrade}");

                        CurrentLorviNorProgressObj.IsUpgradeRunning = true;
                        CurrentLorviNorProgressObj.IsUpgradeCompleted = false;
                        CurrentLorviNorProgressObj.IsRollback = prmIsRollBack;

                        // A rollback ignores prmSelectedUpgrade and delegates entirely to the API
                        // object's RollBack.
                        if (prmIsRollBack)
                        {
                            LorviNor.clsGlobals.CurrentLorviNorObj.RollBack();
                        }
                        else
                        {
                            // A request with neither path nor version after a crashed run is
                            // treated as a resume. It looks up the available update whose full
                            // version matches the version the interrupted upgrade was heading to,
                            // and fails if none is found.
                            if (null == prmSelectedUpgrade.FullFilePath &&
                                null == prmSelectedUpgrade.Version &&
                                LorviNor.clsGlobals.CurrentLorviNorObj.IsLastLorviNorCrashed)
                            {
                                List<LorviNor.Classes.clsAvailableUpdate> lstAvailableUpdates = LorviNor.clsGlobals.CurrentLorviNorObj.FindAvailableUpdates(clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives);
                                prmSelectedUpgrade = lstAvailableUpdates.FirstOrDefault(update => update.FullVersionNumber == LorviNor.clsGlobals.CurrentLorviNorObj.CurrUpgradeStatus.ToVersion);
                                if (null == prmSelectedUpgrade)
                                {
                                    throw new Exception("Last lorvinor software not found.");
                                }
                            }


                            // Adds or overwrites the source archive path, since Add would throw if
                            // the key were already present.
                            if (!(LorviNor.clsGlobals.CurrentLorviNorObj.DicExternalParameters.ContainsKey(eSystemActionParameter.SourcePath)))
                            {
                                LorviNor.clsGlobals.CurrentLorviNorObj.DicExternalParameters.Add(eSystemActionParameter.SourcePath, prmSelectedUpgrade.FullFilePath);
                            }
                            else
                            {
                                LorviNor.clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.SourcePath] = prmSelectedUpgrade.FullFilePath;
                            }

                            // The target version is registered with the API object before
                            // UpgradeVersion runs. The install-start and install-end log records
                            // bracket that call.
                            LorviNor.clsGlobals.CurrentLorviNorObj.SetNewVersion(prmSelectedUpgrade);

                            CurrentLorviNorProgressObj.TargetVersionInfo = prmSelectedUpgrade;

                            clsMngIns_LorviNorDownload.AddLorviNorLogRecord(LorviNor.Contract.Enums.eUpgradeActionTypes.eInstallStart);

                            LorviNor.clsGlobals.CurrentLorviNorObj.UpgradeVersion();

                            clsMngIns_LorviNorDownload.AddLorviNorLogRecord(LorviNor.Contract.Enums.eUpgradeActionTypes.eInstallEnd);
                        }

                        // UpgradeVersion and RollBack report problems through the API object's
                        // flag rather than by throwing, so the flag is copied here.
                        CurrentLorviNorProgressObj.IsCriticalError = LorviNor.clsGlobals.CurrentLorviNorObj.IsCriticalError;

                        clsGlobals.LogManagerObj.AddInfoMessageToLog($"After StartLorviNor ==> prmIsRollBack: {prmIsRollBack}");
                    }
                    catch (Exception exc)
                    {
                        CurrentLorviNorProgressObj.IsCriticalError = true;
                        // The critical error is also recorded on the API object, so later reads of
                        // its IsCriticalError and re-initialisations see it.
                        LorviNor.clsGlobals.CurrentLorviNorObj.SetCriticalError();
                        clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "clsMngStat_LorviNorAPI.StartLorviNor");
                    }
                    finally
                    {
                        CurrentLorviNorProgressObj.IsUpgradeCompleted = true;
                        CurrentLorviNorProgressObj.IsUpgradeRunning = false;
                        // Replaces the file-system helper's event holder with a new instance after
                        // each run, so handlers from this run do not carry into the next one.
                        LorviNor.Contract.clsMngStat_FileSystemHelpers.Events = new LorviNor.Contract.clsMngStat_FileSystemEvents();
                    }

                });

                // Sleeping inside the lock gives the task time to begin before the progress is
                // returned. It also delays any competing start call.
                System.Threading.Thread.Sleep(waitTimeBeforeStartingUpgradeThread);
            }
            }

            // Copies the API object's log lines into the progress object before returning it,
            // whether or not a new run was started.
            GetCurrentLorviNorProgress();
            return CurrentLorviNorProgressObj;
        }

        /// <summary>
        /// For software upgrades, replaces the progress log lines with the API object's list when
        /// that list has entries. Firmware updates keep the log lines that StartFirmwareUpdate
        /// writes itself.
        /// </summary>
        public static clsMngIns_LorviNorProgress GetCurrentLorviNorProgress()
        {
            if (null != CurrentLorviNorProgressObj &&
                !CurrentLorviNorProgressObj.IsFirmwareUpdate &&
                null != LorviNor.clsGlobals.CurrentLorviNorObj.LstUserLogLines &&
                LorviNor.clsGlobals.CurrentLorviNorObj.LstUserLogLines.Count > 0)
            {
                CurrentLorviNorProgressObj.LstUserLogLines = LorviNor.clsGlobals.CurrentLorviNorObj.LstUserLogLines;
            }

            return CurrentLorviNorProgressObj;
        }

        /// <summary>
        /// Stops the named service-activator process, flushes the log so the messages are written,
        /// then runs "shutdown /r /t 0", which restarts Windows immediately without a countdown.
        /// </summary>
        public static void RestartComputer()
        {
            string debugMsg = $"LorviNor.WebSite.BL.clsMngStat_LorviNorAPI.KillProcess() -> before call KillProcess for '{"DalraZo.ServiceActivator"}'";
            clsGlobals.LogManagerObj.AddInfoMessageToLog(debugMsg);
            KillProcess("DalraZo.ServiceActivator");

            debugMsg = $"LorviNor.WebSite.BL.clsMngStat_LorviNorAPI.KillProcess() -> before call 'shutdown.exe /r /t 0'";
            clsGlobals.LogManagerObj.AddInfoMessageToLog(debugMsg);
            clsGlobals.LogManagerObj.Flush();
            Process.Start("shutdown", "/r /t 0");
        }

        /// <summary>
        /// Matches the exact process name as reported by Process.ProcessName, which excludes the
        /// ".exe" extension. It kills every instance found.
        /// </summary>
        public static void KillProcess(string prmProcessName)
        {
            foreach (Process p in Process.GetProcesses().Where(ee => ee.ProcessName == prmProcessName).ToList())
            {
                string debugMsg = $"LorviNor.WebSite.BL.clsMngStat_LorviNorAPI.KillProcess() -> before kill process '{prmProcessName}'";
                clsGlobals.LogManagerObj.AddInfoMessageToLog(debugMsg);
                p.Kill();
            }
        }

        /// <summary>
        /// Asks the main application for the online updates and loads them through the API object.
        /// It marks critical updates and their install state, stores the list in LorviNorInfo and
        /// returns it. With no MainAppUrl, or on any error, it returns an empty list or whatever
        /// had been built before the failure.
        /// </summary>
        public static List<LorviNor.Classes.clsAvailableUpdate> GetAvailableLorviNors()
        {
            List<LorviNor.Classes.clsAvailableUpdate> lstOnlineAvailableUpgrades = new List<LorviNor.Classes.clsAvailableUpdate>();

            if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.MainAppUrl))
            {
                try
                {
                    HttpWebRequest httpWebRequest = (HttpWebRequest) WebRequest.Create(string.Join("/", clsMngStat_AppSettings.MainAppUrl.Split('/').Take(3)) + "/Services/AllServices.svc/GetAvailableLorviNors");
                    httpWebRequest.ContentType = "text/json";
                    httpWebRequest.Method = "POST";

                    // The request carries product type 0 and null values for the installed version
                    // and the controller list.
                    Dictionary<string, object> dicArgs = new Dictionary<string, object>()
                    {
                        { "prmProductTypeID", 0 },
                        { "prmInstalledVersion", null },
                        { "prmLstConrollersTypeInfo", null }
                    };

                    using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(dicArgs);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    HttpWebResponse httpResponse = (HttpWebResponse) httpWebRequest.GetResponse();
                    using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
                    {
                        var result = streamReader.ReadToEnd();

                        clsHelper_ServiceResponse<LorviNor.Contract.clsAvailableLorviNors> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<LorviNor.Contract.clsAvailableLorviNors>>(result);
                        if (responseObj != null && responseObj.reponseObj != null)
                        {
                            lstOnlineAvailableUpgrades = LorviNor.clsGlobals.CurrentLorviNorObj.LoadAvailableOnlineUpdates(responseObj.reponseObj.LstAvailableUpgrates);


                            //Critical updates are marked as installed according to the critical upgrades history,
                            //or according to an existing setup folder for version 1.50.8.101

                            foreach (LorviNor.Classes.clsAvailableUpdate item in lstOnlineAvailableUpgrades.Where(ee => ee.FullFilePath.EndsWith("_99.upd")).ToList())
                            {
                                item.IsCritical = true;

                                LorviNor.Classes.clsAvailableUpdate found = CriticalUpgrades.clsMngState_LorviNorManager.LstCriticalUpgradesHistory
                                  .Where(ee => ee.FullVersionNumber == item.FullVersionNumber).FirstOrDefault();
                                if (found != null)
                                {
                                    item.IsInstalled = true;
                                    item.InstallDT = found.InstallDT;
                                }
                                else if (item.FullVersionNumber == "1.50.8.101" && (new DirectoryInfo(@"C:\SystemServices\VelvonoSetup\JalberaBrowser")).Exists)
                                {
                                    item.IsInstalled = true;
                                    item.InstallDT = new DateTime(2020, 6, 1);

                                }
                            }
                            LorviNorInfo.LstAvailableOnlineUpdates = lstOnlineAvailableUpgrades;

                            // The online log item is replaced only when the response contains one,
                            // so an earlier value is kept otherwise.
                            if (responseObj.reponseObj.OnlineLorviNorLogItem != null)
                                clsMngIns_LorviNorDownload.OnlineLorviNorLogItem = responseObj.reponseObj.OnlineLorviNorLogItem;
                        }
                    }
                }
                catch (Exception exc)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "clsMngStat_LorviNorAPI.GetAvailableLorviNors");
                }
            }

            return lstOnlineAvailableUpgrades;
        }

        /// <summary>
        /// Reads the version history JSON from the upgrade folder, or returns an empty list when
        /// the file does not exist.
        /// </summary>
        private static List<LorviNor.Classes.clsUpgradeHistory> loadUpgradeHistory()
        {
            List<LorviNor.Classes.clsUpgradeHistory> lstCurrentUpgradeHistory = new List<LorviNor.Classes.clsUpgradeHistory>();

            string jsonFilePath = Path.Combine(clsMngStat_AppSettings.UpgradePath, "VersionHistory.json");
            if (File.Exists(jsonFilePath))
            {
                lstCurrentUpgradeHistory = JsonConvert.DeserializeObject<List<LorviNor.Classes.clsUpgradeHistory>>(File.ReadAllText(jsonFilePath));
            }

            return lstCurrentUpgradeHistory;
        }

        /// <summary>
        /// Resolves both paths to absolute form and checks the prefix without regard to case. A
        /// separator is appended to the folder, so "C:\A\Fw\x.bin" is inside "C:\A\Fw" but
        /// "C:\A\FwOld\x" is not, and "C:\A\Fw\..\y" resolves to "C:\A\y", which is rejected.
        /// </summary>
        private static bool IsPathInsideFolder(string prmPath, string prmFolder)
        {
            string folderFullPath = Path.GetFullPath(prmFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(prmPath).StartsWith(folderFullPath, StringComparison.OrdinalIgnoreCase);
        }


        /// <summary>
        /// Delegates to the shared download object, which InitLorviNorAPIObject creates, and
        /// returns it so callers can poll its progress.
        /// </summary>
        public static clsMngIns_LorviNorDownload StartLorviNorDownload(LorviNor.Classes.clsAvailableUpdate prmSelectedUpgrade)
        {
            LorviNorDownload.StartDownload(prmSelectedUpgrade);
            return LorviNorDownload;
        }


        public static clsMngIns_LorviNorDownload GetCurrentLorviNorDownloadProgress()
        {
            return LorviNorDownload;
        }


        /// <summary>
        /// Cancels the download in progress on the shared object and returns that object with its
        /// updated state.
        /// </summary>
        public static clsMngIns_LorviNorDownload CancelLorviNorDownload()
        {
            LorviNorDownload.CancelDownload();
            return LorviNorDownload;
        }

        /// <summary>
        /// Writes the new name into the active and configured computer-name keys and into the
        /// TCP/IP host name values under HKEY_LOCAL_MACHINE. It returns true whenever it completes,
        /// and registry failures propagate as exceptions. CreateSubKey opens each key, or creates
        /// it if it is missing, for writing.
        /// </summary>
        public static bool SetMachineName(string prmNewMachineName)
        {
            // Open the important registry Key
            RegistryKey localMachine = Registry.LocalMachine;

            #region Update "SYSTEM\CurrentControlSet\Control\ComputerName\ActiveComputerName" -> "ComputerName" = "prmNewMachineName"

            string KeyPath = @"SYSTEM\CurrentControlSet\Control\ComputerName\ActiveComputerName";
            RegistryKey ActiveComputerNameKey = localMachine.CreateSubKey(KeyPath);

            ActiveComputerNameKey.SetValue("ComputerName", prmNewMachineName);
            ActiveComputerNameKey.Close();

            #endregion


            #region Update "SYSTEM\CurrentControlSet\Control\ComputerName\ComputerName" -> "ComputerName" = "prmNewMachineName"

            KeyPath = @"SYSTEM\CurrentControlSet\Control\ComputerName\ComputerName";
            RegistryKey ComputerNameKey = localMachine.CreateSubKey(KeyPath);
            
            ComputerNameKey.SetValue("ComputerName", prmNewMachineName);
            ComputerNameKey.Close();

            #endregion

            #region Update "SYSTEM\CurrentControlSet\services\Tcpip\Parameters\" -> "Hostname" = "NV Hostname" = "prmNewMachineName"

            KeyPath = @"SYSTEM\CurrentControlSet\services\Tcpip\Parameters\";
            RegistryKey hostSetupKey = localMachine.CreateSubKey(KeyPath);

            // Create the Key and set the values of "Hostname" and "NV Hostname" to "prmNewMachineName"
            hostSetupKey.SetValue("Hostname", prmNewMachineName);
            hostSetupKey.SetValue("NV Hostname", prmNewMachineName);
            hostSetupKey.Close();

            #endregion


            return true;
        }


        /// <summary>
        /// Each dictionary key names a child element of the gwcm_config root, and the element's
        /// text is set to the value. Keys with no matching element are ignored. For example,
        /// {"Port":"5"} updates /gwcm_config/Port. The file is saved only if at least one value
        /// changed, and true is returned in every case that does not throw.
        /// </summary>
        public static bool ChangeCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
        {
            if (prmDicCommboxSettings != null && prmDicCommboxSettings.Count > 0)
            {
                string gwcmConfigPath = Path.Combine(clsMngStat_AppSettings.ProdPath, @"ProgramData\Velvono", @"RCOMM_C1\GWCM_config.xml");

                if (File.Exists(gwcmConfigPath))
                {
                    bool isPropChanged = false;

                    XmlDocument doc = new XmlDocument();
                    doc.Load(gwcmConfigPath);

                    foreach (KeyValuePair<string, string> keyVal in prmDicCommboxSettings)
                    {
                        XmlNode tmpNode;

                        tmpNode = doc.SelectSingleNode("/gwcm_config/" + keyVal.Key);

                        if (tmpNode != null && tmpNode.InnerText != keyVal.Value)
                        {
                            tmpNode.InnerText = keyVal.Value;
                            isPropChanged = true;
                        }
                    }

                    if (isPropChanged)
                    {
                        doc.Save(gwcmConfigPath);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns the current file values for the requested keys. When none differ from the
        /// supplied values, or the file is missing, the input dictionary itself is returned.
        /// Otherwise a copy is returned. For example, input {A:"1",B:"2"} and file values A=1, B=5
        /// give a new dictionary {A:"1",B:"5"}, and the input is left unchanged.
        /// </summary>
        public static Dictionary<string, string> GetCommboxSettings(Dictionary<string, string> prmDicCommboxSettings)
        {
            Dictionary<string, string> retDic = null;

            if (prmDicCommboxSettings != null && prmDicCommboxSettings.Count > 0)
            {
                string gwcmConfigPath = Path.Combine(clsMngStat_AppSettings.ProdPath, @"ProgramData\Velvono", @"RCOMM_C1\GWCM_config.xml");

                if (File.Exists(gwcmConfigPath))
                {
                    XmlDocument doc = new XmlDocument();
                    doc.Load(gwcmConfigPath);

                    foreach (KeyValuePair<string, string> keyVal in prmDicCommboxSettings)
                    {
                        XmlNode tmpNode;
                        tmpNode = doc.SelectSingleNode("/gwcm_config/" + keyVal.Key);

                        if (tmpNode != null && tmpNode.InnerText != keyVal.Value)
                        {
                            if (retDic == null)
                            {
                                // The copy is made lazily, only on the first difference, so the
                                // caller's dictionary is never modified.
                                retDic = new Dictionary<string, string>(prmDicCommboxSettings);
                            }

                            retDic[keyVal.Key] = tmpNode.InnerText;
                        }
                    }
                }
            }

            return retDic ?? prmDicCommboxSettings;
        }

        /// <summary>
        /// Posts the settings to the main application's firmware-update start operation and returns
        /// the response dictionary. The result is empty when no URL is configured, the call fails
        /// or the response has no content.
        /// </summary>
        public static Dictionary<string,object> SendFirmwareUpdateRequest(Dictionary<string, object> prmDicUpdateSettings)
        {
            Dictionary<string, object> retDic = new Dictionary<string, object>();

            if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.MainAppUrl))
            {
                try
                {
                    HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(string.Join("/", clsMngStat_AppSettings.MainAppUrl.Split('/').Take(3)) + "/Services/AllServices.svc/LorviNor_StartFirmwareUpdate");
                    httpWebRequest.ContentType = "text/json";
                    httpWebRequest.Method = "POST";

                    // The settings are sent as a DataSet named DsData holding one table with one
                    // row, whose columns are the dictionary keys. An empty or null dictionary
                    // sends a DataSet with no tables.
                    DataSet dsData = new DataSet("DsData");
                    if (prmDicUpdateSettings != null && prmDicUpdateSettings.Count > 0)
                    {
                        DataTable dtData = new DataTable("DtData");
                        dtData.Columns.AddRange(prmDicUpdateSettings.Keys.Select(colName => new DataColumn(colName)).ToArray());

                        DataRow drData = dtData.NewRow();
                        foreach (string key in prmDicUpdateSettings.Keys)
                        {
                            drData[key] = prmDicUpdateSettings[key];
                        }

                        dtData.Rows.Add(drData);
                        dsData.Tables.Add(dtData);

                    }
                    // The parameter name prmDsData is the name the service operation expects in
                    // the JSON body.
                    Dictionary<string, object> dicArgs = new Dictionary<string, object>()
                    {
                        { "prmDsData", dsData },
                    };


                    using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(dicArgs);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                    using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
                    {
                        var result = streamReader.ReadToEnd();
                        clsHelper_ServiceResponse<Dictionary<string, object>> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<Dictionary<string, object>>>(result);
                        if (responseObj != null && responseObj.reponseObj != null)
                        {
                            retDic = responseObj.reponseObj;
                        }
                    }
                }
                catch (Exception exc)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "clsMngStat_LorviNorAPI.SendFirmwareUpdateRequest");
                }
            }

            return retDic;
        }

        /// <summary>
        /// Posts an empty JSON object to the firmware status operation and returns the response
        /// dictionary. StartFirmwareUpdate reads IsSuccess and IsUpdateDone from it. The result is
        /// empty when no URL is configured or the call fails.
        /// </summary>
        public static Dictionary<string, object> GetFirmwareUpdateStatus()
        {
            Dictionary<string, object> retDic = new Dictionary<string, object>();

            if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.MainAppUrl))
            {
                try
                {
                    HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(string.Join("/", clsMngStat_AppSettings.MainAppUrl.Split('/').Take(3)) + "/Services/AllServices.svc/LorviNor_GetFirmwareUpdateStatus");
                    httpWebRequest.ContentType = "text/json";
                    httpWebRequest.Method = "POST";

                    Dictionary<string, object> dicArgs = new Dictionary<string, object>();

                    using (StreamWriter streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                    {
                        string json = JsonConvert.SerializeObject(dicArgs);
                        streamWriter.Write(json);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }

                    HttpWebResponse httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                    using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
                    {
                        var result = streamReader.ReadToEnd();
                        clsHelper_ServiceResponse<Dictionary<string, object>> responseObj = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<Dictionary<string, object>>>(result);
                        if (responseObj != null && responseObj.reponseObj != null)
                        {
                            retDic = responseObj.reponseObj;
                        }
                    }
                }
                catch (Exception exc)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(exc, "clsMngStat_LorviNorAPI.GetFirmwareUpdateStatus");
                }
            }

            return retDic;
        }

        #endregion

    }

}
