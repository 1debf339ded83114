/*
 * Holds the version details read from a package's VersionInfo.json, which
 * GetValidLorviNorFileVersionInfo prunes and checks before returning.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Security.Policy;

namespace LorviNor.Contract
{
    public class clsCurrentSystemVersion
    {
        public string Version { get; set; }
        public int BuildNumber { get; set; }
        /// <summary>
        /// Joins Version and BuildNumber with a dot: Version "2.3" and BuildNumber 14 give
        /// "2.3.14". A null Version gives ".14".
        /// </summary>
        public String FullVersion { get { return Version + "." + BuildNumber; } }
        public string LorviNorWebAppVersion { get; set; }
        public Dictionary<string, string> FirmwareVersions { get; set; }
        public string MinUpgradeVersion { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public DateTime UpgradeDT { get; set; }
        public DateTime ReleaseDT { get; set; }
        public bool IsCritical { get; set; }
        public int DeviceTypeID { get; set; }
    }
}
