/*
 * Represents a TouchController release as an ISystemVersion and supplies the steps used to install
 * it. Shutdown stops the DalraZo.website pool. Backup copies three sources to a backup folder.
 * Upgrade extracts an update archive into old-version folders. Finalize and Rollback switch
 * current and old folders. RunApplications starts the pool and the service activator. Paths come
 * from the prmDicExternalParameters dictionary and from clsGlobals.CurrentLorviNorObj, and Upgrade
 * reports failure to that global object.
 */
using System;
using System.Collections.Generic;
using System.IO;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;

namespace LorviNor.Versions.TouchController
{
    /// <summary>
    /// Holds no state of its own apart from LstSystemService.
    /// </summary>
    class clsVersion_1_0_8 : ISystemVersion
    {
        public clsVersion_1_0_8()
        { }

        #region ISystemVersion Members

        /// <summary>
        /// Release identifier. Upgrade does not read it and names its folder from the global
        /// NewVersionInfo instead.
        /// </summary>
        public string Version { get { return "1.0.8"; } }

        public string MinUpgradeVersion { get { return "1.0.0"; } }

        public string Title { get { return "Test"; } }

        public string Description { get { return "Test!!!"; } }

        public eProductType ProductType { get { return eProductType.TouchController; } }

        /// <summary>
        /// Creates a new one-item list on every read, so changes a caller makes to it are not seen
        /// by later reads.
        /// </summary>
        public List<eSystems> LstSystems
        {
            get { return new List<eSystems> { eSystems.WebApp }; }
        }

        public DateTime ReleaseDT
        {
            get { return new DateTime(2018, 7, 2); }
        }

        /// <summary>
        /// This class never assigns it, so it holds null unless a caller sets it.
        /// </summary>
        public List<clsSystemServiceInfo> LstSystemService { get; set; }

        /// <summary>
        /// Stops the application pool through clsAction_IISActions. The AP_ string is forwarded to
        /// the action.
        /// </summary>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();

            clsAction_IISActions oAction_Impl = new clsAction_IISActions();
            oAction_Impl.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool,
                                 "AP_LorviNor_Stop_Web_Service");

            // Reached only if Execute returns normally, after which success is set to true. If
            // Execute throws, the exception propagates from here.
            Result.IsSucceed = true;

