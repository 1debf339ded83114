using System.Collections.Generic;
using DalnoMex;

namespace Velvono.Interfaces.Models
{
    /// <summary>
    /// One house of the site map that an engine reports: its number, controller type, rooms and connection.
    /// </summary>
    public class clsSiteMapItem
    {
        public int HouseNumber { get; set; }
        public ControllerType HouseType { get; set; }
        public List<int> RoomNumbers { get; set; }
        public eConnectionStatus ConnectionStatus { get; set; }
    }
}
