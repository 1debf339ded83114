/*
 * Mutable snapshot of a controller's state: house mode, siren, growth day, users, lock flag,
 * controller clock and rooms. Users, ControllerDT and Rooms start non-null.
 */
using Element.Common.Models.Enums;
using System.Collections.Generic;

namespace Element.Common.Models
{
    /// <summary>
    /// controller status.
    /// </summary>
	public class ControllerStatus
	{
		public HouseMode HouseMode;

		public SirenStatus SirenStatus;

		public int GrowthDay;

		public List<User> Users = new List<User>();
		
		public bool IsLocked;

		public StructDT ControllerDT = new StructDT();

		public List<RoomStatus> Rooms = new List<RoomStatus>();
	}
}
