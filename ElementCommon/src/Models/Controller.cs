using Element.Common.Models.Enums;
using System;
using System.Collections.Generic;
using Base.DataStructures;

namespace Element.Common.Models
{
    /// <summary>
    /// the main base of the controller
    /// </summary>
    public class Controller
    {
        #region Properties

        /// <remarks>
        /// Cache per {controller} -> {house,room} -> {commandID}
        /// </remarks>
        public Dictionary<int, Dictionary<int, Cache>> Cache { get; set; } = new Dictionary<int, Dictionary<int, Cache>>();

        public int Id { get { return this.DeviceAddress; } }

        public ControllerStatus ControllerStatus { get; set; }

        public ControllerLayout ControllerLayout { get; set; }

        public int RoomNumber { get; set; }

        /// <summary>The room (frame) whose tables are in use.</summary>
        public int Access { get; set; }

        /// <summary>Tables kept fresh in the background: "name,isPredefined" and the room.</summary>
        public List<Tuple<string, int>> HotTables { get; } = new List<Tuple<string, int>>();

        public DataSet LoginPreferences { get; set; }

        /// <summary>The dashboard the controller was last seen with.</summary>
        public DataSet Identifier { get; set; }

        public int DeviceModelType { get; set; }

        public int DeviceModelSubTypeVersion { get; set; }

        public int DeviceAddress { get; set; }

        public DeviceStatus DeviceStatus { get; set; }

        public int DeviceSerialNumber { get; set; }

        public int NumberOfRooms { get; set; }

        public bool IsConnected { get; set; }

        public bool IsConnectionAware { get; set; }

        public int ControllerMemoryVersion { get; set; }

        public int ControllerVersionMajor { get; set; }

        public int ControllerVersionMinor { get; set; }

        public int ControllerVersionRevision { get; set; }

        public string ControllerMDTVersion { get; set; }

        public string ControllerMemoryVersionStr
        {
            get
            {
                // if memory version is lower then 10 we need to add 0 to the begining
                return ControllerMemoryVersion < 10 ? $"0{ControllerMemoryVersion}" : ControllerMemoryVersion.ToString();
            }
        }

        public string ControllerVersionMajorStr
        {
            get
            {
                return ControllerVersionMajor.ToString();
            }
        }

        public string ControllerVersionMinorStr
        {
            get
            {
                // if Minor version is lower then 10 we need to add 0 to the begining
                return ControllerVersionMinor < 10 ? $"0{ControllerVersionMinor}" : ControllerVersionMinor.ToString();
            }
        }

        public string ControllerVersionRevisionStr
        {
            get
            {
                // if Revision version is lower then 10 we need to add 0 to the begining
                return ControllerVersionRevision < 10 ? $"0{ControllerVersionRevision}" : ControllerVersionRevision.ToString();
            }
        }

        public int ComVersion { get; set; }

        public string ControllerVersion
        {
            get
            {
                return ControllerVersionMajorStr + "." + ControllerVersionMinorStr + "." + ControllerMemoryVersionStr;
            }
        }

        #endregion
    }
}
