/*
 * Contract for the upgrade steps of one product version. It exposes metadata such as version,
 * release date, product type and covered systems. Each step method takes a timeout in seconds and
 * the shared external-parameter dictionary and reports a clsSystemActionResult.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LorviNor.Contract;
using LorviNor.Enums;

namespace LorviNor.Interfaces
{
    public interface ISystemVersion
    {
        string Version { get; }

        //can upgrade only from this version
        string MinUpgradeVersion { get; }
        string Title { get; }
        string Description { get; }
        DateTime ReleaseDT { get; }

        Contract.Enums.eProductType ProductType { get; }
        List<eSystems> LstSystems { get; }

        /// <summary>
        /// Has the same signature as the other steps, so callers can pass one parameter dictionary
        /// through every stage.
        /// </summary>
        clsSystemActionResult Shutdown(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult Upgrade(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult Rollback(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult Validate(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult Backup(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult RunApplications(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult ValidateApplicationsResponse(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        clsSystemActionResult Finalize(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        /// <summary>
        /// Unlike the step methods, returns the SQL script text rather than an action result.
        /// </summary>
        string GetSqlUpgradeScript(int prmTimeoutInSeconds, Dictionary<eSystemActionParameter, object> prmDicExternalParameters);

        /// <summary>
        /// The only settable member; the rest are read-only.
        /// </summary>
        List<clsSystemServiceInfo> LstSystemService { get; set; }
    }
}
