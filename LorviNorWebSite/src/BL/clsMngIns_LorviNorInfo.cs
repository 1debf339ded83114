/*
 * Holds upgrade status for display: current version and build, last upgrade, the
 * IsLastLorviNorCrashed flag, and two separate lists of available updates, one of them for online
 * updates.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using LorviNor.Classes;

namespace LorviNor.WebSite.BL
{
    /// <summary>
    /// Get the System Upgrades details available in the system
    /// </summary>
    public class clsMngIns_LorviNorInfo
    {
        public string CurrentVersion { get; set; }
        public string LastUpgrade { get; set; }
        public string CurrVersionBuild { get; set; }
        public bool IsLastLorviNorCrashed { get; set; }
        public List<clsAvailableUpdate> LstAvailableUpdates { get; set; }
        public List<clsAvailableUpdate> LstAvailableOnlineUpdates { get; set; }
    }
}
