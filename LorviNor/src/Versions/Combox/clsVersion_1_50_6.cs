/*
 * Drives one upgrade of the web components for version 1.50.6 through the ISystemVersion stage
 * methods. The stages work on the same three folders, named by the Touch_DalraZoFolder and
 * Touch_RNBLFolder parameters plus the service activator folder. Shutdown stops the IIS pool, and
 * Backup copies the folders into BackupFolderPath. Upgrade unpacks the archive at SourcePath into
 * the "old" twin folders, then Finalize switches those twins with the live ones. Rollback repeats
 * the same switch. The class keeps no state of its own; it reads the parameter dictionary and
 * clsGlobals.CurrentLorviNorObj, and it writes that object's IsCriticalError flag.
 */
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;
using System;
using System.Collections.Generic;

namespace LorviNor.Versions.Combox
{
    class clsVersion_1_50_6 : ISystemVersion
    {
        public clsVersion_1_50_6()
        {
        }

        public string Version
        {
            get { return "1.50.6"; }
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
            // Each read builds a new list, so changes a caller makes to the returned list are not
            // kept.
            get { return new List<eSystems>() { eSystems.WebApp }; }
        }

        public DateTime ReleaseDT
        {
            get { return new DateTime(2017, 1, 9); }
        }

        /// <summary>
        /// Nothing in this class assigns this list, so it stays null unless a caller sets it.
        /// </summary>
        public List<clsSystemServiceInfo> LstSystemService { get; set; }

        /// <summary>
        /// Stops the DalraZo.website application pool and nothing else. The timeout and the
        /// parameter dictionary are not read. Execute's return value is not checked, so IsSucceed
        /// ends up true whatever happened to the pool.
        /// </summary>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            //Stop the web site application pool
            clsAction_IISActions actIISActions = new clsAction_IISActions();
            actIISActions.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Stop_Web_Service");


            res.IsSucceed = true;
            return res;
        }

        /// <summary>
        /// All three copies go into the same BackupFolderPath. Touch_DalraZoFolder,
        /// Touch_RNBLFolder and BackupFolderPath must all be in the dictionary, or the indexer
        /// throws KeyNotFoundException before anything is copied.
        /// </summary>
        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            //Backup the dalrazo files
            var actCopyFolder = new clsAction_CopyFolder();
            actCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Web_Application_Files");

            // The activator's source folder comes from the global object, not from the parameter
            // dictionary.
            string sourceActivatorPath = clsGlobals.CurrentLorviNorObj.GetCurrentVersionServiceActivatorDllPath();
            //Backup the service activator files
            actCopyFolder.Execute(sourceActivatorPath, prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_Service_Activator_Application_Files");

            //Backup RNBL Manager files (the old reboot implementation and IGW heartbeat)
            actCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(), "AP_LorviNor_Backup_RNBL_Files");



            res.IsSucceed = true;
            return res;
        }

        /// <summary>
        /// Builds a map from each live folder to its archive subpath and extraction target, then
        /// extracts the archive at SourcePath in one call. SourcePath, OldCurrentVersionPath,
        /// Touch_RNBLFolder and Touch_DalraZoFolder must be present.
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
            latestServiceActivatorBackupFolderPath = System.IO.Path.Combine(prmDicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(), @"LorviNor_Version_" + newVersion.Replace(".", "_")) + @"\Files\DalraZo.ServiceActivator";

            // Both web components get a target from GetOldVersionFolderPath, so extraction fills
            // that folder instead of the live one.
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


            // The collection initializer adds entries with Add, so if two keys are the same path
            // it throws ArgumentException before this call runs. PartialTargetPath values are
            // lowercased with "/" separators, so "WebApps\DalraZo.WebSite" becomes
            // "webapps/dalrazo.website". The activator entry uses one path for both its key and
            // its target.
            res.IsSucceed = clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(sourcePath, destPaths);
            // Records the outcome on the global object, so a failed extraction is marked critical
            // there as well as in the returned result.
            clsGlobals.CurrentLorviNorObj.IsCriticalError = !(res.IsSucceed);

            return res;
        }

        /// <summary>
        /// The first argument is the enum member's name, for example "Touch_RNBLFolder", and the
        /// second is the live folder from the dictionary.
        /// </summary>
        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());

            // Passed with the DalraZo switch only. Web.config is copied under IfNewer and
            // GatewayData.db under Always; the RNBL switch gets no file list.
            List<clsFileCopyAction> lstFileActions = new List<clsFileCopyAction>()
            {
                new clsFileCopyAction() { FileName = "Web.config", CopyCondition = eFileCopyConditions.IfNewer},
                new clsFileCopyAction() { FileName = "GatewayData.db", CopyCondition = eFileCopyConditions.Always}
            };

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), lstFileActions);

            return res;
        }

        /// <summary>
        /// Makes the same two switch calls as Finalize, in the same order, without the file-copy
        /// list.
        /// </summary>
        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString());
            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString());

            return res;
        }

        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult res = new clsSystemActionResult();

            res.IsSucceed = true;

            return res;
        }

        /// <summary>
        /// An empty string: this version supplies no SQL script.
        /// </summary>
        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return "";
        }

        /// <summary>
        /// Logs the run message, starts the DalraZo.website pool, and then launches the service
        /// activator executable.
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
            // The folder is read from the global object's DicExternalParameters, not from
            // prmDicExternalParameters.
            actStartProcess.Execute(System.IO.Path.Combine(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.ServiceActivatorAppFolder].ToString(), @"DalraZo.ServiceActivator.exe"), "AP_LorviNor_Start_Service_Activator_Application");



            return res;
        }

        /// <summary>
        /// Returns a fresh result without performing any check.
        /// </summary>
        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }
    }

}
