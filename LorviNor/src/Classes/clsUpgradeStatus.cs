/*
 * Tracks the progress of one upgrade between two versions: current status, accumulated log lines,
 * error and rollback flags, and renamed-folder data.
 */
using LorviNor.Enums;
using System;
using System.Collections.Generic;

namespace LorviNor.Classes
{
    public class clsUpgradeStatus
    {
        public string FromVersion { get; set; }
        public string ToVersion { get; set; }
        public DateTime CreateDT { get; set; }
        public eUpgradeStatus CurrentStatus { get; set; }
        public List<clsLogLine> LstLogLines { get; set; }

        public bool IsCriticalError { get; set; }
        public bool IsAllFoldersRenamed { get; set; }
        public bool IsOnDemandRollback { get; set; }

        public Dictionary<string, Dictionary<string, string>> DicRenamedFolders { get; set; }

        /// <summary>
        /// Stamps creation with local time and creates empty collections, so callers can add
        /// entries without null checks.
        /// </summary>
        public clsUpgradeStatus()
        {
            CreateDT = DateTime.Now;
            LstLogLines = new List<clsLogLine>();
            DicRenamedFolders = new Dictionary<string, Dictionary<string, string>>();
        }
    }
}
