/*
 * Plain data holder for one device: model type, sub-type version, address, connection status,
 * serial number and room count.
 */
namespace DalnoMex
{
    public class cXMLController
    {
        public int DeviceModelType { get; set; }

        public int DeviceModelSubTypeVersion { get; set; }

        public int DeviceAddress { get; set; }

        public ControllerConnectionStatus DeviceStatus { get; set; }

        public int DeviceSerialNumber { get; set; }

        public int NumberOfRooms { get; set; }
    }
}
