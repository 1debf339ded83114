using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class clsHouseStatus
    {
        public int HouseNumber { get; set; }
        public eHouseType HouseType { get; set; }
        public eConnectionStatus ConnectionStatus { get; set; }
        public List<clsRoomStatus> Rooms { get; set; } = new List<clsRoomStatus>();

        public object HaveRooms
        {
            get { return Rooms != null && Rooms.Count > 0; }
        }
    }
}
