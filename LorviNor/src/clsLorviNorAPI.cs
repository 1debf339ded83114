/*
 * Drives the install, upgrade, downgrade and rollback of product versions. At construction it
 * finds every ISystemVersion implementation in the loaded assemblies for the current product type,
 * and it loads the installed version description, the last saved upgrade status and the language
 * tables. Update packages are found as .upd files on drives or from an online list and filtered
 * against the installed version's minimum-upgrade version. One is chosen with SetNewVersion, and
 * then UpgradeVersion runs validation, preparation, the version object's Upgrade and finalization.
 * Progress is saved as JSON in an upgrade-progress folder, and folder renames reported by the
 * file-system helper events are recorded there so RollBack can undo them. After each call into a
 * version object, the stages check the IsCriticalError flag.
 */
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Enums;
using LorviNor.Helpers;
using LorviNor.Helpers.MultiLnaguages;
using LorviNor.Interfaces;
using LorviNor.SystemActions;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Text;

namespace LorviNor
{
    /// <summary>
    /// Holds one product type's registered versions, the installed and target version descriptions,
    /// the saved upgrade status and the user log. Several methods read
    /// clsGlobals.CurrentLorviNorObj rather than this instance for logging and the critical-error
    /// flag.
    /// </summary>
    public class clsLorviNorAPI
    {
        /// <summary>
        /// Timeout passed to every Shutdown, Upgrade, Rollback, Finalize and GetSqlUpgradeScript
        /// call on a version object.
        /// </summary>
        public const int C_DefaultTimeOutInSeconds = 60;

        /// <summary>
        /// Backing field for IsCriticalError; write through the property so OnSetCriticalError
        /// fires.
        /// </summary>
        private bool _isCriticalError;

        /// <summary>
        /// Paths and file names keyed by eSystemActionParameter, read with ToString. UpgradeVersion
        /// overwrites the OldCurrentVersionPath entry, and later steps depend on that new value.
        /// </summary>
        public Dictionary<eSystemActionParameter, object> DicExternalParameters;

        /// <summary>
        /// Static, so every new instance replaces the log manager for all code that reads it.
        /// </summary>
        public static clsMngIns_Log LogManagerObj { get; set; }
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }
        public Dictionary<string, string> DicEnglishLanguageStrings { get; set; }
        public Dictionary<string, string> DicUserLanguageStrings { get; set; }

        public event EventHandler ActivityLogUpdated;

        public event OnSetCriticalErrorHandler OnSetCriticalError;

        public Dictionary<string, ISystemVersion> DicAllSystemVersions { get; set; }
        public ISystemVersion NewVersionObj { get; set; }
        public ISystemVersion InstalledVersionObj { get; set; }

        /// <summary>
        /// Set only by SetNewVersion; UpgradeVersion reads its BuildNumber and IsCritical without a
        /// null check.
        /// </summary>
        private clsAvailableUpdate SelectedAvailableUpdate { get; set; }

        /// <summary>
        /// Cached upgrade-progress folder, built lazily from UpgradeProgressPath wherever it may
        /// still be null.
        /// </summary>
        private DirectoryInfo diUpgradeProgressDirectory { get; set; }

        public bool IsCriticalError
        {
            // The setter raises OnSetCriticalError on every assignment, even when the value does
            // not change, so resetting to false in RollBack also notifies subscribers.
            get => _isCriticalError; set
            {
                _isCriticalError = value;
                if (OnSetCriticalError != null)
                {
                    OnSetCriticalError(_isCriticalError);
                }
            }
        }
        /// <summary>
        /// Installed version description read from VersionInfo.json in CurrentVersionPath; it stays
        /// null when that file is absent.
        /// </summary>
        public clsCurrentSystemVersion CurrenctVersionInfo { get; set; }
        public clsCurrentSystemVersion NewVersionInfo { get; set; }
        public clsLorviNorVersionInfo CurrentLorviNorVersionInfoObj { get; set; }

        public List<ISystemVersion> LstAvailableUpdates { get; set; }

        public List<clsLogLine> LstUserLogLines { get; set; }
        public clsUpgradeStatus CurrUpgradeStatus { get; set; }
        public string UpgradeSqlCeScript { get; set; }

        public Contract.Enums.eProductType CurrentProductType { get; set; }

        /// <summary>
        /// True whenever the upgrade-progress folder exists. UpgradeVersion creates that folder,
        /// and the success and rollback paths pass it to the delete-folder action, so if it is
        /// still there a run did not reach that cleanup.
        /// </summary>
        public bool IsLastLorviNorCrashed
        {
            get
            {
                bool result = false;
                if (diUpgradeProgressDirectory == null)
                {
                    diUpgradeProgressDirectory = new DirectoryInfo(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString());
                }
                if (Directory.Exists(diUpgradeProgressDirectory.FullName))
                {
                    result = true;
                }
                return result;
            }
        }

        /// <summary>
        /// The static MultiLanguageManagerObj must already be assigned, because it is called here
        /// without a null check.
        /// </summary>
        public clsLorviNorAPI(Dictionary<eSystemActionParameter, object> prmDicExternalParameters, Contract.Enums.eProductType prmProductType)
        {
            LogManagerObj = new clsMngIns_Log();

            LogManagerObj.Init();

            // Both tables are loaded from the same "ENGLISH" set, so the UI text and the log-file
            // text match until DicUserLanguageStrings is replaced.
            DicEnglishLanguageStrings = MultiLanguageManagerObj.GetAllLanguageValues("ENGLISH");
            DicUserLanguageStrings = MultiLanguageManagerObj.GetAllLanguageValues("ENGLISH");

            CurrentProductType = prmProductType;
            DicExternalParameters = prmDicExternalParameters;
            diUpgradeProgressDirectory = new DirectoryInfo(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString());
            LstUserLogLines = new List<clsLogLine>();
            DicAllSystemVersions = new Dictionary<string, ISystemVersion>();
            var systemVersionType = typeof(ISystemVersion);

            // Every non-interface type in any loaded assembly that implements ISystemVersion is
            // instantiated with its parameterless constructor, so a version implementation is
            // registered just by being loaded.
            foreach (Type itemType in AppDomain.CurrentDomain.GetAssemblies().SelectMany(s => s.GetTypes()).Where(p => !p.IsInterface && systemVersionType.IsAssignableFrom(p)))
            {
                ISystemVersion version = (ISystemVersion)Activator.CreateInstance(itemType);
                // Instances for other product types are built and then discarded; only matching
                // ones are kept.
                if (version.ProductType == CurrentProductType)
                {
                    // Keyed by the version string. Two matching implementations with the same
                    // Version make Add throw and abort construction.
                    DicAllSystemVersions.Add(version.Version, version);
                }
            }

            // The version info is loaded before InitLorviNorInfo and the critical-upgrade manager
            // run, so both see the installed state.
            GetCurrentLorviNorVersionInfo();

            InitLorviNorInfo();
            // Receives this fully initialised instance, with versions, version info and upgrade
            // status already loaded.
            CriticalUpgrades.clsMngState_LorviNorManager.InitCriticalLorviNors(this);
        }

