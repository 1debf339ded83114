/*
 * Describes one upgrade step for a product type through ISystemVersion, using the action classes
 * to stop, back up, replace and restart a web application and a wrapper application. Shutdown
 * stops an IIS application pool and kills two processes, Backup copies three folders into one
 * backup folder, Upgrade copies web and wrapper files out of a new package folder, and
 * RunApplications starts the pool and the wrapper again. Folder paths come from the
 * eSystemActionParameter dictionary passed in, except in RunApplications, which reads the global
 * object's dictionary. The class keeps no state between calls and does not enforce any call order
 * itself.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;

namespace LorviNor.Versions.Combox
{
    internal class clsVersion_1_50_5 : ISystemVersion
    {
        #region CTOR

        public clsVersion_1_50_5()
        {
        }

        #endregion

        #region ISystemVersion Members

        public string Version { get { return "1.50.5"; } }

        public string MinUpgradeVersion { get { return "1.0.0"; } }

        public string Title { get { return "Test"; } }

        public string Description { get { return "Test!!!"; } }

        public LorviNor.Contract.Enums.eProductType ProductType { get { return LorviNor.Contract.Enums.eProductType.Combox; } }

        /// <summary>
        /// A new list is built on every read, so changes a caller makes to the returned list are
        /// not kept.
        /// </summary>
        public List<eSystems> LstSystems { get { return new List<eSystems> { eSystems.WebApp }; } }

        /// <summary>
        /// Plain storage with no default; it stays null until a caller assigns it.
        /// </summary>
        public List<clsSystemServiceInfo> LstSystemService { get; set; }

        public DateTime ReleaseDT { get { return new DateTime(2017, 1, 9); } }

        /// <summary>
        /// IsSucceed is set to true whatever the three actions do, because their results are not
        /// read.
        /// </summary>
        public clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            var ret = new clsSystemActionResult();
            clsAction_IISActions iisActions = new clsAction_IISActions();
            iisActions.Execute("DalraZo.website", eIISActionType.StopIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Stop_Web_Service");

            clsAction_KillProcess killProces = new clsAction_KillProcess();
            // The last two strings are passed on together with the process name to the kill
            // action; how they are used is up to that action.
            killProces.Execute("chrome", "AP_LorviNor_Stop_Browser", "--kiosk", "--disable-pinch");
            killProces.Execute("TP.WWrap", "AP_LorviNor_Stop_Wrapper_Application");

            ret.IsSucceed = true;
            return ret;
        }

        /// <summary>
        /// Each lookup indexes the dictionary directly, so a missing key throws
        /// KeyNotFoundException before any later copy runs. All three folders go to the same
        /// BackupFolderPath. IsSucceed is never set here.
        /// </summary>
        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult ret = new clsSystemActionResult();

            clsAction_CopyFolder copyFolder = new clsAction_CopyFolder();
            copyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(),
                               prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                               "AP_LorviNor_Backup_Web_Application_Files");

            copyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString(),
                               prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                               "AP_LorviNor_Backup_Wrapper_Application_Files");

            copyFolder.Execute(prmDicExternalParameters[eSystemActionParameter.Touch_RNBLFolder].ToString(),
                               prmDicExternalParameters[eSystemActionParameter.BackupFolderPath].ToString(),
                               "AP_LorviNor_Backup_RNBL_Files");

            return ret;
        }

        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult ret = new clsSystemActionResult();

            DirectoryInfo dirInfo = new DirectoryInfo(prmDicExternalParameters[eSystemActionParameter.NewFolderPath].ToString());
            DirectoryInfo dirNewFiles = null;
            DirectoryInfo dirNewWebAppFiles = null;
            DirectoryInfo dirNewWrapperAppFiles = null;

            // The new-files root is found two levels down: NewFolderPath must hold exactly one
            // subfolder, and that subfolder must hold exactly one. Single() throws
            // InvalidOperationException on zero or on several matches. For example,
            // NewFolderPath\A\B resolves to B.
            dirNewFiles = dirInfo.GetDirectories().Single().GetDirectories().Single();
            if (dirNewFiles != null)
            {
                // This search must also give exactly one match, or Single() throws before any file
                // is copied.
                dirNewWebAppFiles = dirNewFiles.GetDirectories("WebApps\\DalraZo.WebSite").Single();

                clsAction_CopyFiles copy = new clsAction_CopyFiles();
                copy.Execute(dirNewWebAppFiles.FullName,
                             prmDicExternalParameters[eSystemActionParameter.Touch_DalraZoFolder].ToString(),
                             "AP_LorviNor_Copy_UI_Files");

                // The path is joined with backslashes and ends in a separator. No check is made
                // that the folder exists before the copy.
                dirNewWrapperAppFiles = new DirectoryInfo(dirNewFiles.FullName + "\\WrapperApp\\");

                copy.Execute(dirNewWrapperAppFiles.FullName,
                             prmDicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString(),
                             "AP_LorviNor_Wrapper_Application_Files");

                // Success is set only after both copies have been issued.
                ret.IsSucceed = true;
            }
            return ret;
        }

        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }

        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }

        /// <summary>
        /// Reports success without checking anything.
        /// </summary>
        public clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult ret = new clsSystemActionResult();
            ret.IsSucceed = true;
            return ret;
        }

        public string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return "";
        }

        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            clsSystemActionResult ret = new clsSystemActionResult();

            clsLogMessage logMsg = new clsLogMessage("AP_LorviNor_Run_Applications");
            // The log line is written before either start action runs.
            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);

            clsAction_IISActions iisActions = new clsAction_IISActions();
            iisActions.Execute("DalraZo.website", eIISActionType.StartIIS, eIISResourceType.ApplicationPool, "AP_LorviNor_Start_Web_Service");

            clsAction_StartProcess startProcess = new clsAction_StartProcess();
            // The wrapper folder is read from the global object's dictionary, not from
            // prmDicExternalParameters. The executable name is appended without a separator, so
            // that folder value must already end in one.
            startProcess.Execute(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.Touch_WrapperAppFolder].ToString() + "TP.WWrap.exe",
                                 "AP_LorviNor_Start_Wrapper_Application",
                                 null);
            // IsSucceed is never set, so the result keeps whatever default clsSystemActionResult
            // gives it.
            return ret;
        }

        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            return new clsSystemActionResult();
        }

        #endregion ISystemVersion Members
    }
}
