/*
 * Shapes the result of an upgrade check: a flag, and a list of offered packages, each tied to a
 * product and device type ID, with its version info, controller version ranges per key, and a
 * download name with hash.
 */
using Newtonsoft.Json;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Security.Policy;

namespace LorviNor.Contract
{
    public class clsAvailableOnlineLorviNor
    {
        public int ProductTypeID { get; set; }
        public int DeviceTypeID { get; set; }
        public clsCurrentSystemVersion CurrentSystemVersion { get; set; }
        public ConcurrentDictionary<string, clsMinMaxControllerVersions> DicMinMaxControllerVersions { get; set; }
        public string DownloadFileName { get; set; }
        public string FileHash { get; set; }
    }

    public class clsAvailableLorviNors
    {
        public bool IsNewVersionAvailable { get; set; }
        public List<clsAvailableOnlineLorviNor> LstAvailableUpgrates { get; set; }
        public clsOnlineLorviNorLogItem OnlineLorviNorLogItem { get; set; }

        public clsAvailableLorviNors()
        {
            // The list starts empty, so callers can add to it without a null check.
            LstAvailableUpgrates = new List<clsAvailableOnlineLorviNor>();
        }
    }
}