            return Result;
        }

        /// <summary>
        /// Copies the web folder, then the activator path taken from the global object, then the
        /// RNBL folder, all into BackupFolderPath. A missing key throws KeyNotFoundException after
        /// any earlier copies have run. IsSucceed is never set here.
        /// </summary>
        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();
            clsAction_CopyFolder oAction_Impl = new clsAction_CopyFolder();
            oAction_Impl.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(),
                          prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                          "AP_LorviNor_Backup_Web_Application_Files");
            string sCurrentVersionServiceActivatorDllPath = clsGlobals.CurrentLorviNorObj.GetCurrentVersionServiceActivatorDllPath();
            oAction_Impl.Execute(sCurrentVersionServiceActivatorDllPath,
                         prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                         "AP_LorviNor_Backup_Service_Activator_Application_Files");
            oAction_Impl.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(),
                prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                "AP_LorviNor_Backup_RNBL_Files");
            return Result;
        }

        /// <summary>
        /// Extracts the archive at SourcePath into three entries, each pairing an archive prefix
        /// with a target folder. The returned boolean becomes IsSucceed, and its negation becomes
        /// the global IsCriticalError.
        /// </summary>
        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();

            string sSourceUpdateZipPath = prmDicExternalParameters[eSystemActionParameter.SourcePath].ToString();
            // GetOldVersionFolderPath is called with two true flags, so extraction targets the
            // old-version folders rather than the live ones.
            string sOldRNBLFolderPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), true, true);
            string sOldWebApplicationFolderPath = clsMngStat_FileSystemHelpers.GetOldVersionFolderPath(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), true, true);
            string sNewVersion = clsGlobals.CurrentLorviNorObj.NewVersionInfo.Version + "." + clsGlobals.CurrentLorviNorObj.NewVersionInfo.BuildNumber;
            // For OldCurrentVersionPath E:\Versions this gives
            // E:\Versions\LorviNor_Version_1_0_8_40\Files\DalraZo.ServiceActivator. The result
            // serves as both the key and the FullTargetPath of the third entry.
            string sServiceActivatorBackUpPath = Path.Combine(prmDicExternalParameters[eSystemActionParameter.OldCurrentVersionPath].ToString(), "LorviNor_Version_" + sNewVersion.Replace(".", "_"), "Files\\DalraZo.ServiceActivator");

            // Prefixes are lowercased with backslashes turned to slashes, so
            // WebApps\VELVONO\ValbeTix becomes webapps/velvono/valbetix. Duplicate keys make Add
            // throw ArgumentException.
            Dictionary<string, clsTargetPathInfo> dicTargetLocalPath = new Dictionary<string, clsTargetPathInfo>
                {
					{prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), new clsTargetPathInfo { PartialTargetPath = @"WebApps\VELVONO\ValbeTix".ToLower().Replace("\\","/"), FullTargetPath = sOldRNBLFolderPath}},
					{prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), new clsTargetPathInfo {PartialTargetPath = "WebApps\\DalraZo.WebSite".ToLower().Replace("\\","/"), FullTargetPath = sOldWebApplicationFolderPath}},
                    { sServiceActivatorBackUpPath, new clsTargetPathInfo { PartialTargetPath = "DalraZo.ServiceActivator".ToLower().Replace("\\","/"), FullTargetPath = sServiceActivatorBackUpPath}}
					};



            Result.IsSucceed = clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(sSourceUpdateZipPath, dicTargetLocalPath);
            // The global flag records failure when extraction fails and is reset to false when it
            // succeeds.
            clsGlobals.CurrentLorviNorObj.IsCriticalError = !Result.IsSucceed;

            return Result;
        }

        /// <summary>
        /// Switches the RNBL folder before the web folder, passing each enum member's name as the
        /// first argument. A copy list holding Web.config with ConditionalCopy goes only with the
        /// web folder.
        /// </summary>
        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), null);

            List<clsFileCopyAction> lstCopyActions = new List<clsFileCopyAction> { new clsFileCopyAction { FileName = "Web.config", CopyCondition = eFileCopyConditions.ConditionalCopy } };

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), lstCopyActions);

            return Result;
        }

        /// <summary>
        /// Makes the same two switch calls as Finalize, in the same order, but sends null as the
        /// copy list both times.
        /// </summary>
        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_RNBLFolder.ToString(),
                prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), null);

            clsMngStat_FileSystemHelpers.SwitchCurrentAndOldFolders(eSystemActionParameter.Touch_DalraZoFolder.ToString(), prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), null);

            return Result;
        }

        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult oResult = new clsSystemActionResult();

            oResult.IsSucceed = true;
            return oResult;
        }

        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return "";
        }

        /// <summary>
        /// Logs a user line, starts the application pool, then starts DalraZo.ServiceActivator.exe
        /// with --start. The exe's folder is looked up in the global DicExternalParameters rather
        /// than in the argument.
        /// </summary>
        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult Result = new clsSystemActionResult();

            clsLogMessage oLog = new clsLogMessage("AP_LorviNor_Run_Applications");
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(oLog);

            clsAction_IISActions StartIISOAction_Impl = new clsAction_IISActions();
            StartIISOAction_Impl.Execute("DalraZo.website", eIISActionType.StartIIS, eIISResourceType.ApplicationPool,
                                 "AP_LorviNor_Start_Web_Service");

            clsAction_StartProcess oAction_Impl = new clsAction_StartProcess();
            oAction_Impl.Execute(Path.Combine(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.ServiceActivatorAppFolder].ToString(), "DalraZo.ServiceActivator.exe"), "AP_LorviNor_Start_Service_Activator_Application", "--start");

            return Result;
        }

        /// <summary>
        /// Returns a new result, and this method sets none of its fields.
        /// </summary>
        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }

        #endregion
    }
}
