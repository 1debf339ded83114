using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace DalraZo.Contract
{
    /// <summary>
    /// Contains details about scanning result
    /// </summary>
    public class clsHouseScanResults
    {
        public clsHouseScanResults(int prmHouseNumber)
        {
            HouseNumber = prmHouseNumber;
            DicHouseScan = new ConcurrentDictionary<int, clsHouseScanType>();
        }
        /// <summary>
        /// Scanned house number
        /// </summary>
        public int HouseNumber { get; set; }

        /// <summary>
        /// Scanned room number
        /// </summary>
        public int RoomNumber { get; set; }

        /// <summary>
        /// The house and room key (HouseNumber_RoomNumber)
        /// </summary>
        public string HouseRoomKey { get; set; }

        /// <summary>
        /// Dictionary with scanning results
        /// </summary>
        public ConcurrentDictionary<int, clsHouseScanType> DicHouseScan { get; set; }

        public string Description { get; set; }


        public string Type { get; set; }
    }
}
