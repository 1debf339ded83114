using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class clsControllerStatus
    {
        public eHouseMode HouseMode;
        public eSirenStatus SirenStatus;
        public structDT ControllerDT;
        public int GrowthDay;
        public bool IsLocked;
        public List<clsUser> Users;
        public List<clsRoomStatus> Rooms;

        /// <summary>
        /// The engine's name for HouseMode; the engine's status converts to this class by name.
        /// </summary>
        public eHouseMode HouseBroodingMode
        {
            get { return HouseMode; }
            set { HouseMode = value; }
        }
    }
}
