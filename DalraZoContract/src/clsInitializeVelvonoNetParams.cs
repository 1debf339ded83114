/*
 * Parameter bag: user language, maximum houses to scan, and house numbers to rescan.
 */
using System.Collections.Generic;

namespace DalraZo.Contract
{
    public class clsInitializeVelvonoNetParams
    {
        public string UserLanguage { get; set; }

        public int MaxHousesToScan { get; set; }

        public List<int> ListOfHousesToRescan { get; set; }
    }
}
