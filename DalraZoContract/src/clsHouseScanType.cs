/*
 * Records one scan's update result, a description and the errors it produced.
 */
using Velvono.Interfaces.Models;
using System.Collections.Generic;

namespace DalraZo.Contract
{
    public class clsHouseScanType
    {
        public eScanUpdateResult ScanResult { get; set; }
        public string Description { get; set; }
        public List<clsHouseScanError> LstErrors { get; set; }

        /// <summary>
        /// A new instance starts with ScanResult set to TaskRemoval and an empty, non-null error
        /// list, which is what clsGatewayScanResults flattens when it collects errors.
        /// </summary>
        public clsHouseScanType()
        {
            LstErrors = new List<clsHouseScanError>();
            ScanResult = eScanUpdateResult.TaskRemoval;
        }
    }
}
