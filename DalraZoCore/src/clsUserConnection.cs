using System.Collections.Generic;
using DalraZo.Contract;

namespace DalraZo.Core
{
    // Represent a user connected to the Gateway
    public class clsUserConnection
    {
        /// <summary>
        /// This is the Farm connected to the User
        /// </summary>
        public clsFarmUser FarmUser { get; set; }

        /// <summary>
        /// Connection ID recieved from the service follower
        /// </summary>
        public string SignalrConnectionId { get; set; }

        /// <summary>
        /// Connected House Number
        /// </summary>
        public int ConnectedHouseNumber { get; set; }

        /// <summary>
        /// Connected Room Number
        /// </summary>
        public int ConnectedRoomNumber { get; set; }

        /// <summary>
        /// Dynamic Cache per each of the 5 item type that can be required
        /// With some extra action like sorting and sending only difference between calls 
        /// </summary>
        public Dictionary<int, clsCommandDataCache> DicCommandsDataCache { get; set; }

        public clsUserConnection()
        {

        }
    }
}
