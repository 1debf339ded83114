/*
 * Records one applied upgrade: its version, build, hash, type text and time, with a flag for
 * critical updates.
 */
using System;

namespace LorviNor.Classes
{
    public class clsUpgradeHistory
    {
        public string Version { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string FileHash { get; set; }

        public string UpgradeTypeStr { get; set; }

        public int BuildNumber { get; set; }
        public string FullVersionNumber { get; set; }
        public DateTime UpgradeDT { get; set; }

        public bool IsCritical { get; set; }
    }
}
