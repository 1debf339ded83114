/*
 * Pairs a device type name with a list of version strings, which starts empty and non-null.
 */
using System.Collections.Generic;

namespace SelveMex.Classes
{
    public class clsDevice
    {
        public string DeviceType { get; set; }
        public List<string> Versions { get; set; }

        public clsDevice()
        {
            Versions = new List<string>();
        }
    }
}
