/*
 * Describes TouchController release 1.0.3 through the ISystemVersion contract. Apart from its
 * metadata, GetSqlUpgradeScript is the only step that supplies content: it returns the 1_0_3 SQL
 * script text through the global LorviNor object. Upgrade reads the SQL CE connection string
 * parameter and reports success, and Validate reports success. Shutdown, Backup, Finalize,
 * Rollback, RunApplications and ValidateApplicationsResponse return a new result with IsSucceed
 * false. No IIS pool or process is stopped or started in this release.
 */
using System;
using System.Collections.Generic;
using System.Management;
using Microsoft.Web.Administration;
using Newtonsoft.Json;
using LorviNor.Classes;
using LorviNor.Contract;
using LorviNor.Contract.Enums;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;

// ReSharper disable once CheckNamespace
namespace LorviNor.Versions.TouchController
{
    public class clsVersion_1_0_3 : ISystemVersion
    {
        #region Constructor

        /// <summary>
        /// No state is set up, so LstSystemService stays null until assigned.
        /// </summary>
        public clsVersion_1_0_3()
        {
            
        }

        #endregion Constructor

        #region Properties

        // Version Details
        public string Version
        {
            get { return "1.0.3";  }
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

        public DateTime ReleaseDT
        {
            get { return new DateTime(2016, 12, 15); }         // Year, Month, Day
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

            // No shutdown work; IsSucceed stays false.
            clsSystemActionResult objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters
            
            return objResult;
        }

        public clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            // No folders are backed up in this release.
            var objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters
            
            return objResult;
        }

        public clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            var objResult = new clsSystemActionResult();

            // The indexer throws KeyNotFoundException if the global parameters lack
            // ComboxSqlCeConnStr, so Upgrade can fail here even though it copies nothing; a null
            // value becomes an empty string.
            var uiProjectSqlCeConnStr = Convert.ToString(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.ComboxSqlCeConnStr]);

            #endregion Step 0) Initialize Parameters

            // Success is reported as soon as the parameter read above did not throw.
            objResult.IsSucceed = true;
            return objResult;
        }

        public clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

            var objResult = new clsSystemActionResult();

            #endregion Step 0) Initialize Parameters

            return objResult;
        }

        public clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            #region Step 0) Initialize Parameters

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
            // Script text comes from the global object's resource lookup under this 1_0_3-specific
            // dotted name.
            return clsGlobals.CurrentLorviNorObj.GetTextFileStrFromLocalResource("LorviNor.ComboxUpgrades.SqlCeScripts.SqlCeScript_Combox_Version_1_0_3.sql");
        }


        public List<eSystems> LstSystems
        {
            get
            {
                // A new list on every read; WebApp and Parser, as in 1.0.1 and 1.0.2.
                return new List<eSystems>
                {
                    eSystems.WebApp,
                    eSystems.Parser
                };
            }
        }


        public clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // Nothing is started; the result has IsSucceed false.
            return new clsSystemActionResult();
        }

        public clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters)
        {
            // No response check; a new default result.
            return new clsSystemActionResult();
        }
        #endregion Upgrade Methods Actions
    }
}
