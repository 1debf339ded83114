/*
 * Collects scan results per house, keyed by string, in a concurrent dictionary. It exposes every
 * house's scan errors as one flattened list, plus a flag recording whether farm houses are being
 * scanned.
 */
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Linq;

namespace DalraZo.Contract
{
    public class clsGatewayScanResults
    {
        public ConcurrentDictionary<string, clsHouseScanResults> DicHouses { get; set; }
        /// <summary>
        /// Rebuilt on every read by flattening three levels: each house in DicHouses, each entry of
        /// that house's DicHouseScan, then that entry's LstErrors. With no houses it returns a new
        /// empty list. Adding to or removing from the returned list never changes the stored
        /// results.
        /// </summary>
        public List<clsHouseScanError> LstHouseScanErrors
        {
            get
            {
                var result = new List<clsHouseScanError>();
                if (DicHouses.Values.Count > 0)
                {
                    result = DicHouses.Values.SelectMany(e => e.DicHouseScan.Values)
                        .SelectMany(e => e.LstErrors).ToList();
                }
                return result;
            }
        }

        public bool IsScanningFarmHouses { get; set; }

        public clsGatewayScanResults()
        {
            // The constructor creates the dictionary so that LstHouseScanErrors can read
            // DicHouses.Values without a null check.
            DicHouses = new ConcurrentDictionary<string, clsHouseScanResults>();
        }
    }
}
