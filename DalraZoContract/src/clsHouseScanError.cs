/*
 * Holds one house's scan error: house number, scan type, error time, message value and a version
 * string.
 */
using System;
using DalraZo.Helpers;

namespace DalraZo.Contract
{
    public class clsHouseScanError
    {
       public int HouseNumber { get; set; }

        public Velvono.Interfaces.Models.eScanUpdateType HouseScanType { get; set; }

        public DateTime ErrorDT { get; set; }

        public Velvono.Interfaces.Models.eScanUpdateMessage Description { get; set; }

        public string Version { get; set; }
    }
}
