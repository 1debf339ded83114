using Element.Common.Models.Enums;
using System.Collections.Generic;

namespace Element.Common.Models
{
    /// <summary>
    /// room status
    /// </summary>
	public class RoomStatus
	{
        #region Properties

		public int RoomNumber { get; set; }

		public string Status { get; set; }

		public DeviceStatus ConnectionStatus { get; set; }

		public SirenStatus SirenStatus { get; set; }

		public string AvgTemperature { get; set; }

		public List<Alarm> Alerts { get; set; }

		public int GrowthDay { get; set; }
		/// <summary>
		/// Actual string that is displayed to the user.
		/// May contain substituted values
		/// </summary>
		public string RoomStatusString { get; set; }

		/// <remarks>
		/// Value of "Loaded" in room status TABLE_BASIC
		/// 0 = the Controller is not ready and needs to be polled again.
		/// 1 = (first time after power up) the controller returned ready after the first poll
		/// </remarks>
		public int IsFirstTimeLoad { get; set; } = 0;

		#endregion
	}
}
