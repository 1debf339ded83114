/*
 * Converts a room's status into clsRoomStatus. Each alert goes through AlarmInterfaceConverter,
 * and the device connection state is mapped onto the interface connection enum.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class RoomStatusInterfaceConverter : BaseConverter<RoomStatus, clsRoomStatus>{

        public override clsRoomStatus Convert(RoomStatus entityFrom) {
            if(entityFrom == null)
                return new clsRoomStatus();

            List<clsAlarm> alarms = new List<clsAlarm>();
            entityFrom.Alerts.ForEach(a => {
                alarms.Add(new AlarmInterfaceConverter().Convert(a));
            });

            // Offline maps to Offline and Weak maps to Disconnected. Any other DeviceStatus keeps
            // the Connected default.
            var connectionState = eConnectionStatus.Connected;
            if (entityFrom.ConnectionStatus == DeviceStatus.Offline)
                connectionState = eConnectionStatus.Offline;
            if (entityFrom.ConnectionStatus == DeviceStatus.Weak)
                connectionState = eConnectionStatus.Disconnected;

            // RoomStatusString fills the RoomStatus property, and SirenStatus is cast by numeric
            // value.
            return new clsRoomStatus() {
                ConnectionStatus = connectionState,
                Alerts = alarms,
                AvgTemperature = entityFrom.AvgTemperature,
                GrowthDay = entityFrom.GrowthDay,
                RoomNumber = entityFrom.RoomNumber,
                RoomStatus = entityFrom.RoomStatusString,
                SirenStatus = (eSirenStatus)entityFrom.SirenStatus
            };
        }
    }
}
