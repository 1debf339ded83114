/*
 * Describes a house: its number, type, connection state and rooms.
 */
using Element.Common.Models.Enums;
using System.Collections.Generic;

namespace Element.Common.Models
{
    /// <summary>
    /// house status
    /// </summary>
	public class HouseStatus
	{
        #region Properties

        public int HouseNumber { get; set; }

        public HouseType HouseType { get; set; }

        public ConnectionStatus ConnectionStatus { get; set; }

        public List<RoomStatus> Rooms { get; set; }

        public bool HaveRooms
        {
            // Rooms starts as an empty list but can be set to null. In that case the lifted
            // comparison Count > 0 on null gives false, so HaveRooms returns false instead of
            // throwing.
            get { return this.Rooms?.Count > 0; }
        }

        #endregion

        #region Ctor

        public HouseStatus()
        {
            this.Rooms = new List<RoomStatus>();
        }
        #endregion
    }
}
