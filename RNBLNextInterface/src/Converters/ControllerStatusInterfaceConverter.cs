/*
 * Builds a clsControllerStatus from a controller's live status. Each room goes through
 * RoomStatusInterfaceConverter and each user through UserInterfaceConverter, and the house mode is
 * translated by hand. The controller timestamp is copied inline here rather than through
 * StructDtConverter, so changes to date handling must be made in both places.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class ControllerStatusInterfaceConverter : BaseConverter<ControllerStatus, clsControllerStatus>{

        public override clsControllerStatus Convert(ControllerStatus entityFrom) {
            if(entityFrom == null)
                return new clsControllerStatus();

            // Rooms keep their source order, because ForEach appends one converted clsRoomStatus
            // per room.
            List<clsRoomStatus> rooms = new List<clsRoomStatus>();
            entityFrom.Rooms.ForEach(r => {
                rooms.Add(new RoomStatusInterfaceConverter().Convert(r));
            });

            List<clsUser> users = new List<clsUser>();
            entityFrom.Users.ForEach(u => {
                users.Add(new UserInterfaceConverter().Convert(u));
            });

            // The value starts as Automatic, so Debug becomes Debugging and every other HouseMode,
            // Automatic included, ends up Automatic.
            eHouseMode houseMode = eHouseMode.Automatic;

            if (entityFrom.HouseMode == HouseMode.Automatic)
                houseMode = eHouseMode.Automatic;
            else if (entityFrom.HouseMode == HouseMode.Debug)
                houseMode = eHouseMode.Debugging;

            // SirenStatus is cast between the two siren enums by numeric value, so their member
            // numbers must match.
            return new clsControllerStatus() {
                SirenStatus = (eSirenStatus)entityFrom.SirenStatus,
                Rooms = rooms,
                GrowthDay = entityFrom.GrowthDay,
                ControllerDT = new structDT() {
                    Day = entityFrom.ControllerDT.Day,
                    Hour = entityFrom.ControllerDT.Hour,
                    Minute = entityFrom.ControllerDT.Minute,
                    Month = entityFrom.ControllerDT.Month,
                    Year = entityFrom.ControllerDT.Year
                },
                HouseMode = houseMode,
                IsLocked = entityFrom.IsLocked,
                Users = users
            };
        }
    }
}
