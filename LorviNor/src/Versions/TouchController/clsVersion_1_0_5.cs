/*
 * Describes TouchController release 1.0.5, following the same Shutdown, Backup, Upgrade and
 * RunApplications actions as 1.0.1, except that each of those four sets IsSucceed to true at its
 * end. Shutdown stops the web application pool and ends the kiosk browser and wrapper processes,
 * and RunApplications starts the pool and wrapper again. Backup copies the web, wrapper and RNBL
 * folders into BackupFolderPath. Upgrade copies only the web project and wrapper from the
 * extracted package and does not consult IsCriticalError. LstSystems lists only WebApp, and no SQL
 * script is supplied.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Management;
using Microsoft.Web.Administration;
using Newtonsoft.Json;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;

namespace LorviNor.Versions.TouchController
{
    /// <summary>
    /// No access modifier, so the class is internal and only code in the same assembly can name it
    /// directly.
    /// </summary>
    class clsVersion_1_0_5 : ISystemVersion
    {
        #region Constructor

        public clsVersion_1_0_5()
        {
            
        }

        #endregion Constructor

        #region Properties

        // Version Details
        public string Version
        {
            get { return "1.0.5";  }
        }

        public string MinUpgradeVersion
        {
            get { return "1.0.0"; }
        }

        public string Title
        {
            get { return @"Test"; }
        }

        public string Description
        {
            get { return @"Test!!!"; }
        }

        public eProductType ProductType
        {
            get { return eProductType.TouchController; }
        }

        public List<eSystems> LstSystems
        {
            // Only WebApp, unlike the earlier releases, which also list Parser.
            get { return new List<eSystems> {eSystems.WebApp}; }
        }

        public DateTime ReleaseDT
        {
            get { return new DateTime(2017, 1, 9); }         // Year, Month, Day
        }

        public List<clsSystemServiceInfo> LstSystemService { get; set; }

        #endregion Properties

        #region Upgrade Methods Actions

        /// <summary>
        /// Execute the requested action.
        /// </summary>
        /// <param name="prmTimeoutInSeconds">An integer parameter containing the maximum time (in seconds) until an action is considered as failed (due to timeout).</param>
        /// <param name="prmDicExternalParameters">A dictionary parameter containing external parameters that will be used in the upgrade process (provided by the user).</param>
        /// <returns></returns>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            clsSystemActionResult objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters
            
            #region Step 1) Stop IIS

            clsAction_IISActions objIISActions = new clsAction_IISActions();
            // Same pool name and message key as in 1.0.1.
            objIISActions.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Stop_Web_Service");
            
            #endregion Step 1) Stop IIS
            
            #region Step 2) Stop Chrome Browser

            clsAction_KillProcess objKillProcess = new clsAction_KillProcess();
            // Ends the kiosk browser process, giving the kill action the two command-line switches
            // --kiosk and --disable-pinch.
            objKillProcess.Execute("chrome", "AP_LorviNor_Stop_Browser", new string[] { "--kiosk", "--disable-pinch" } );

            #endregion Step 2) Stop Chrome Browser

            #region Step 3) Stop TouchPad Executable

            // The same kill action then ends the wrapper process, with no switches.
            objKillProcess.Execute("TP.WWrap", "AP_LorviNor_Stop_Wrapper_Application", new string[] { });          

            #endregion Step 3) Stop TouchPad Executable

            // Set after the three calls whatever they did, since nothing from them is read back.
            objResult.IsSucceed = true;
            return objResult;
        }

        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            clsSystemActionResult objResult = new clsSystemActionResult();

            clsAction_CopyFolder objCopyFolder = new clsAction_CopyFolder();

            #endregion Step 0) Initialize Parameters
            
            #region Step 1) backup Web Application
            
            // All three copies share the BackupFolderPath target; a missing key throws
            // KeyNotFoundException and a null value throws on ToString.
            objCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                @"AP_LorviNor_Backup_Web_Application_Files");

            objCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                @"AP_LorviNor_Backup_Wrapper_Application_Files");

            objCopyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(), prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                @"AP_LorviNor_Backup_RNBL_Files");

            #endregion Step 1) backup Web Application

            // Set unconditionally once the three copy calls return.
            objResult.IsSucceed = true;

            return objResult;
        }

        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            var objResult = new clsSystemActionResult();

            var dirNewFolderInfo = new DirectoryInfo(prmDicExternalParameters[eSystemActionParameter.NewFolderPath].ToString());
            DirectoryInfo drtFenvavelX = null;
            DirectoryInfo drtUIProject = null;
            DirectoryInfo drtWrapperApp = null;

            // The package folder must hold exactly one subfolder, which must hold exactly one
            // subfolder; Single throws InvalidOperationException otherwise, before anything is
            // copied.
            drtFenvavelX = dirNewFolderInfo.GetDirectories().Single().GetDirectories().Single();

            // Single never yields null, so this block runs whenever the line above did not throw.
            if (drtFenvavelX != null)
            {
                // Requires exactly one match for WebApps\DalraZo.WebSite beneath the package root.
                drtUIProject = drtFenvavelX.GetDirectories(@"WebApps\DalraZo.WebSite").Single();

                // One clsAction_CopyFiles instance serves both copies.
                var objCopyFiles = new clsAction_CopyFiles();

                // Copy Web Project
                objCopyFiles.Execute(drtUIProject.FullName, prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(), "AP_LorviNor_Copy_UI_Files");

                // Copy Wrapper App
                drtWrapperApp = new DirectoryInfo(drtFenvavelX.FullName + @"\WrapperApp\");
                // Runs straight after the web copy with no IsCriticalError check between them; the
                // RNBL copy from 1.0.1 is not part of this upgrade.
                objCopyFiles.Execute(drtWrapperApp.FullName, prmDicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString(), "AP_LorviNor_Wrapper_Application_Files");

                // Set once both copy calls return.
                objResult.IsSucceed = true;
            }

            #endregion Step 0) Initialize Parameters

            return objResult;
        }

        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            // No finalize work; IsSucceed stays false.
            var objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters

            return objResult;
        }

        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            // No rollback work; IsSucceed stays false.
            var objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters

            return objResult;
        }

        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            // Reports success without checking anything.
            var objResult = new clsSystemActionResult { IsSucceed = true };
            
            #endregion Step 0) Initialize Parameters
            
            return objResult;
        }

        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // An empty string stands for no SQL upgrade script.
            return "";
        }

        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult objResult = new clsSystemActionResult();

            clsLogMessage objLogMessage = new clsLogMessage("AP_LorviNor_Run_Applications");          // Add off-screen line to UI
            // The log line reaches the global user log before the pool and wrapper are started.
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(objLogMessage);             // Add off-screen line to UI

            clsAction_IISActions objIISActions = new clsAction_IISActions();
            // Starts the pool that Shutdown stops.
            objIISActions.Execute("DalraZo.website", eIISActionType.StartIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Start_Web_Service");

            clsAction_StartProcess actTouchActiveService = new clsAction_StartProcess();
            // Reads the folder from the global parameters and appends the file name directly, so
            // "...\Wrap\" gives "...\Wrap\TP.WWrap.exe", while a folder without a trailing
            // separator runs the two names together.
            actTouchActiveService.Execute((clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString() + @"TP.WWrap.exe"), "AP_LorviNor_Start_Wrapper_Application");

            // Set after both start calls return, whatever their outcome.
            objResult.IsSucceed = true;
            
            return objResult;
        }

        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // No response check; a new default result with IsSucceed false.
            return new clsSystemActionResult();
        }
        #endregion Upgrade Methods Actions
    }
}
