/*
 * Maps a house's status to clsHouseStatus. Connection status and house type are cast by numeric
 * value, and each room is converted through RoomStatusInterfaceConverter in source order.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class HouseStatusInterfaceConverter : BaseConverter<HouseStatus, clsHouseStatus>{

        public override clsHouseStatus Convert(HouseStatus entityFrom) {
            if (entityFrom == null)
                return new clsHouseStatus();

            List<clsRoomStatus> rooms = new List<clsRoomStatus>();
            // When Rooms is null, the null-conditional call leaves the list empty, so the result's
            // Rooms is never null.
            entityFrom.Rooms?.ForEach(r => {
                rooms.Add(new RoomStatusInterfaceConverter().Convert(r));
            });

            return new clsHouseStatus() {
                ConnectionStatus = (eConnectionStatus)entityFrom.ConnectionStatus,
                HouseNumber = entityFrom.HouseNumber,
                HouseType = (eHouseType)entityFrom.HouseType,
                Rooms = rooms
            };
        }
    }
}
