/*
 * Carries one result of scanning a house and room for a controller: the kind of update, its
 * outcome and message, the controller name and type, and an optional status. The parameterless
 * constructor leaves every field at its default. The full constructor copies each argument, with
 * strControllerType defaulting to an empty string and status to null.
 */
namespace Element.Common.Models
{
    using Element.Common.Models.Enums;

    /// <summary>
    /// automatic house scan. used before full login to the crops aution.
    /// </summary>
    public class HouseScan
    {
        #region info

        public int intHouseNumber;

        public int intRoomNumber;

        public ScanUpdateType ScanUpdateType;

        public ScanUpdateResult ScanUpdateResult;

        public ScanUpdateMessage ScanUpdateMessage;

        public string strController;

        public string strControllerType;

        public HouseScanStatus Status;
        #endregion

        #region ctor

        public HouseScan()
        {
        }

        public HouseScan(int intHouseNumber, int intRoomNumber, ScanUpdateType eScanUpdateType, ScanUpdateResult eScanUpdateResult, ScanUpdateMessage eScanUpdateMessage, string strController, string strControllerType = "", HouseScanStatus status = null)
        {
            this.Status = status;
            this.intHouseNumber = intHouseNumber;
            this.intRoomNumber = intRoomNumber;
            this.ScanUpdateType = eScanUpdateType;
            this.ScanUpdateResult = eScanUpdateResult;
            this.ScanUpdateMessage = eScanUpdateMessage;
            this.strController = strController;
            this.strControllerType = strControllerType;
        }
        #endregion

        /// <summary>The scan status of a house from its device status (as the virtual table reports it).</summary>
        public static HouseScanStatus GetStatus(int deviceStatus) => new HouseScanStatus { DeviceStatus = (DeviceStatus)deviceStatus };
    }

    /// <summary>
    /// HouseScan.GetStatus sets only DeviceStatus, so MainStatus keeps the enum's default value in
    /// statuses built there.
    /// </summary>
    public class HouseScanStatus
    {
        public DeviceStatus DeviceStatus;

        public ScanUpdateMessage MainStatus;
    }
}
