/*
 * Runs one version's upgrade of a Combox installation: it stops the web site and Windows services,
 * backs up and extracts new files, switches folders, and restarts the applications. The
 * constructor fixes the candidate service list. Shutdown narrows it to the installed services
 * whose files change and stores them in lstSystemServicesToUpgrade. Upgrade, Finalize and Rollback
 * then read that field. Shutdown therefore has to run on the same instance before those three, or
 * they skip every service step. Upgrade extracts archive files into the paths given by the
 * old-version helpers, and Finalize and Rollback call SwitchCurrentAndOldFolders on the same
 * folders.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;
#endregion


namespace LorviNor.Versions.Combox
{
    class clsVersion_1_50_8 : ISystemVersion
    {
        #region clsVersion_1_50_8...       

        /// <summary>
        /// Builds the candidate services with folders relative to the production root that callers
        /// pass as ProdPath. CommunicatorII is the only entry with both config folders set, so it
        /// is the only one that enters the config-folder branches in Shutdown, Upgrade and
        /// Finalize.
        /// </summary>
        public clsVersion_1_50_8()
        {
            LstSystemService = new List<clsSystemServiceInfo>
            {
                new clsSystemServiceInfo()
                {
                    ServiceName = "WDTManagerService",
                    ServiceFolder = @"SystemServices\VelvonoSetup\ServiceWatchDog",
                    ServiceExeName = "WDTManagerService.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "CommunicatorII",
                    ServiceFolder = @"SystemServices\VelvonoSetup\CommunicatorII",
                    ServiceExeName = "CommunicatorII.exe",
                    ServiceSourceConfigFolder = @"SystemServices\Configuration\CommunicatorII",
                    ServiceTargetConfigFolder = @"ProgramData\Velvono\CommunicatorII"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "SmsSender",
                    ServiceFolder = @"SystemServices\VelvonoSetup\ServiceSMS",
                    ServiceExeName = "SmsSenderService.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "EmailSender",
                    ServiceFolder = @"SystemServices\VelvonoSetup\ServiceEmail",
                    ServiceExeName = "EmailSenderService.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "PushNotification",
                    ServiceFolder = @"SystemServices\VelvonoSetup\ServicePushNotification",
                    ServiceExeName = "PushNotificationService.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "VelvonoParser",
                    ServiceFolder = @"SystemServices\VelvonoSetup\ParserService",
                    ServiceExeName = "ParserService.exe"
                },                      
                new clsSystemServiceInfo()
                {
                    ServiceName = "GWCOM_C1",
                    ServiceFolder = @"SystemServices\VelvonoSetup\RCOMM_C1",
                    ServiceExeName = "GWCOM_C1.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "GWCOM_C2",
                    ServiceFolder = @"SystemServices\VelvonoSetup\RCOMM_C2",
                    ServiceExeName = "GWCOM_C2.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "PowerService",
                    ServiceFolder = @"SystemServices\VelvonoSetup\PowerService",
                    ServiceExeName = "PowerService.exe"
                },
                new clsSystemServiceInfo()
                {
                    ServiceName = "FTPDataUploaderService",
                    ServiceFolder = @"SystemServices\VelvonoSetup\FTPDataUploaderService",
                    ServiceExeName = "FTPDataUploaderService.exe"
                }
            };
        }
        #endregion clsVersion_1_50_8...


        #region Version...
        public string Version => "1.50.8";
        #endregion Version



        public string MinUpgradeVersion => "1.0.0";

        #region Title...
        public string Title => "Test";
        #endregion Title

        #region Description...
        public string Description => "Test!!!";
        #endregion Description

        #region ProductType...
        public eProductType ProductType => eProductType.Combox;
        #endregion ProductType

        #region LstSystems...
        /// <summary>
        /// A new list is built on every read, so a caller that changes the returned list does not
        /// change what the next read returns.
        /// </summary>
        public List<eSystems> LstSystems => new List<eSystems> { eSystems.WebApp };
        #endregion LstSystems

        #region ReleaseDT...
        public DateTime ReleaseDT => new DateTime(2018, 07, 02);
        #endregion ReleaseDT

        #region LstSystemService...
        /// <summary>
        /// The setter is public and Shutdown reads the list when it is called, so replacing it
        /// after construction changes which services are candidates.
        /// </summary>
        public List<clsSystemServiceInfo> LstSystemService { get; set; }
        #endregion LstSystemService

        #region Shutdown...
        /// <summary>
        /// LorviNor Actions
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // The result reports success at the end whatever the outcome of the IIS and service
            // stop calls, which are not read here.
            clsSystemActionResult lclsSystemActionResult = new clsSystemActionResult();

            //Stop IIS web service...
            clsAction_IISActions lclsAction_IISActions = new clsAction_IISActions();
            // The application pool stops before any service and stops even when no service is
            // selected, so the site is down for every upgrade.
            lclsAction_IISActions.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Stop_Web_Service");

            #region Stop All System Services...
            // Stop all system Services that should be upgrade...
            if (LstSystemService != null && LstSystemService.Count > 0)
            {
                // Recreated only when the candidate list is non-empty; otherwise the field keeps
                // its earlier value, which is null on a fresh instance.
                lstSystemServicesToUpgrade = new List<clsSystemServiceInfo>();

                // Keeps the candidates whose executable exists under ProdPath, so ProdPath must be
                // in the dictionary or the indexer throws KeyNotFoundException. The query is
                // deferred: ToDictionary, both foreach loops, FirstOrDefault and ToList each
                // enumerate it again and repeat the File.Exists checks.
                IEnumerable<clsSystemServiceInfo> lIE_Services = LstSystemService.Where(
                    s => File.Exists(s.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString())));

                // Without a SourcePath there is no archive to compare against, so the else branch
                // selects every installed service.
                if (prmDicExternalParameters.ContainsKey(eSystemActionParameter.SourcePath))
                {
                    #region Source...
                    string lstrUpdArchiveSourcePath = prmDicExternalParameters[eSystemActionParameter.SourcePath].ToString();
                    // Maps each installed service folder under ProdPath to its archive-side
                    // prefix, and the helper uses this map to find changed files. ToDictionary
                    // throws on duplicate keys, so the service folders must stay distinct.
                    Dictionary<string, clsTargetPathInfo> ldicServiceFolderPartialTargetPath = lIE_Services.ToDictionary(
                        s => Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), s.ServiceFolder),
                        s => new clsTargetPathInfo
                        {
                            PartialTargetPath = s.SourceUpdServiceFolder,
                            FullTargetPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), s.ServiceFolder)
                        });

                    #region ServiceConfig...
                    // Adds config folders to the same map so that changes to configuration alone
                    // can also select a service.
                    foreach (clsSystemServiceInfo lServiceInfo in lIE_Services)
                    {
                        if (!string.IsNullOrWhiteSpace(lServiceInfo.ServiceSourceConfigFolder) &&
                            !string.IsNullOrWhiteSpace(lServiceInfo.ServiceTargetConfigFolder))
                        {
                            string lstrServiceTargetConfigFolder = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(),
                                                                                lServiceInfo.ServiceTargetConfigFolder);

                            // The guard keeps Add from throwing ArgumentException when a config
                            // folder path is already a key, for example when two services share
                            // one target config folder.
                            if (!ldicServiceFolderPartialTargetPath.ContainsKey(lstrServiceTargetConfigFolder))
                            {
                                ldicServiceFolderPartialTargetPath.Add(lstrServiceTargetConfigFolder, new clsTargetPathInfo
                                {
                                    PartialTargetPath = lServiceInfo.SourceUpdServiceConfigFolder,
                                    FullTargetPath = lstrServiceTargetConfigFolder,
                                });
                            }

                        }
                    }
                    #endregion ServiceConfig...

                    // Returns the changed archive entries grouped by target folder path; the loop
                    // below uses only which keys are present.
                    Dictionary<string, List<clsArchiveEntryExtreactInfo>> ldicArchiveEntriesToExtract =
                        clsMngStat_FileSystemHelpers.GetListOfChangedFilesToExtract(lstrUpdArchiveSourcePath, ldicServiceFolderPartialTargetPath);


                    foreach (clsSystemServiceInfo lServiceInfo in lIE_Services)
                    {
                        // Lowercased before the lookup, so matching depends on the returned
                        // dictionary using lowercase keys or a case-insensitive comparer. The map
                        // built above was not lowercased.
                        string lstrServiceFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lServiceInfo.ServiceFolder).ToLower();
                        // Stays null for services without both config folders, which skips the
                        // config-path test below.
                        string lstrServiceConfigPath = null;

                        if (!string.IsNullOrWhiteSpace(lServiceInfo.ServiceSourceConfigFolder) &&
                            !string.IsNullOrWhiteSpace(lServiceInfo.ServiceTargetConfigFolder))
                        {
                            lstrServiceConfigPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(),
                                                                 lServiceInfo.ServiceTargetConfigFolder).ToLower();
                        }

                        //fill list of services to be upgrade only if updated configured files has changes
                        if (ldicArchiveEntriesToExtract == null ||
                            ldicArchiveEntriesToExtract.ContainsKey(lstrServiceFolderPath) ||
                            (
                                string.IsNullOrWhiteSpace(lstrServiceConfigPath) == false &&
                                ldicArchiveEntriesToExtract.ContainsKey(lstrServiceConfigPath)
                            )
                        )
                        {
                            lstSystemServicesToUpgrade.Add(lServiceInfo);
                        }
                    }

                    #endregion Source
                }
                else
                {
                    // ToList takes a snapshot, so later reads of the field do not repeat the
                    // File.Exists checks.
                    lstSystemServicesToUpgrade = lIE_Services.ToList();
                }

                // When no installed service has changes, no service is stopped, not even the
                // watchdog.
                if (lstSystemServicesToUpgrade != null && lstSystemServicesToUpgrade.Count > 0)
                {
                    #region Stop Services...
                    //Stop only SoftWare services...

                    clsAction_StopWindowsService lclsAction_StopWindowsService = new clsAction_StopWindowsService();

                    // Stop WDTManagerService first if it is installed...
                    clsSystemServiceInfo lclsWDTManagerServiceInfo = lIE_Services.FirstOrDefault(s => s.ServiceName == "WDTManagerService");
                    // The watchdog is looked up among all installed services, not only the
                    // selected ones, so it stops first whenever anything is upgraded. This keeps
                    // it from acting on the other services while they are being stopped.
                    if (lclsWDTManagerServiceInfo != null)
                    {
                        lclsAction_StopWindowsService.Execute(lclsWDTManagerServiceInfo.ServiceName,
                                                              lclsWDTManagerServiceInfo.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString()));
                    }

                    foreach (clsSystemServiceInfo lServiceInfo in lstSystemServicesToUpgrade)
                    {
                        // The reference test works because the selected list and FirstOrDefault
                        // both return the same objects from LstSystemService, so the watchdog is
                        // not stopped twice.
                        if (object.ReferenceEquals(lServiceInfo, lclsWDTManagerServiceInfo) == false)
                        {
                            lclsAction_StopWindowsService.Execute(lServiceInfo.ServiceName,
                                                                  lServiceInfo.GetServiceFullExePath(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString()));
                        }
                    }
                    #endregion Stop Services...
                }


            }
            #endregion Stop All System Services...


            lclsSystemActionResult.IsSucceed = true;

            return lclsSystemActionResult;
        }
        #endregion Shutdown


        #region Backup...
        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // Success is set once all three copy requests have been issued; their outcomes are not
            // read.
            clsSystemActionResult resultCopy = new clsSystemActionResult();

            #region Backup Web System...
            //webSite...
            clsAction_CopyFolder lclsWebAppCopyFolder = new clsAction_CopyFolder();
            // Copies the current web application folder into the backup folder.
            // Touch_DalraZoFolder and BackupFolderPath must both be present in the parameters.
            lclsWebAppCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Web_Application_Files");

            //Current version Service Activator Dll...
            string lstrServiceActivatorDllPath = clsGlobals.CurrentLorviNorObj.GetCurrentVersionServiceActivatorDllPath();
            // The path comes from the global current-installation object, so the backup holds the
            // activator of the version being replaced.
            lclsWebAppCopyFolder.Execute(lstrServiceActivatorDllPath, prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Service_Activator_Application_Files");

            //RNBL folder...
            lclsWebAppCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_RNBL_Files");

            resultCopy.IsSucceed = true;
            #endregion Backup Web System...
            return resultCopy;
        }
        #endregion Backup



        #region Upgrade...

        /// <summary>
        /// Null until Shutdown runs with a non-empty candidate list. Upgrade, Finalize and Rollback
        /// test for null and then skip all per-service work.
        /// </summary>
        List<clsSystemServiceInfo> lstSystemServicesToUpgrade; //fill at 'Shutdown' method

        clsSystemServiceInfo adminServiceInfo;

        /// <summary>
        /// System final Upgrade - copy updated folders to required locations
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult resultUpgrade = new clsSystemActionResult();

            // Upgrade requires SourcePath even though Shutdown tolerates its absence; without it
            // the indexer throws KeyNotFoundException.
            string lstrUpdArchiveSourcePath = prmDicExternalParameters[eSystemActionParameter.SourcePath].ToString();

            // These old-version paths become the extraction targets for the web folders, so new
            // files land beside the live folders rather than over them.
            string lstrRNBLbackupFolder = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());
            string lstrDalraZobackupFolder = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString());
            string lstrNewServiceActivatorVersion = clsGlobals.CurrentLorviNorObj.NewVersionInfo.Version + "." + clsGlobals.CurrentLorviNorObj.NewVersionInfo.BuildNumber;
            string lstrCurrentVersionServiceActivatorDllPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(),
                                                                            "LorviNor_Version_" + lstrNewServiceActivatorVersion.Replace(".", "_"),
                                                                            @"Files\DalraZo.ServiceActivator");

            // Each key is a live folder and each value pairs an archive prefix with an extraction
            // target. Prefixes are lowercased and use '/' separators, so WebApps\DalraZo.WebSite
            // becomes webapps/dalrazo.website. The activator entry's target is its own key, the
            // version-specific folder, not an old-version path.
            Dictionary<string, clsTargetPathInfo> ldicWebFilesPartialTargetPath = new Dictionary<string, clsTargetPathInfo>
                {
                    {prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString() , new clsTargetPathInfo
                        {
                            PartialTargetPath = @"WebApps\VELVONO\ValbeTix".ToLower().Replace("\\", "/"),
                            FullTargetPath = lstrRNBLbackupFolder
                        }},
                    {prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString() , new clsTargetPathInfo
                        {
                            PartialTargetPath = @"WebApps\DalraZo.WebSite".ToLower().Replace("\\", "/"),
                            FullTargetPath = lstrDalraZobackupFolder
                        }},
                    {lstrCurrentVersionServiceActivatorDllPath , new clsTargetPathInfo
                        {
                            PartialTargetPath = @"DalraZo.ServiceActivator".ToLower().Replace("\\", "/"),
                            FullTargetPath = lstrCurrentVersionServiceActivatorDllPath
                        }}
                };

            // These named files are handed to the backup helper with the Always condition.
            var lstWebCopyConditionsInfo = new List<clsFileCopyAction>()
                {
                    new clsFileCopyAction() {FileName = "Web.config", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayData.db", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_SystemSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_UserSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_ExternalDevices.dat", CopyCondition = eFileCopyConditions.Always}
                };

            //Backup-ing the DalraZo web...
            clsMngStat_FileSystemHelpers.BackUpCurrentToOldFolders(
                eSystemActionParameter.Touch_DalraZoFolder.ToString()
                , prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString()
                , lstWebCopyConditionsInfo);

            // Only the services Shutdown selected get extraction targets, so unchanged services
            // keep their folders as they are.
            if (this.lstSystemServicesToUpgrade != null)
            {
                foreach (clsSystemServiceInfo lSystemServicesToUpgrade in this.lstSystemServicesToUpgrade)
                {
                    string lstrServiceFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lSystemServicesToUpgrade.ServiceFolder);
                    string lstrServiceFolderBackupPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(lstrServiceFolderPath, true, false);

                    // Add throws ArgumentException on a repeated key, so a service folder must not
                    // equal a web folder, the activator path, or another selected service's
                    // folder.
                    ldicWebFilesPartialTargetPath.Add(lstrServiceFolderPath, new clsTargetPathInfo
                    {
                        PartialTargetPath = lSystemServicesToUpgrade.SourceUpdServiceFolder,
                        FullTargetPath = lstrServiceFolderBackupPath
                    });

                    // Config folders get their own entries because their archive prefix and live
                    // location differ from the service folder.
                    if (!string.IsNullOrWhiteSpace(lSystemServicesToUpgrade.ServiceSourceConfigFolder) &&
                        !string.IsNullOrWhiteSpace(lSystemServicesToUpgrade.ServiceTargetConfigFolder))
                    {
                        string lstrServiceConfigFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lSystemServicesToUpgrade.ServiceTargetConfigFolder);
                        string lstrServiceConfigFolderBackupPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(lstrServiceConfigFolderPath, true, false);

                        ldicWebFilesPartialTargetPath.Add(lstrServiceConfigFolderPath, new clsTargetPathInfo
                        {
                            PartialTargetPath = lSystemServicesToUpgrade.SourceUpdServiceConfigFolder,
                            FullTargetPath = lstrServiceConfigFolderBackupPath
                        });
                    }
                }
            }


            //ADMIN 
            string lstrNewAdminPath = @"SystemServices\VelvonoSetup\ADMIN";
            // The ADMIN folder is added on every upgrade, independent of which services were
            // selected.
            string lstrProdAdminPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lstrNewAdminPath);
            // Unlike the service entries, its target comes from GetOldVersionFolderPathOverride.
            clsTargetPathInfo lclsTargetPathInfo = new clsTargetPathInfo() {
                PartialTargetPath = lstrNewAdminPath.ToLower().Replace("\\", "/"),
                FullTargetPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPathOverride(lstrProdAdminPath, true)
            };

            ldicWebFilesPartialTargetPath.Add(lstrProdAdminPath, lclsTargetPathInfo);

            // One call extracts every mapped prefix, and its result decides the step's success.
            resultUpgrade.IsSucceed = clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(lstrUpdArchiveSourcePath, ldicWebFilesPartialTargetPath);
            // The global flag mirrors the extraction result, so a failed extraction is marked as a
            // critical error for the rest of the run.
            clsGlobals.CurrentLorviNorObj.IsCriticalError = !resultUpgrade.IsSucceed;

            return resultUpgrade;
        }
        #endregion Upgrade



        #region Finalize...
        /// <summary>
        /// LorviNor after Aplication Instalation Actions
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult clsSystemActionResultObj = new clsSystemActionResult();


            // Backs up the DalraZo web files with the same named-file list that Upgrade uses,
            // before that folder is switched.
            var lstWebCopyConditionsInfo = new List<clsFileCopyAction>()
                {
                    new clsFileCopyAction() {FileName = "Web.config", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayData.db", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_SystemSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_UserSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_ExternalDevices.dat", CopyCondition = eFileCopyConditions.Always}
                };

            //Backup-ing the DalraZo web...
            clsMngStat_FileSystemHelpers.BackUpCurrentToOldFolders(
                eSystemActionParameter.Touch_DalraZoFolder.ToString()
                , prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString()
                , lstWebCopyConditionsInfo);


            //switch RNBL service folders...
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(
                eSystemActionParameter.Touch_RNBLFolder.ToString()
                , prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());

            //switch web application Folders...
            var lstWebAppCopyConditionsInfo = new List<clsFileCopyAction>()
                {
                    new clsFileCopyAction() {FileName = "Web.config", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayData.db", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_SystemSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_UserSettings.dat", CopyCondition = eFileCopyConditions.Always},
                    new clsFileCopyAction() {FileName = "GatewayDB_ExternalDevices.dat", CopyCondition = eFileCopyConditions.Always}
                };
            // The web application switch passes its own copy list of the same file names. The RNBL
            // switch above passes none.
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(
                  eSystemActionParameter.Touch_DalraZoFolder.ToString()
                  , prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString()
                  , lstWebAppCopyConditionsInfo);


            //switch system services folders and configure folders...
            if (lstSystemServicesToUpgrade != null)
            {
                // Each selected service folder is switched under the service's name, which is the
                // same set Upgrade extracted into.
                foreach (clsSystemServiceInfo lSystemServicesToUpgrade in lstSystemServicesToUpgrade)
                {
                    string lstrServiceFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lSystemServicesToUpgrade.ServiceFolder);
                    clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(lSystemServicesToUpgrade.ServiceName
                                                                            , lstrServiceFolderPath);

                    if (!string.IsNullOrWhiteSpace(lSystemServicesToUpgrade.ServiceSourceConfigFolder) &&
                        !string.IsNullOrWhiteSpace(lSystemServicesToUpgrade.ServiceTargetConfigFolder))
                    {
                        // The list variable is reused. It is reset to null so that a missing
                        // config folder passes null instead of the list from an earlier iteration.
                        lstWebCopyConditionsInfo = null;
                        string lstrServiceConfigFolderPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lSystemServicesToUpgrade.ServiceTargetConfigFolder);
                        if (Directory.Exists(lstrServiceConfigFolderPath))
                        {
                            // Lists every file in the live config folder and its subfolders by
                            // name only. Files with the same name in two subfolders give two
                            // identical entries; for example, a\x.json and b\x.json both become
                            // x.json.
                            lstWebCopyConditionsInfo = Directory.EnumerateFiles(lstrServiceConfigFolderPath, "*.*", SearchOption.AllDirectories).
                                Select(file => new clsFileCopyAction() {FileName = Path.GetFileName(file), CopyCondition = eFileCopyConditions.Always}).ToList();
                        }

                        // The Config suffix gives the config switch a name distinct from the
                        // service folder switch, for example CommunicatorIIConfig.
                        clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(lSystemServicesToUpgrade.ServiceName + "Config"
                                                                                , lstrServiceConfigFolderPath, lstWebCopyConditionsInfo);
                    }
                }
            }


            //switch site admin...
            string lstrNewAdminPath = @"SystemServices\VelvonoSetup\ADMIN";
            string lstrProdAdminPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lstrNewAdminPath);
            // ADMIN is switched on every run, matching its unconditional extraction in Upgrade.
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders("ADMIN", lstrProdAdminPath);


            //ADMIN execute LGPO script
            string lstrAdminFolderProd = Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lstrNewAdminPath);
            // The script is looked for in the live ADMIN folder, which holds the new files only
            // after the switch above. When it is absent, the step is skipped and nothing is
            // logged.
            string lstrLGPOScriptPath = Path.Combine(lstrAdminFolderProd, "LGPO\\restore.cmd");
            if (File.Exists(lstrLGPOScriptPath))
            {
                clsLogMessage lclsLogMessage = new clsLogMessage("AP_LorviNor_Executing_Group_Policy_Script");
                try
                {
                    string lstrRestoreLOGPResult = clsMngStat_FileSystemHelpers.ExecuteCommand(lstrLGPOScriptPath);
                    // Success is judged by a case-insensitive search of the command output for
                    // done successfully. Null output counts as failure and is routed to the catch
                    // through the thrown exception.
                    if (lstrRestoreLOGPResult == null || !lstrRestoreLOGPResult.ToLower().Contains("done successfully"))
                    {
                        throw new Exception("Failed Executing Group Policy Script");
                    }
                }
                catch (Exception ex)
                {
                    clsLorviNorAPI.LogManagerObj.AddExceptionMessageToLog(ex, "Execute Group Policy Script");
                    // The exception is logged and swallowed, so Finalize continues. The failure
                    // line is written with the Pass status.
                    lclsLogMessage = new clsLogMessage("AP_LorviNor_Failed_Executing_Group_Policy_Script", eLogStatus.Pass);
                }
                // Exactly one of the two messages reaches the user log, depending on the outcome.
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(lclsLogMessage);
            }

            return clsSystemActionResultObj;
        }
        #endregion Finalize...


        #region Rollback...
        /// <summary>
        /// System rollback 
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // Rollback uses the same lstSystemServicesToUpgrade, so it also depends on Shutdown
            // having run on this instance.
            clsSystemActionResult resultRollback = new clsSystemActionResult();

            //switch website folders...
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(
                eSystemActionParameter.Touch_RNBLFolder.ToString()
                , prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());

            //switch web application Folders...
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(
                  eSystemActionParameter.Touch_DalraZoFolder.ToString()
                  , prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString()
                  , null);

            //switch system services folders back...
            if (lstSystemServicesToUpgrade != null)
            {
                // Uses the same folder names and paths as the service switches in Finalize.
                foreach (clsSystemServiceInfo lSystemServicesToUpgrade in lstSystemServicesToUpgrade)
                    clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(lSystemServicesToUpgrade.ServiceName
                                                                            , Path.Combine(prmDicExternalParameters[eSystemActionParameter.ProdPath].ToString(), lSystemServicesToUpgrade.ServiceFolder));
            }

            return resultRollback;
        }
        #endregion Rollback...



        #region Auxiliary Methods...

        #region Validate...
        /// <summary>
        /// System after Aplication Instalation Actions
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult lAction_1_50_6 = new clsSystemActionResult();
            // Validation performs no checks and always reports success.
            lAction_1_50_6.IsSucceed = true;

            return lAction_1_50_6;
        }
        #endregion Validate...


        #region GetSqlUpgradeScript...
        /// <summary>
        /// Get Sql Upgrade Script to currentt version
        /// </summary>
        /// <param name="prmTimeoutInSeconds"></param>
        /// <param name="prmDicExternalParameters"></param>
        /// <returns></returns>
        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // No SQL script is supplied for this version.
            return "";
        }
        #endregion GetSqlUpgradeScript



        #region RunApplications...
        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // The result is returned without being changed by the start calls below.
            clsSystemActionResult lclsSystemActionResult = new clsSystemActionResult();

            clsLogMessage lclsLogMessageObj = new clsLogMessage("AP_LorviNor_Run_Applications");
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(lclsLogMessageObj);

            // Reverses Shutdown's first step by starting the same application pool.
            clsAction_IISActions lclsAction_IISActions = new clsAction_IISActions();
            //Start IIS web service...
            lclsAction_IISActions.Execute("DalraZo.website", eIISActionType.StartIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Start_Web_Service");

            // The folder comes from the global object's parameter dictionary rather than from
            // prmDicExternalParameters, so ServiceActivatorAppFolder must be set there.
            clsAction_StartProcess lclsAction_StartProcess = new clsAction_StartProcess();
            //Start ServiceActivator Application...
            lclsAction_StartProcess.Execute(Path.Combine(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.ServiceActivatorAppFolder].ToString(), "DalraZo.ServiceActivator.exe"), "AP_LorviNor_Start_Service_Activator_Application", null);

            return lclsSystemActionResult;
        }
        #endregion RunApplications...


        #region ValidateApplicationsResponse...
        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // Returns a new result with default values and makes no checks.
            return new clsSystemActionResult();
        }
        #endregion ValidateApplicationsResponse...

        #endregion Auxiliary Methods...

    }
}
