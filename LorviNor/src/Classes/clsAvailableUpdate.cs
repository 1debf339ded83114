/*
 * Describes one update package that can be offered or installed. clsMngState_LorviNorManager
 * builds its lookup key from FullVersionNumber and DeviceTypeID. It stamps InstallDT and
 * IsInstalled after a successful critical run and saves whole instances to
 * CriticalUpgradeHistory.json with Json.NET.
 */
using System;
using System.Collections.Generic;

namespace LorviNor.Classes
{
    public class clsAvailableUpdate
    {
        public string Version { get; set; }
        public string MinUpgradeVersion { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }

        public string FullFilePath { get; set; }
        public string FileHash { get; set; }
        public string Drive { get; set; }
        public string UpgradeTypeStr { get; set; }

        public Dictionary<string, string> FirmwareVersions { get; set; }
        public int BuildNumber { get; set; }
        public string FullVersionNumber { get; set; }
        public DateTime ReleaseDT { get; set; }
        public bool IsRollback { get; set; }
        public string ValidationMessage { get; set; }

        public bool IsOnlineUpgrade { get; set; }

        public bool IsCritical { get; set; }
        public bool IsInstalled { get; set; }

        /// <summary>
        /// Nullable, so a record that has not been installed carries no install time.
        /// </summary>
        public DateTime? InstallDT { get; set; }

        public int DeviceTypeID { get; set; }
    }
}
