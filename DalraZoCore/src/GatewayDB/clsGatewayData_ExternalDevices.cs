/*
 * Stores external device information as string pairs together with the time it was last saved. The
 * dictionary starts empty and LastSaveDT starts at DateTime.MinValue.
 */
using System;
using System.Collections.Generic;

namespace DalraZo.Core.GatewayDB
{
    public class clsGatewayData_ExternalDevices
    {
        public Dictionary<string, string> DicExternalDevicesInfo { get; set; }
        public DateTime LastSaveDT { get; set; }

        public clsGatewayData_ExternalDevices()
        {
            DicExternalDevicesInfo = new Dictionary<string, string>();
        }
    }
}