        /// <summary>
        /// Refreshes the installed version description, its registered version object and the saved
        /// upgrade status. InstalledVersionObj stays unchanged if VersionInfo.json is absent, and
        /// it becomes null if the installed version is not registered.
        /// </summary>
        public void InitLorviNorInfo()
        {
            LoadCurrentVersionInfo();
            if (CurrenctVersionInfo != null)
            {
                InstalledVersionObj = GetVersionObject(CurrenctVersionInfo.Version);
            }
            CurrUpgradeStatus = ReadLastUpgradeStatus();
        }

        /// <summary>
        /// Returns a new empty list on every call.
        /// </summary>
        public List<string> GetSqlCeUpgradeList()
        {
            return new List<string>();
        }

        /// <summary>
        /// The default object is replaced only when the JSON file exists, and any deserialization
        /// error propagates to the caller.
        /// </summary>
        public void GetCurrentLorviNorVersionInfo()
        {
            CurrentLorviNorVersionInfoObj = new clsLorviNorVersionInfo() { Version = "0.0.0.0" };
            string path = Path.Combine(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), "LorviNorVersion.json");
            if (File.Exists(path))
            {
                using (StreamReader file = File.OpenText(path))
                {
                    Newtonsoft.Json.JsonSerializer serializer = new Newtonsoft.Json.JsonSerializer();
                    CurrentLorviNorVersionInfoObj = (clsLorviNorVersionInfo)serializer.Deserialize(file, typeof(clsLorviNorVersionInfo));
                }
            }
        }

        /// <summary>
        /// Scans the root of each drive (not subfolders) for *.upd files and builds one
        /// clsAvailableUpdate per distinct full version whose registered version is at or above the
        /// installed MinUpgradeVersion. With prmUpgradesAvailableOnlyFromRemovableDrives true,
        /// fixed and network drives are skipped.
        /// </summary>
        public List<clsAvailableUpdate> FindAvailableUpdates(bool prmUpgradesAvailableOnlyFromRemovableDrives)
        {
            List<clsAvailableUpdate> lstAvailableUpdates = new List<clsAvailableUpdate>();
            DriveInfo[] allDrives = DriveInfo.GetDrives();
            foreach (DriveInfo item in allDrives)
            {
                if (!prmUpgradesAvailableOnlyFromRemovableDrives || item.DriveType == DriveType.Removable)
                {
                    LogManagerObj.AddInfoMessageToLog($"Looking for files in drive {item.Name}");
                    string extensionFilter = "*." + "upd";
                    DirectoryInfo di = new DirectoryInfo(item.Name);
                    // Drives that are listed but not ready, such as an empty card reader, can
                    // report a root that does not exist; they are skipped here.
                    if (di.Exists)
                    {
                        var allFiles = di.GetFiles(extensionFilter);
                        LogManagerObj.AddInfoMessageToLog($"Found {allFiles.Length} files in drive {item.Name}");
                        foreach (var itemFile in allFiles)
                        {
                            try
                            {
                                // Any exception for one file, including a null CurrenctVersionInfo
                                // further down, is logged by the catch below and only that file is
                                // skipped.
                                clsCurrentSystemVersion currFileSystemVersion = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(itemFile.FullName);
                                if (currFileSystemVersion != null)
                                {
                                    string versionStr = currFileSystemVersion.Version;
                                    // Only packages whose version string matches a registered
                                    // ISystemVersion for this product type can be offered.
                                    if (DicAllSystemVersions.ContainsKey(versionStr))
                                    {
                                        LogManagerObj.AddInfoMessageToLog($"Found version {versionStr}");
                                        ISystemVersion version = DicAllSystemVersions[versionStr];
                                        clsAvailableUpdate currAvailableUpdateObj = new clsAvailableUpdate();
                                        // Starts from the registered version's properties; the
                                        // package's own metadata then overrides the fields set
                                        // below.
                                        currAvailableUpdateObj = (clsAvailableUpdate)clsGlobals.CopyProperties(currAvailableUpdateObj, version);
                                        currAvailableUpdateObj.Description = currFileSystemVersion.Description;
                                        currAvailableUpdateObj.Title = currFileSystemVersion.Title;
                                        currAvailableUpdateObj.FullFilePath = itemFile.FullName;
                                        currAvailableUpdateObj.Drive = item.Name;
                                        currAvailableUpdateObj.Version = currFileSystemVersion.Version;
                                        currAvailableUpdateObj.BuildNumber = currFileSystemVersion.BuildNumber;
                                        currAvailableUpdateObj.ReleaseDT = currFileSystemVersion.ReleaseDT;
                                        currAvailableUpdateObj.FullVersionNumber = currFileSystemVersion.FullVersion;
                                        currAvailableUpdateObj.FirmwareVersions = currFileSystemVersion.FirmwareVersions;
                                        currAvailableUpdateObj.IsRollback = false;
                                        // A file with the wrong name prefix is still offered, but
                                        // it carries the language key and the expected prefix
                                        // joined by "||" for the caller to display.
                                        if (!itemFile.Name.StartsWith("LorviNor_Version_"))
                                        {
                                            currAvailableUpdateObj.ValidationMessage = "AP_LorviNor_Inavlid_Upd_File_Name" + "||" + "LorviNor_Version_";
                                        }

                                        // The comparison uses the registered version string
                                        // against the installed MinUpgradeVersion. For example,
                                        // 3.2 against 3.0 passes and 2.9 fails.
                                        Version tempLatestAvailableVersion = new Version(version.Version);
                                        Version tempLatestInstalledVersion = new Version(CurrenctVersionInfo.MinUpgradeVersion);

                                        if (tempLatestAvailableVersion.CompareTo(tempLatestInstalledVersion) >= 0)
                                        {
                                            LogManagerObj.AddInfoMessageToLog($"fileVer: {tempLatestAvailableVersion}, currVersionInfo_MinUpgrade: {tempLatestInstalledVersion} => pass");

                                            // Deduplicates by full version number, so when the
                                            // same package is on two drives, the copy on the first
                                            // drive enumerated wins.
                                            if (lstAvailableUpdates.Where(ee => ee.FullVersionNumber == currAvailableUpdateObj.FullVersionNumber).Count() == 0)
                                            {
                                                lstAvailableUpdates.Add(currAvailableUpdateObj);
                                                var upgradeType = getUpgradeType($"{CurrenctVersionInfo.Version}.{CurrenctVersionInfo.BuildNumber}", currFileSystemVersion.FullVersion);

                                                currAvailableUpdateObj.UpgradeTypeStr = $"AP_LorviNor_{upgradeType}";
                                            }
                                        }
                                        else
                                        {
                                            LogManagerObj.AddInfoMessageToLog($"fileVer: {tempLatestAvailableVersion}, currVersionInfo_MinUpgrade: {tempLatestInstalledVersion} => fail");
                                        }
                                    }
                                    else
                                    {
                                        LogManagerObj.AddInfoMessageToLog($"***** Version not supported ****** {versionStr}");
                                    }
                                }
                            }
                            catch (Exception e)
                            {
                                LogManagerObj.AddExceptionMessageToLog(e, $"Error in upd file => {itemFile.FullName}");
                                continue;
                            }
                        }
                    }
                }
            }
            return lstAvailableUpdates;
        }

        /// <summary>
        /// Online counterpart of FindAvailableUpdates. It applies the same registration,
        /// minimum-version and duplicate checks to server-supplied entries, has no file-name check,
        /// and skips entries without a CurrentSystemVersion.
        /// </summary>
        public List<clsAvailableUpdate> LoadAvailableOnlineUpdates(List<clsAvailableOnlineLorviNor> prmLstAvailableOnlineUpdates)
        {
            List<clsAvailableUpdate> lstAvailableUpdates = new List<clsAvailableUpdate>();
            if (prmLstAvailableOnlineUpdates != null && prmLstAvailableOnlineUpdates.Count > 0)
            {
                foreach (var item in prmLstAvailableOnlineUpdates)
                {
                    var currFileSystemVersion = item.CurrentSystemVersion;

                    if (currFileSystemVersion != null)
                    {
                        try
                        { 
                            string versionStr = currFileSystemVersion.Version;
                            if (DicAllSystemVersions.ContainsKey(versionStr))
                            {
                                LogManagerObj.AddInfoMessageToLog($"Found version {versionStr}");
                                ISystemVersion version = DicAllSystemVersions[versionStr];
                                clsAvailableUpdate currAvailableUpdateObj = new clsAvailableUpdate();
                                currAvailableUpdateObj = (clsAvailableUpdate)clsGlobals.CopyProperties(currAvailableUpdateObj, version);
                                // Marks the update as online and takes the download file name as
                                // its path plus the server's file hash, so later steps can tell it
                                // from a drive package.
                                currAvailableUpdateObj.IsOnlineUpgrade = true;
                                currAvailableUpdateObj.Description = currFileSystemVersion.Description;
                                currAvailableUpdateObj.Title = currFileSystemVersion.Title;
                                currAvailableUpdateObj.Version = currFileSystemVersion.Version;
                                currAvailableUpdateObj.BuildNumber = currFileSystemVersion.BuildNumber;
                                currAvailableUpdateObj.ReleaseDT = currFileSystemVersion.ReleaseDT;
                                currAvailableUpdateObj.FullVersionNumber = currFileSystemVersion.FullVersion;
                                currAvailableUpdateObj.FirmwareVersions = currFileSystemVersion.FirmwareVersions;
                                currAvailableUpdateObj.FullFilePath = item.DownloadFileName;
                                currAvailableUpdateObj.FileHash = item.FileHash;
                                currAvailableUpdateObj.IsRollback = false;
                                currAvailableUpdateObj.DeviceTypeID = item.DeviceTypeID;

                                Version tempLatestAvailableVersion = new Version(version.Version);
                                Version tempLatestInstalledVersion = new Version(CurrenctVersionInfo.MinUpgradeVersion);

                                if (tempLatestAvailableVersion.CompareTo(tempLatestInstalledVersion) >= 0)
                                {
                                    LogManagerObj.AddInfoMessageToLog($"fileVer: {tempLatestAvailableVersion}, currVersionInfo_MinUpgrade: {tempLatestInstalledVersion} => pass");

                                    if (lstAvailableUpdates.Where(ee => ee.FullVersionNumber == currAvailableUpdateObj.FullVersionNumber).Count() == 0)
                                    {
                                        lstAvailableUpdates.Add(currAvailableUpdateObj);
                                        // Unlike the drive scan, the installed side here uses the
                                        // stored FullVersion rather than Version plus BuildNumber.
                                        var upgradeType = getUpgradeType(CurrenctVersionInfo.FullVersion, currFileSystemVersion.FullVersion);

                                        currAvailableUpdateObj.UpgradeTypeStr = $"AP_LorviNor_{upgradeType}";
                                    }
                                }
                                else
                                {
                                    LogManagerObj.AddInfoMessageToLog($"fileVer: {tempLatestAvailableVersion}, currVersionInfo_MinUpgrade: {tempLatestInstalledVersion} => fail");
                                }
                            }
                            else
                            {
                                LogManagerObj.AddInfoMessageToLog($"***** Version not supported ****** {versionStr}");
                            }                            
                        }
                        catch (Exception e)
                        {
                            // Logged and skipped, so one bad entry does not stop the others from
                            // being listed.
                            LogManagerObj.AddExceptionMessageToLog(e, $"Error in online upd version => {currFileSystemVersion.FullVersion}");
                            continue;
                        }
                    }
                }
            }

            return lstAvailableUpdates;
        }

        /// <summary>
        /// Classifies a change by comparing two parsed versions. A null argument gives None, and an
        /// unparsable string throws. Components that are not given count as lower, so "3.2" to
        /// "3.2.0" is an Upgrade, not a Reinstall.
        /// </summary>
        private eUpgradeType getUpgradeType(string prmCurrentVersion, string prmChangeToVersion)
        {
            eUpgradeType upgradeType = eUpgradeType.None;
            if (prmCurrentVersion != null && prmChangeToVersion != null)
            {
                Version tempInstalledVersion = new Version(prmCurrentVersion);
                Version tempNewVersion = new Version(prmChangeToVersion);
                // Version overloads == as value equality, so equal component values mean
                // Reinstall.
                if (tempInstalledVersion == tempNewVersion)
                {
                    upgradeType = eUpgradeType.Reinstall;
                }
                else if (tempInstalledVersion < tempNewVersion)
                {
                    upgradeType = eUpgradeType.Upgrade;
                }
                else if (tempInstalledVersion > tempNewVersion)
                {
                    upgradeType = eUpgradeType.Downgrade;
                }
            }
            return upgradeType;
        }

        /// <summary>
        /// Must be called before UpgradeVersion, which reads both values set here. NewVersionObj
        /// becomes null if the chosen version is not registered.
        /// </summary>
        public void SetNewVersion(clsAvailableUpdate prmAvailableUpdate)
        {
            SelectedAvailableUpdate = prmAvailableUpdate;
            NewVersionObj = GetVersionObject(prmAvailableUpdate.Version);
        }

        /// <summary>
        /// Static check usable before any instance exists. It tests for an "UpgradeProgress" folder
        /// directly under TargetPath, not the UpgradeProgressPath parameter.
        /// </summary>
        public static bool CheckUpgradeStatus(Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            bool result = false;

            //prepare folder exists?
            if (Directory.Exists(prmDicExternalParameters[eSystemActionParameter.TargetPath].ToString() + "\\" + "UpgradeProgress"))
            {
                result = true;
            }

            return result;
        }
        /// <summary>
        /// Keeps the previous CurrenctVersionInfo when the file is missing, and lets read and parse
        /// errors reach the caller.
        /// </summary>
        public void LoadCurrentVersionInfo()
        {
            try
            {
                var currentVersionInfoJsonFile = Path.Combine(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), "VersionInfo.json");
                if (File.Exists(currentVersionInfoJsonFile))
                {
                    var tempJson = File.ReadAllText(currentVersionInfoJsonFile);
                    CurrenctVersionInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<clsCurrentSystemVersion>(tempJson);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reads the target version description from SourcePath through the file-system helper;
        /// UpgradeVersion copies it into CurrenctVersionInfo after a successful upgrade.
        /// </summary>
        public void LoadNewVersionInfo()
        {
            try
            {
                var sourcePath = DicExternalParameters[eSystemActionParameter.SourcePath].ToString();
                NewVersionInfo = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(sourcePath);
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Writes to whatever OldCurrentVersionPath holds at call time, which UpgradeVersion sets
        /// before it calls this.
        /// </summary>
        public void WriteCurrentVersionInfo()
        {
            try
            {
                var filePath = Path.Combine(DicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(), "VersionInfo.json");
                string output = Newtonsoft.Json.JsonConvert.SerializeObject(CurrenctVersionInfo);
                System.IO.File.WriteAllText(filePath, output);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Throws if no VersionInfo.json was loaded.
        /// </summary>
        public string GetCurrentVersionStr()
        {
            return CurrenctVersionInfo.Version;
        }
        /// <summary>
        /// Reads the Version field from VersionInfo.json inside the SourcePath folder; if the JSON
        /// has no Version key, the ToString call throws.
        /// </summary>
        string getNewVersionStr()
        {
            var sourcePath = DicExternalParameters[eSystemActionParameter.SourcePath].ToString();

            var json = File.ReadAllText(sourcePath + "\\" + "VersionInfo.json");

            var newVersion = Newtonsoft.Json.Linq.JObject.Parse(json)["Version"];

            return newVersion.ToString();
        }

        /// <summary>
        /// Returns null for an unregistered version string; a null argument makes ContainsKey
        /// throw.
        /// </summary>
        public ISystemVersion GetVersionObject(string prmVersionStr)
        {
            ISystemVersion retVal = null;
            if (DicAllSystemVersions.ContainsKey(prmVersionStr))
            {
                retVal = DicAllSystemVersions[prmVersionStr];
            }

            return retVal;
        }

        /// <summary>
        /// The result is returned as constructed, and the outcome of Shutdown is not copied into
        /// it. If the installed version is not registered, nothing is shut down.
        /// </summary>
        public clsSystemActionResult ShutdownCurrentVersion()
        {
            clsSystemActionResult res = new clsSystemActionResult();
            var currVer = GetCurrentVersionStr();
            var currentVersionObj = GetVersionObject(currVer);
            if (currentVersionObj != null)
            {
                currentVersionObj.Shutdown(C_DefaultTimeOutInSeconds, DicExternalParameters);
            }

            return res;
        }

        /// <summary>
        /// Logs the start, passes any existing upgrade-progress folder to the delete-folder action,
        /// and shuts down the installed version. After that, IsCriticalError, which Shutdown does
        /// not return, decides between success and failure statuses. Any exception records
        /// UpgradePrepareFailed and is rethrown.
        /// </summary>
        public clsSystemActionResult PrepareUpgrade()
        {
            WriteUpgradeStatus(eUpgradeStatus.StartUpgradePrepare);
            clsSystemActionResult res = new clsSystemActionResult();
            res.IsSucceed = true;
            var logMsg = new clsLogMessage("AP_LorviNor_Prepare_Upgrade");
            // The start and end lines go through the global LorviNor object, while the failure
            // lines below use this instance's AddLineToUserLog.
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

            try
            {
                if (Directory.Exists(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString()))
                {
                    var act = new clsAction_DeleteFolder();
                    act.Execute(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString(), "AP_LorviNor_Remove_Existing_Upgrade_Folders");
                }
                // Throws when the installed version is not registered (InstalledVersionObj null);
                // the catch then records UpgradePrepareFailed.
                InstalledVersionObj.Shutdown(C_DefaultTimeOutInSeconds, DicExternalParameters);

                if (IsCriticalError == false)
                {
                    WriteUpgradeStatus(eUpgradeStatus.ShutdownSucceed);
                    if (IsCriticalError == false)
                    {
                        WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareSucceed);
                    }
                    else
                    {
                        logMsg = new clsLogMessage("AP_LorviNor_Backup_Currenct_Version_Failed", eLogStatus.Fail);
                        AddLineToUserLog(logMsg);
                        res.IsCriticalError = true;
                        res.IsSucceed = false;
                    }
                }
                else
                {
                    WriteUpgradeStatus(eUpgradeStatus.ShutdownFailed);
                    logMsg = new clsLogMessage("AP_LorviNor_Unable_to_Shutdown_Currenct_Version", eLogStatus.Fail);
                    AddLineToUserLog(logMsg);
                    res.IsCriticalError = true;
                    res.IsSucceed = false;
                }
            }
            catch (Exception)
            {
                WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareFailed);
                res.IsCriticalError = true;
                res.IsSucceed = false;
                throw;
            }
            logMsg = new clsLogMessage("AP_LorviNor_Prepare_Upgrade_Complete");
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);
            return res;
        }

        /// <summary>
        /// Runs one upgrade to the update chosen by SetNewVersion. It creates the progress folder,
        /// points OldCurrentVersionPath at a fresh old-version folder, logs the kind of change,
        /// validates the minimum version and prepares. Critical updates are then handed to the
        /// critical-upgrade manager; other updates run NewVersionObj.Upgrade and, if no critical
        /// error was raised, save the new version info and finalize. EndUpgrade is written on every
        /// path that returns normally.
        /// </summary>
        public clsSystemActionResult UpgradeVersion()
        {
            clsSystemActionResult res = new clsSystemActionResult();
            // A new event holder drops any handlers left subscribed on the previous one, for
            // example after an Upgrade call that threw before unsubscribing.
            clsMngStat_FileSystemHelpers.Events = new clsMngStat_FileSystemEvents();


            if (!diUpgradeProgressDirectory.Exists)
            {
                diUpgradeProgressDirectory.Create();
            }
            // Stored back into the shared parameter dictionary, so WriteCurrentVersionInfo,
            // GetOldInstalledVersionInfoObj and DeletePreviousVersionsFolders all use this folder.
            DicExternalParameters[eSystemActionParameter.OldCurrentVersionPath] = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), true, true);
            CurrUpgradeStatus.FromVersion = $"{CurrenctVersionInfo.Version}.{CurrenctVersionInfo.BuildNumber}";
            CurrUpgradeStatus.ToVersion = $"{NewVersionObj.Version}.{SelectedAvailableUpdate.BuildNumber}";

            WriteUpgradeStatus(eUpgradeStatus.StartUpgrade);
            var fromVersion = CurrUpgradeStatus.FromVersion;
            var toVersion = CurrUpgradeStatus.ToVersion;
            eUpgradeType upgradeType = getUpgradeType(fromVersion, toVersion);
            clsLogMessage logMsg;
            // The critical flag overrides the comparison, so a critical package is always logged
            // with the critical-upgrade message.
            if (SelectedAvailableUpdate.IsCritical)
            {
                upgradeType = eUpgradeType.CriticalUpdate;
            }
            string logMessage = string.Empty;
            Dictionary<string, string> dicParams = new Dictionary<string, string>();
            switch (upgradeType)
            {
                case eUpgradeType.Downgrade:
                    logMessage = "AP_LorviNor_Downgrading_Version";
                    dicParams.Add("[ph_OldVersion]", CurrUpgradeStatus.FromVersion);
                    dicParams.Add("[ph_NewVersion]", CurrUpgradeStatus.ToVersion);
                    break;
                case eUpgradeType.Reinstall:
                    logMessage = "AP_LorviNor_Reinstalling_Version";
                    dicParams.Add("[ph_NewVersion]", CurrUpgradeStatus.ToVersion);
                    break;
                case eUpgradeType.CriticalUpdate:
                    logMessage = "AP_LorviNor_InstallCriticalUpgrade_Version";
                    dicParams.Add("[ph_NewVersion]", CurrUpgradeStatus.ToVersion);
                    break;
                case eUpgradeType.Upgrade:
                case eUpgradeType.None:
                default:
                    logMessage = "AP_LorviNor_Upgrading_Version";
                    dicParams.Add("[ph_OldVersion]", CurrUpgradeStatus.FromVersion);
                    dicParams.Add("[ph_NewVersion]", CurrUpgradeStatus.ToVersion);
                    break;
            }
            logMsg = new clsLogMessage(logMessage, dicParams);
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

            // ValidateUpgrade fails whenever either version object is missing, so an unregistered
            // installed or target version ends here with IsCriticalError set on the result.
            if (ValidateUpgrade().IsSucceed)
            {
                logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Validated", eLogStatus.Pass);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                if (SelectedAvailableUpdate.IsCritical)
                {
                    // The critical path checks both PrepareUpgrade's result and the flag, and it
                    // leaves res.IsSucceed unset even on success because the upgrade itself
                    // continues in the critical-upgrade manager.
                    var prepareRes = PrepareUpgrade();
                    LoadNewVersionInfo();
                    if (prepareRes.IsSucceed && IsCriticalError == false)
                    {
                        WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareSucceed);

                        CriticalUpgrades.clsMngState_LorviNorManager.StartCriticalLorviNor(SelectedAvailableUpdate);
                    }
                    else
                    {
                        WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareFailed);
                        logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Prepare_Failed", eLogStatus.Fail);
                        clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                        res.IsCriticalError = true;
                    }
                }
                else
                {
                    // Here PrepareUpgrade's returned result is ignored; only IsCriticalError
                    // decides whether to continue.
                    PrepareUpgrade();
                    LoadNewVersionInfo();
                    if (IsCriticalError == false)
                    {
                        WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareSucceed);
                        // While the new version upgrades, file-system helper messages are appended
                        // to the upgrade log file; the handler is detached right after.
                        clsMngStat_FileSystemHelpers.Events.OnFileSystemEvent += ClsMngStat_LorviNorValidations_OnFileSystemEvent;

                        NewVersionObj.Upgrade(C_DefaultTimeOutInSeconds, DicExternalParameters);

                        clsMngStat_FileSystemHelpers.Events.OnFileSystemEvent -= ClsMngStat_LorviNorValidations_OnFileSystemEvent;

                        if (IsCriticalError == false)
                        {
                            WriteUpgradeStatus(eUpgradeStatus.UpgradeSucceed);
                            logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Success", eLogStatus.Pass);
                            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                            // Only the listed fields are copied from the new version description;
                            // UpgradeDT records the local time of this success.
                            CurrenctVersionInfo.Version = NewVersionInfo.Version;
                            CurrenctVersionInfo.Description = NewVersionInfo.Description;
                            CurrenctVersionInfo.MinUpgradeVersion = NewVersionInfo.MinUpgradeVersion;
                            CurrenctVersionInfo.Title = NewVersionInfo.Title;
                            CurrenctVersionInfo.UpgradeDT = DateTime.Now;
                            CurrenctVersionInfo.BuildNumber = NewVersionInfo.BuildNumber;
                            CurrenctVersionInfo.ReleaseDT = NewVersionInfo.ReleaseDT;
                            CurrenctVersionInfo.IsCritical = NewVersionInfo.IsCritical;
                            CurrenctVersionInfo.DeviceTypeID = NewVersionInfo.DeviceTypeID;

                            // Saved before FinalizeSuccessUpgrade switches the current and old
                            // folders.
                            WriteCurrentVersionInfo();
                            FinalizeSuccessUpgrade();
                            res.IsSucceed = true;
                        }
                        else
                        {
                            WriteUpgradeStatus(eUpgradeStatus.UpgradeFailed);
                            logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Failed", eLogStatus.Fail);
                            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);
                        }
                    }
                    else
                    {
                        WriteUpgradeStatus(eUpgradeStatus.UpgradePrepareFailed);
                        logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Prepare_Failed", eLogStatus.Fail);
                        clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                        res.IsCriticalError = true;
                    }
                }
            }
            else
            {
                logMsg = new clsLogMessage("AP_LorviNor_Upgrade_Validation_Failed", eLogStatus.Fail);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                res.IsCriticalError = true;
            }

            WriteUpgradeStatus(eUpgradeStatus.EndUpgrade);
            return res;
        }

        /// <summary>
        /// Swallows logging errors, because an exception thrown from an event handler would
        /// propagate into the file operation that raised the event.
        /// </summary>
        private void ClsMngStat_LorviNorValidations_OnFileSystemEvent(string prmStatus)
        {
            try
            {
                WriteLogMessageToLogFile(prmStatus);
            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "ClsMngStat_LorviNorValidations_OnFileSystemEvent");
            }
        }

        /// <summary>
        /// Undoes an upgrade in one of two ways. If the progress folder exists, the run was
        /// interrupted, and the renames recorded in CurrUpgradeStatus are reversed one folder at a
        /// time. Otherwise the last upgrade finished, and the current folder is switched back with
        /// the old one before the installed version's own Rollback runs. Either way the progress
        /// folder is finally passed to the delete-folder action.
        /// </summary>
        public clsSystemActionResult RollBack()
        {
            clsSystemActionResult res = new clsSystemActionResult();
            // Cleared first so the folder switches below are not judged against a flag left by the
            // failed upgrade.
            IsCriticalError = false;

            if (Directory.Exists(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString()))
            {
                // Once FinalizeSuccessUpgrade has marked all folders renamed, the recorded renames
                // are not replayed.
                if (CurrUpgradeStatus.IsAllFoldersRenamed == false)
                {
                    if (CurrUpgradeStatus.DicRenamedFolders != null && CurrUpgradeStatus.DicRenamedFolders.Count > 0)
                    {
                        // The current-version folder is restored first so that
                        // LoadCurrentVersionInfo below reads the pre-upgrade VersionInfo.json and
                        // the correct version object can be shut down.
                        if (CurrUpgradeStatus.DicRenamedFolders.ContainsKey(eSystemActionParameter.CurrentVersionPath.ToString()))
                        {
                            // Each entry maps lower-cased original paths to lower-cased new paths.
                            // If a rename produced the current path, the switch finished and is
                            // reversed in full; otherwise the partial switch is undone.
                            if (CurrUpgradeStatus.DicRenamedFolders[eSystemActionParameter.CurrentVersionPath.ToString()].Values.Contains(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString().ToLower()))
                            {
                                clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.CurrentVersionPath.ToString(), DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString());
                            }
                            else
                            {
                                clsMngStat_FileSystemHelpers.UndoUncompletedCurrentAndOldFoldersSwitch(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString());
                            }

                            // Removing the entry and saving the status right away means a crash
                            // during rollback does not replay this folder.
                            CurrUpgradeStatus.DicRenamedFolders.Remove(eSystemActionParameter.CurrentVersionPath.ToString());
                            WriteUpgradeStatus(CurrUpgradeStatus.CurrentStatus);

                            LoadCurrentVersionInfo();
                        }

                        if (CurrenctVersionInfo != null && CurrUpgradeStatus.DicRenamedFolders.Count > 0)
                        {
                            InstalledVersionObj = GetVersionObject(CurrenctVersionInfo.Version);

                            if (InstalledVersionObj != null)
                            {
                                Dictionary<string, string> dicParams = new Dictionary<string, string> { { "[ph_OldVersion]", CurrUpgradeStatus.FromVersion } };
                                var logMsg = new clsLogMessage("AP_LorviNor_Starting_Rollback_To_Version", dicParams);
                                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                                InstalledVersionObj.Shutdown(C_DefaultTimeOutInSeconds, DicExternalParameters);

                                // Iterates over a copy so that entries can be removed from the
                                // dictionary inside the loop.
                                foreach (var item in CurrUpgradeStatus.DicRenamedFolders.ToArray())
                                {
                                    eSystemActionParameter actionParameterFolderID;
                                    // Keys that do not parse as an eSystemActionParameter, or that
                                    // have no path in the parameters, stay recorded and are not
                                    // touched.
                                    if (Enum.TryParse(item.Key, out actionParameterFolderID))
                                    {
                                        if (DicExternalParameters.ContainsKey(actionParameterFolderID))
                                        {
                                            if (item.Value.Values.Contains(DicExternalParameters[actionParameterFolderID].ToString().ToLower()))
                                            {
                                                clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(actionParameterFolderID.ToString(), DicExternalParameters[actionParameterFolderID].ToString());
                                            }
                                            else
                                            {
                                                clsMngStat_FileSystemHelpers.UndoUncompletedCurrentAndOldFoldersSwitch(DicExternalParameters[actionParameterFolderID].ToString());
                                            }

                                            CurrUpgradeStatus.DicRenamedFolders.Remove(actionParameterFolderID.ToString());
                                            WriteUpgradeStatus(CurrUpgradeStatus.CurrentStatus);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                clsCurrentSystemVersion oldInstalledVersionInfoObj = GetOldInstalledVersionInfoObj();
                // Without an old version description or an installed version object, nothing is
                // switched, and the method returns before the progress folder is passed for
                // removal.
                if (oldInstalledVersionInfoObj == null || InstalledVersionObj == null)
                {
                    res.IsSucceed = false;
                    return res;
                }
                if (oldInstalledVersionInfoObj != null)
                {
                    // Recreated so that WriteUpgradeStatus, called from the rename handler, can
                    // save each rename of this rollback.
                    Directory.CreateDirectory(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString());

                    if (InstalledVersionObj != null)
                    {
                        Dictionary<string, string> dicParams = new Dictionary<string, string> { { "[ph_OldVersion]", $"{oldInstalledVersionInfoObj.Version}.{oldInstalledVersionInfoObj.BuildNumber}" } };
                        var logMsg = new clsLogMessage("AP_LorviNor_Starting_Rollback_To_Version", dicParams);
                        clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                        InstalledVersionObj.Shutdown(C_DefaultTimeOutInSeconds, DicExternalParameters);

                        // Each folder rename during the switch and Rollback is recorded in
                        // CurrUpgradeStatus and saved.
                        clsMngStat_FileSystemHelpers.Events.OnFolderRenamed += Events_OnFolderRenamed;

                        // the finished upgrade cleared its list of changed folders: the switches below act only on folders listed there
                        foreach (string folder in DicExternalParameters.Values.OfType<string>())
                        {
                            clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders.Add(clsMngStat_FileSystemHelpers.GetFolderID(folder));
                        }

                        clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.CurrentVersionPath.ToString(), DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString());

                        // Called on the object resolved before the switch, that is, the version
                        // that was installed until now.
                        InstalledVersionObj.Rollback(C_DefaultTimeOutInSeconds, DicExternalParameters);

                        // Cleared and unsubscribed so later helper calls do not treat these
                        // folders as changed or record their renames.
                        clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders.Clear();
                        clsMngStat_FileSystemHelpers.Events.OnFolderRenamed -= Events_OnFolderRenamed;
                    }
                }
            }


            // Reached by both branches; the interrupted-run branch reports success even when it
            // skipped every folder.
            clsAction_DeleteFolder act2 = new clsAction_DeleteFolder();
            act2.Execute(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString(), "AP_LorviNor_Remove_Rollback_Folder");

            res.IsSucceed = true;



            return res;
        }

        /// <summary>
        /// Reads VersionInfo.json from OldCurrentVersionPath and returns null if the file is
        /// absent; parse errors propagate.
        /// </summary>
        public clsCurrentSystemVersion GetOldInstalledVersionInfoObj()
        {
            clsCurrentSystemVersion currSystemVersionObj = null;
            var filePath = Path.Combine(DicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(), "VersionInfo.json");
            if (File.Exists(filePath))
            {
                currSystemVersionObj = Newtonsoft.Json.JsonConvert.DeserializeObject<clsCurrentSystemVersion>(File.ReadAllText(filePath));
            }

            return currSystemVersionObj;
        }
        public void RemoveUpgradeProgressFolder()
        {
            clsAction_DeleteFolder act2 = new clsAction_DeleteFolder();
            act2.Execute(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString(), "AP_LorviNor_Remove_Upgrade_Folder");
        }

        /// <summary>
        /// Extracts the SourcePath archive into NewFolderPath. The target is deleted and recreated
        /// first because ZipFile.ExtractToDirectory throws when a file to be extracted already
        /// exists. If the archive is missing, only the log line is written.
        /// </summary>
        public void ExtractUpgradeFile()
        {
            var sourcePath = DicExternalParameters[eSystemActionParameter.SourcePath].ToString();
            var extractPath = DicExternalParameters[eSystemActionParameter.NewFolderPath].ToString();
            clsLogMessage logMsg;
            logMsg = new clsLogMessage("AP_LorviNor_Extracting_Upgrade_Files");
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);
            if (File.Exists(sourcePath))
            {
                if (Directory.Exists(extractPath))
                    Directory.Delete(extractPath, true);
                Directory.CreateDirectory(extractPath);
                ZipFile.ExtractToDirectory(sourcePath, extractPath);
            }
        }

        /// <summary>
        /// Completes a successful upgrade. It removes older version folders, switches the current
        /// and old folders while keeping the two listed files, and calls the new version's
        /// Finalize. It then marks all folders renamed, and if no critical error arose, copies the
        /// upgrade log into the current version folder and passes the progress folder to the
        /// delete-folder action.
        /// </summary>
        public void FinalizeSuccessUpgrade()
        {
            // Reads the critical-error flag from the global LorviNor object, not from this
            // instance.
            if (clsGlobals.CurrentLorviNorObj.IsCriticalError == false)
            {
                DeletePreviousVersionsFolders(CurrUpgradeStatus.ToVersion);
                clsMngStat_FileSystemHelpers.Events.OnFileSystemEvent += ClsMngStat_LorviNorValidations_OnFileSystemEvent;
                clsMngStat_FileSystemHelpers.Events.OnFolderRenamed += Events_OnFolderRenamed;

                // Both files are passed to the switch with the condition Always.
                var keepFilesList = new List<clsFileCopyAction> { new clsFileCopyAction { FileName = "LorviNorVersion.json", CopyCondition = Contract.Enums.eFileCopyConditions.Always }, new clsFileCopyAction { FileName = "ProductSerialNumber.dat", CopyCondition = Contract.Enums.eFileCopyConditions.Always } };
                string newCurrentVersionFolderID = clsMngStat_FileSystemHelpers.GetFolderID(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString());
                // The current-version folder ID is put into the changed set before the switch, so
                // the switch covers it.
                if (clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders.Contains(newCurrentVersionFolderID) == false)
                {
                    clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders.Add(newCurrentVersionFolderID);
                }

                clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.CurrentVersionPath.ToString(), DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), keepFilesList);

                NewVersionObj.Finalize(C_DefaultTimeOutInSeconds, DicExternalParameters);

                clsMngStat_FileSystemHelpers.Events.OnFolderRenamed -= Events_OnFolderRenamed;
                clsMngStat_FileSystemHelpers.Events.OnFileSystemEvent -= ClsMngStat_LorviNorValidations_OnFileSystemEvent;

                // Set only in memory here, and read by RollBack to skip replaying renames.
                CurrUpgradeStatus.IsAllFoldersRenamed = true;
                if (clsGlobals.CurrentLorviNorObj.IsCriticalError == false)
                {
                    clsLogMessage logMsg = new clsLogMessage("AP_LorviNor_Copy_Upgrade_Log_File", eLogStatus.Pass);
                    clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

                    // The copy is named "UpgradeLog.txt.<date>_<time>.txt", with "/" and ":"
                    // replaced by "_" because neither is allowed in a file name; the date and time
                    // formats follow the current culture, and an existing copy with the same name
                    // is overwritten.
                    System.IO.File.Copy(DicExternalParameters[eSystemActionParameter.UpgradeLogFilenamePath].ToString(), Path.Combine(DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString(), "UpgradeLog.txt" + "." + $@"{DateTime.Now.ToShortDateString().Replace(@"/", @"_")}_{DateTime.Now.ToShortTimeString().Replace(@":", @"_")}"+ ".txt"), true);

                    var act = new clsAction_DeleteFolder();
                    act.Execute(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString(), null);
                }
            }
            // Runs even when the critical-error check fails, so the changed set never carries into
            // a later operation.
            clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders.Clear();
        }

        /// <summary>
        /// Records each rename reported by the file-system helper under its folder ID as
        /// lower-cased original path to new path, without trailing backslashes, and saves the
        /// status at once so RollBack can replay renames after a crash.
        /// </summary>
        private void Events_OnFolderRenamed(string prmFolderID, string prmFolderPath, string prmNewFolderPath)
        {
            try
            {
                if (CurrUpgradeStatus == null)
                {
                    CurrUpgradeStatus = new clsUpgradeStatus();
                }
                if (CurrUpgradeStatus.DicRenamedFolders == null)
                {
                    CurrUpgradeStatus.DicRenamedFolders = new Dictionary<string, Dictionary<string, string>>();
                }

                if (CurrUpgradeStatus.DicRenamedFolders.ContainsKey(prmFolderID) == false)
                {
                    CurrUpgradeStatus.DicRenamedFolders.Add(prmFolderID, new Dictionary<string, string>());
                }
                // Adding the same original path twice for one folder ID throws; the catch logs it,
                // and that rename is neither saved nor written to the log.
                CurrUpgradeStatus.DicRenamedFolders[prmFolderID].Add(prmFolderPath.ToLower().TrimEnd('\\'), prmNewFolderPath.ToLower().TrimEnd('\\'));

                WriteUpgradeStatus(CurrUpgradeStatus.CurrentStatus);

                WriteLogMessageToLogFile("Renaming folder " + prmFolderPath + " to " + prmNewFolderPath);
            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "Events_OnFolderRenamed");
            }
        }
        public void DeletePreviousVersionsFolders(string prmLastInstalledVersion)
        {
            Version tmpVersion;
            if (Version.TryParse(prmLastInstalledVersion, out tmpVersion))
            {
                var oldVersionsPath = DicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString().ToLower();
                var path = Path.Combine(oldVersionsPath, "LorviNor_Version_" + prmLastInstalledVersion.Replace(".", "_")).ToLower();
                if (Directory.Exists(path))
                {
                    var act = new clsAction_DeleteFolder();
                    string extensionFilter = "LorviNor_Version_" + "*";
                    // Both sides are lower-cased so that the comparison with the kept path ignores
                    // case.
                    var allDirs = Directory.EnumerateDirectories(oldVersionsPath, extensionFilter).Select(d => d.ToLower());
                    foreach (var item in allDirs)
                    {
                        if (item != path)
                        {
                            act.Execute(item, "AP_LorviNor_Remove_Previous_Folder");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes when the new version's MinUpgradeVersion is at or below the installed version;
        /// for example, a minimum of 3.0 with 3.2 installed passes. If either version object is
        /// missing, the result is returned with IsSucceed unset.
        /// </summary>
        public clsSystemActionResult ValidateUpgrade()
        {
            clsSystemActionResult res = new clsSystemActionResult();
            if (InstalledVersionObj != null && NewVersionObj != null)
            {
                var newVersion = NewVersionObj as ISystemVersion;
                var currentVersion = InstalledVersionObj as ISystemVersion;
                res.IsSucceed = new Version(newVersion.MinUpgradeVersion).CompareTo(new Version(currentVersion.Version)) <= 0;
            }
            return res;
        }

        private string getMessageLogForUI(clsLogMessage prmLogMessage)
        {
            string strMessage = "";
            if (DicUserLanguageStrings.TryGetValue(prmLogMessage.LanguageKey, out strMessage))
            {
                if (prmLogMessage.DicParams != null)
                {
                    foreach (var item in prmLogMessage.DicParams.Keys)
                    {
                        strMessage = strMessage.Replace(item, prmLogMessage.DicParams[item]);
                    }
                }
            }
            return strMessage;
        }
        /// <summary>
        /// Same as getMessageLogForUI, but uses the English table so the log file is always in
        /// English; an unknown key also gives null here.
        /// </summary>
        private string getMessageLogForLogFile(clsLogMessage prmLogMessage)
        {
            string strMessage = "";
            if (DicEnglishLanguageStrings.TryGetValue(prmLogMessage.LanguageKey, out strMessage))
            {
                if (prmLogMessage.DicParams != null)
                {
                    foreach (var item in prmLogMessage.DicParams.Keys)
                    {
                        strMessage = strMessage.Replace(item, prmLogMessage.DicParams[item]);
                    }
                }
            }
            return strMessage;
        }

        /// <summary>
        /// Writes the English text with its status and technical details to the log file, then
        /// appends the user-language text to LstUserLogLines and raises ActivityLogUpdated with a
        /// null sender and null arguments.
        /// </summary>
        public void AddLineToUserLog(clsLogMessage prmLogMessage)
        {
            string uiMessage = getMessageLogForUI(prmLogMessage);
            string logMessage = getMessageLogForLogFile(prmLogMessage);

            WriteLogMessageToLogFile(logMessage, prmLogMessage.LogStatus, prmLogMessage.TechnicalDetails);

            clsLogLine logLine = new clsLogLine(DateTime.Now, uiMessage, prmLogMessage.LogStatus);
            LstUserLogLines.Add(logLine);
            if (ActivityLogUpdated != null)
            {
                ActivityLogUpdated(null, null);
            }
        }

        /// <summary>
        /// Clears only the in-memory lines; the log file is not changed.
        /// </summary>
        public void ClearLogLines()
        {
            LstUserLogLines.Clear();
            if (ActivityLogUpdated != null)
            {
                ActivityLogUpdated(null, null);
            }
        }

        /// <summary>
        /// Sets the flag, which raises OnSetCriticalError, and re-saves the current status so the
        /// saved file also carries the flag.
        /// </summary>
        public void SetCriticalError()
        {
            IsCriticalError = true;
            WriteUpgradeStatus(CurrUpgradeStatus.CurrentStatus);
        }
        /// <summary>
        /// Saves the given status and the current IsCriticalError as JSON to
        /// UpgradeProgressFilename, and logs the status name. When the progress folder does not
        /// exist, nothing happens at all, not even the in-memory status change.
        /// </summary>
        public void WriteUpgradeStatus(eUpgradeStatus prmUpgradeState)
        {
            if (diUpgradeProgressDirectory == null)
            {
                diUpgradeProgressDirectory = new DirectoryInfo(DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString());
            }

            if (Directory.Exists(diUpgradeProgressDirectory.FullName))
            {
                CurrUpgradeStatus.CurrentStatus = prmUpgradeState;

                CurrUpgradeStatus.IsCriticalError = IsCriticalError;
                WriteLogMessageToLogFile(prmUpgradeState.ToString());
                var filePath = DicExternalParameters[eSystemActionParameter.UpgradeProgressFilename];

                string output = Newtonsoft.Json.JsonConvert.SerializeObject(CurrUpgradeStatus);
                System.IO.File.WriteAllText(filePath.ToString(), output);
            }
        }
        /// <summary>
        /// Starts from status Start when no saved file exists. A saved file also restores
        /// IsCriticalError, which raises OnSetCriticalError, and an unreadable file is treated as
        /// UpgradeFailed.
        /// </summary>
        public clsUpgradeStatus ReadLastUpgradeStatus()
        {
            clsUpgradeStatus result = new clsUpgradeStatus() { CurrentStatus = eUpgradeStatus.Start };

            var filePath = DicExternalParameters[eSystemActionParameter.UpgradeProgressFilename].ToString();
            if (File.Exists(filePath))
            {
                try
                {
                    result = Newtonsoft.Json.JsonConvert.DeserializeObject<clsUpgradeStatus>(File.ReadAllText(filePath));
                    IsCriticalError = result.IsCriticalError;
                }
                catch (Exception ex)
                {
                    result = new clsUpgradeStatus() { CurrentStatus = eUpgradeStatus.UpgradeFailed };
                    LogManagerObj.AddExceptionMessageToLog(ex, "ReadLastUpgradeStatus");
                }
            }
            return result;
        }
        /// <summary>
        /// Produces lines such as "Status: Fail &gt;&gt; Message: ... &gt;&gt; TechnicalDetails:
        /// ...".
        /// </summary>
        public void WriteLogMessageToLogFile(string prmMessage, eLogStatus prmStatus, string prmTechnicalDetails)
        {
            string messageToLog = $"Status: {prmStatus} >> Message: {prmMessage} >> TechnicalDetails: {prmTechnicalDetails}";

            WriteLogMessageToLogFile(messageToLog);
        }
        /// <summary>
        /// Appends one timestamped line to the upgrade log file named by UpgradeLogFilenamePath.
        /// </summary>
        public void WriteLogMessageToLogFile(string prmMessage)
        {
            var logPath = DicExternalParameters[eSystemActionParameter.UpgradeLogFilenamePath].ToString();
            clsHelperMngStat_Path.ResloveFilePath(logPath);

            // In this custom format, "/" and ":" are replaced by the current culture's date and
            // time separators.
            string messageToLog = $"{string.Format("{0:dd/MM/yyyy HH:mm:ss.fff}", DateTime.Now)} >> {prmMessage}{Environment.NewLine}";
            System.IO.File.AppendAllText(logPath, messageToLog);
        }
        public eUpgradeStatus GetLatestStatus()
        {
            return CurrUpgradeStatus.CurrentStatus;
        }

        /// <summary>
        /// Concatenates the SQL upgrade scripts of every registered version above the installed one
        /// and up to the new one, in ascending order and with no separator. The arguments are only
        /// checked for being non-blank; the range comes from InstalledVersionObj and NewVersionObj.
        /// For example, with 3.0 installed, target 3.2, and 2.9 to 3.2 registered, the scripts of
        /// 3.1 and 3.2 are used.
        /// </summary>
        public string CreateMergedScriptForUpgrade(string prmFromVersion, string prmToVersion)
        {
            StringBuilder strBuilderScript = new StringBuilder();
            if (string.IsNullOrWhiteSpace(prmFromVersion) == false && string.IsNullOrWhiteSpace(prmToVersion) == false)
            {
                var lstOrderVersions = ConvertDicVersionsToSortedList();
                Version fromVersion = new Version(InstalledVersionObj.Version);
                Version toVersion = new Version(NewVersionObj.Version);
                var selectedVersions = lstOrderVersions.Where(k => k.Key > fromVersion && k.Key <= toVersion).Select(k => k.Value).ToList();
                foreach (var item in selectedVersions)
                {
                    string tmpScript = item.GetSqlUpgradeScript(C_DefaultTimeOutInSeconds, DicExternalParameters);
                    strBuilderScript.Append(tmpScript);
                }
            }
            return strBuilderScript.ToString();
        }
        /// <summary>
        /// Orders registered versions by parsed Version. Two strings that parse to the same value,
        /// such as "03.2" and "3.2", make Add throw.
        /// </summary>
        public SortedList<Version, ISystemVersion> ConvertDicVersionsToSortedList()
        {
            SortedList<Version, ISystemVersion> lstOrderVersions = new SortedList<Version, ISystemVersion>();
            foreach (var item in DicAllSystemVersions.Values)
            {
                Version currVersion = new Version(item.Version);
                lstOrderVersions.Add(currVersion, item);
            }
            return lstOrderVersions;
        }
        /// <summary>
        /// Needs the full manifest resource name; an unknown name gives a null stream, which makes
        /// the StreamReader constructor throw.
        /// </summary>
        public string GetTextFileStrFromLocalResource(string prmResourceName)
        {
            var assembly = Assembly.GetExecutingAssembly();
            var resourceName = prmResourceName;
            String str = "";
            using (Stream stream = assembly.GetManifestResourceStream(resourceName))
            using (StreamReader reader = new StreamReader(stream))
            {
                str = reader.ReadToEnd();
            }
            return str;
        }

        /// <summary>
        /// For example, version "3.2.0" with build 15 gives
        /// "&lt;CurrentVersionPath&gt;\LorviNor_Version_3_2_0_15\Files\DalraZo.ServiceActivator".
        /// This throws if no version info was loaded.
        /// </summary>
        public string GetCurrentVersionServiceActivatorDllPath()
        {
            var currentVersionPath = DicExternalParameters[eSystemActionParameter.CurrentVersionPath].ToString();
            var folderVersionId = $"{CurrenctVersionInfo.Version.Replace(".","_")}_{CurrenctVersionInfo.BuildNumber}";
            return Path.Combine(currentVersionPath, $"LorviNor_Version_{folderVersionId}", @"Files\DalraZo.ServiceActivator");
        }
    }
}
