/*
 * Does everything the 1.50.6 upgrade does for the web site, RNBL and service activator folders,
 * and also upgrades a fixed set of Windows system services under ProdPath. Shutdown picks which
 * services to upgrade and stores them in lstSystemServicesToUpgrade. It picks those whose exe is
 * present and, when SourcePath is given, whose archive folder has changed files. Upgrade, Finalize
 * and Rollback then add extraction targets and folder switches for only those services. Shutdown
 * therefore has to run on the same instance before the later stages. If it has not run, the field
 * is null and only the web components are handled.
 */
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace LorviNor.Versions.Combox
{
    class clsVersion_1_50_7 : ISystemVersion
    {
        /// <summary>
        /// Null until Shutdown fills it. Upgrade, Finalize and Rollback read it, and a null value
        /// makes them skip all system services.
        /// </summary>
        private List<clsSystemServiceInfo> lstSystemServicesToUpgrade;

        /// <summary>
        /// Lists the nine candidate services. Each ServiceFolder joins a hard-coded backslash with
        /// Path.DirectorySeparatorChar, which gives "SystemServices\VelvonoSetup\ServiceWatchDog"
        /// on Windows. Each folder is relative and is combined with ProdPath wherever it is used.
        /// </summary>
        public clsVersion_1_50_7()
        {
            this.LstSystemService = new List<Contract.clsSystemServiceInfo>()
            {
                new clsSystemServiceInfo()
                {
                    // Shutdown looks up the watchdog by this exact name so it can stop it before
                    // the other services.
                    ServiceName = "WDTManagerService",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "ServiceWatchDog",
                    ServiceExeName = "WDTManagerService.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "CommunicatorII",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "CommunicatorII",
                    ServiceExeName ="CommunicatorII.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "SmsSender",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "ServiceSMS",
                    ServiceExeName ="SmsSenderService.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "EmailSender",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "ServiceEmail",
                    ServiceExeName ="EmailSenderService.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "PushNotification",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "ServicePushNotification",
                    ServiceExeName ="PushNotificationService.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "VelvonoParser",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "ParserService",
                    ServiceExeName ="ParserService.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "GWCOM_C1",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "RCOMM_C1",
                    ServiceExeName ="GWCOM_C1.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "GWCOM_C2",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "RCOMM_C2",
                    ServiceExeName ="GWCOM_C2.exe"
                },

                new clsSystemServiceInfo()
                {
                    ServiceName = "PowerService",
                    ServiceFolder = "SystemServices\\VelvonoSetup" + Path.DirectorySeparatorChar + "PowerService",
                    ServiceExeName ="PowerService.exe"
                },
            };
        }

        public string Version
        {
            get { return "1.50.7"; }
        }

        public string MinUpgradeVersion
        {
            get { return "1.0.0"; }
        }

        public string Title
        {
            get { return "Test"; }
        }

        public string Description
        {
            get { return "Test!!!"; }
        }

        public Contract.Enums.eProductType ProductType { get { return eProductType.CrossPlatform_Project; } }

        public List<eSystems> LstSystems
        {
            get { return new List<eSystems>() { eSystems.WebApp }; }
        }

        public DateTime ReleaseDT
        {
            get { return new DateTime(2018, 3, 18); }
        }

        /// <summary>
        /// Set by the constructor, so Shutdown's null-or-empty check passes unless a caller
        /// replaces the list.
        /// </summary>
        public List<clsSystemServiceInfo> LstSystemService { get; set; }

        /// <summary>
        /// Stops the web pool, picks which services to upgrade, and stops the chosen ones. The
        /// watchdog is stopped first and the rest follow in list order.
        /// </summary>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            //Stop the web site application pool
            clsAction_IISActions actIISActions = new clsAction_IISActions();
            actIISActions.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Stop_Web_Service");


            //Determines which system services to upgrade - those that exists and changed
            if (this.LstSystemService != null && this.LstSystemService.Count > 0)
            {
                lstSystemServicesToUpgrade = new List<Contract.clsSystemServiceInfo>();
                // Where is deferred, so File.Exists runs again each time lstExistingServices is
                // enumerated: in ToDictionary, the foreach, FirstOrDefault and ToList. Every
                // enumeration yields the same object instances from LstSystemService.
                var lstExistingServices = LstSystemService.Where(s => File.Exists(s.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString())));

                // Without SourcePath, every service whose exe exists is selected with no check for
                // changes.
                if (prmDicExternalParameters.ContainsKey(eSystemActionParameter.SourcePath))
                {
                    var sourcePath = prmDicExternalParameters[eSystemActionParameter.SourcePath].ToString();
                    // Keys are ProdPath combined with ServiceFolder. The nine folders are
                    // distinct, so ToDictionary does not hit a duplicate key. Here FullTargetPath
                    // is the live folder itself, because this map is used only to compare files.
                    var destPaths = lstExistingServices.ToDictionary(s => System.IO.Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), s.ServiceFolder),
                                                                     s => new clsTargetPathInfo() { PartialTargetPath = s.SourceUpdServiceFolder, FullTargetPath = System.IO.Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), s.ServiceFolder) });

                    // The result is keyed by archive subfolder. A null result is treated as
                    // "upgrade everything", as the next check shows.
                    Dictionary<string, List<clsArchiveEntryExtreactInfo>> lactUpdEntriesToUnzip = clsMngStat_FileSystemHelpers.GetListOfChangedFilesToExtract(sourcePath, destPaths);

                    foreach (var objSys in lstExistingServices)
                    {
                        var sysPartPath = objSys.SourceUpdServiceFolder;

                        // A service is kept when the changed-file lookup returned null or has an
                        // entry under its SourceUpdServiceFolder. For example, if only the
                        // ParserService folder has changed files, only VelvonoParser is selected.
                        if (lactUpdEntriesToUnzip == null || lactUpdEntriesToUnzip.ContainsKey(sysPartPath))
                            lstSystemServicesToUpgrade.Add(objSys);
                    }
                }

                else
                    lstSystemServicesToUpgrade = lstExistingServices.ToList();



                //Stop all system services

                //1. stop watchdog controlling version service
                if (lstSystemServicesToUpgrade != null && lstSystemServicesToUpgrade.Count > 0)
                {
                    // Nothing is stopped unless at least one service was selected.
                    clsAction_StopWindowsService actStopService = new clsAction_StopWindowsService();

                    // The watchdog is searched for among existing services, not selected ones. So
                    // when any service is selected, the watchdog is stopped first even if its own
                    // files did not change.
                    var objWatchDog = lstExistingServices.FirstOrDefault(s => s.ServiceName == "WDTManagerService");

                    if (objWatchDog != null)
                        actStopService.Execute(objWatchDog.ServiceName, objWatchDog.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString()));

                    //2. stop rest of all services
                    foreach (clsSystemServiceInfo oService in lstSystemServicesToUpgrade)
                    {
                        // This is a reference comparison. It works because both lists hold the
                        // same instances, and it keeps the watchdog from being stopped twice.
                        if (oService != objWatchDog)
                            actStopService.Execute(oService.ServiceName, oService.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString()));
                    }
                }
            }

            

            // Like the web pool stop, IsSucceed is true whatever the individual stop calls did.
            res.IsSucceed = true;
            return res;
        }

        /// <summary>
        /// Same three folder copies as 1.50.6. The system service folders are not copied here.
        /// </summary>
        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            //Backup the dalrazo files
            var actCopyFolder = new clsAction_CopyFolder();
            actCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Web_Application_Files");

            string sourceActivatorPath = clsGlobals.CurrentLorviNorObj.GetCurrentVersionServiceActivatorDllPath();
            //Backup the service activator files
            actCopyFolder.Execute(sourceActivatorPath, prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Service_Activator_Application_Files");

            //Backup RNBL Manager files (the old reboot implementation and IGW heartbeat)
            actCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_RNBL_Files");


            res.IsSucceed = true;
            return res;
        }

        /// <summary>
        /// Starts with the same three web and activator targets as 1.50.6, then adds one target per
        /// selected service before the single extraction call.
        /// </summary>
        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            string sourcePath = prmDicExternalParameters[eSystemActionParameter.SourcePath].ToString();

            string dalraZoOldPath;
            string latestServiceActivatorBackupFolderPath;
            string rnblWorkingPath;
            Dictionary<string, clsTargetPathInfo> destPaths;

            string newVersion = clsGlobals.CurrentLorviNorObj.NewVersionInfo.Version + "." + clsGlobals.CurrentLorviNorObj.NewVersionInfo.BuildNumber;
            // For example, Version "1.50.7" and BuildNumber 3 give
            // "LorviNor_Version_1_50_7_3\Files\DalraZo.ServiceActivator" under
            // OldCurrentVersionPath.
            latestServiceActivatorBackupFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(), @"LorviNor_Version_" + newVersion.Replace(".", "_")) + @"\Files\DalraZo.ServiceActivator";

            rnblWorkingPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), true, true);
            dalraZoOldPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), true, true);

            //Create relevant destinations folders (old/new for each application component + backup)
            destPaths = new Dictionary<string, clsTargetPathInfo>()
            {
                {prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), new clsTargetPathInfo() { PartialTargetPath = "WebApps\\VELVONO\\ValbeTix".ToLower().Replace("\\", "/"), FullTargetPath = rnblWorkingPath } },
                {prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), new clsTargetPathInfo() { PartialTargetPath = @"WebApps\DalraZo.WebSite".ToLower().Replace("\\","/"), FullTargetPath = dalraZoOldPath } },
            
                {latestServiceActivatorBackupFolderPath, new clsTargetPathInfo() { PartialTargetPath = "DalraZo.ServiceActivator".ToLower().Replace("\\","/"),
                                                       FullTargetPath = latestServiceActivatorBackupFolderPath } }
            };


            // Null means Shutdown has not run on this instance, so the archive is extracted only
            // for the web components.
            if (lstSystemServicesToUpgrade != null)
            {
                //iterate over the services to upgrade
                foreach (clsSystemServiceInfo objSysSevice in lstSystemServicesToUpgrade)
                {
                    // Same pattern as the web folders: extraction fills the folder returned by
                    // GetOldVersionFolderPath, and Finalize later switches it with the live one.
                    var oldSysPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), objSysSevice.ServiceFolder), true, true);
                    // Add throws ArgumentException if a service's live folder equals a key already
                    // in the map.
                    destPaths.Add(Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), objSysSevice.ServiceFolder), new clsTargetPathInfo() { PartialTargetPath = objSysSevice.SourceUpdServiceFolder, FullTargetPath = oldSysPath });
                }
            }

            // Runs once for web and service targets together, so a single failure marks the whole
            // upgrade critical on the global object.
            res.IsSucceed = clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(sourcePath, destPaths);
            clsGlobals.CurrentLorviNorObj.IsCriticalError = !(res.IsSucceed);

            return res;
        }

        /// <summary>
        /// Switches RNBL first, then DalraZo with the Web.config and GatewayData.db rules, then
        /// each selected service in list order.
        /// </summary>
        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());

            var lstFileActions = new List<clsFileCopyAction>()
            {
                new clsFileCopyAction() { FileName = "Web.config", CopyCondition = eFileCopyConditions.IfNewer},
                new clsFileCopyAction() { FileName = "GatewayData.db", CopyCondition = eFileCopyConditions.Always}
            };

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), lstFileActions);

            // Services are labelled by ServiceName, not by an enum name, and the folder is
            // ProdPath combined with ServiceFolder, the same key used in Upgrade.
            if (lstSystemServicesToUpgrade != null)
            {
                //switch version and old folders for system services
                foreach (clsSystemServiceInfo objSysSevice in lstSystemServicesToUpgrade)
                    clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(objSysSevice.ServiceName, System.IO.Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), objSysSevice.ServiceFolder));
            }

            return res;
        }

        /// <summary>
        /// Repeats Finalize's switch calls in the same order without the file-copy list. It covers
        /// the same selected services, so it depends on the field Shutdown set.
        /// </summary>
        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString());

            if (lstSystemServicesToUpgrade != null)
            {
                //switch version and old folders for system services back
                foreach (clsSystemServiceInfo objSysSevice in lstSystemServicesToUpgrade)
                    clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(objSysSevice.ServiceName, System.IO.Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), objSysSevice.ServiceFolder));
            }

            return res;
        }

        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            res.IsSucceed = true;

            return res;
        }

        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return "";
        }

        /// <summary>
        /// Same as 1.50.6. It starts the pool and the activator but makes no call for the system
        /// services stopped in Shutdown.
        /// </summary>
        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            clsLogMessage objMessageIIS = new clsLogMessage("AP_LorviNor_Run_Applications");

            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(objMessageIIS);


            //Start the web site application pool
            clsAction_IISActions actStartIIS = new clsAction_IISActions();
            actStartIIS.Execute("DalraZo.website", eIISActionType.StartIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Start_Web_Service");


            clsAction_StartProcess actStartProcess = new clsAction_StartProcess();
            // The activator folder comes from the global object's parameter dictionary, not from
            // prmDicExternalParameters.
            actStartProcess.Execute(Path.Combine(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.ServiceActivatorAppFolder].ToString(), @"DalraZo.ServiceActivator.exe"), "AP_LorviNor_Start_Service_Activator_Application");

            return res;
        }

        /// <summary>
        /// Returns an unpopulated result without any check.
        /// </summary>
        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }
    }
}
