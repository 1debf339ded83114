using System;
using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class clsRoomStatus
    {
        public int RoomNumber { get; set; }
        public eConnectionStatus ConnectionStatus { get; set; }
        public eSirenStatus SirenStatus { get; set; }
        public string AvgTemperature { get; set; }
        public List<clsAlarm> Alerts { get; set; }
        public int GrowthDay { get; set; }
        public DateTime Time { get; set; }
        public eHouseMode HouseMode { get; set; }
        public string RoomStatus { get; set; }
    }
}
