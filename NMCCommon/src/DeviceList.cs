/*
 * A serializable pairing of a GwResult with a list of device statuses.
 */
using System;
using System.Collections.Generic;

namespace NMCCommon
{
    [Serializable()]
    public class DeviceList
    {
        public GwResult Result { get; set; }
        /// <summary>
        /// This is null until it is assigned.
        /// </summary>
        public List<DeviceStatus> Statuses { get; set; }
    }
}
