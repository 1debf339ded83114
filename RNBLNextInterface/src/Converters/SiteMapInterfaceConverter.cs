/*
 * Converts a site map keyed by integer into clsSiteMapItem entries under the same keys. House type
 * is cast into DalnoMex.ControllerType. Device status is folded to two states: Offline stays
 * Offline, and any other status becomes Connected. A null map yields an empty dictionary.
 */
using System.Collections.Generic;
using System.Linq;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class SiteMapInterfaceConverter : BaseConverter<Dictionary<int, SiteMapItem>, Dictionary<int, clsSiteMapItem>>{

        public override Dictionary<int, clsSiteMapItem> Convert(Dictionary<int, SiteMapItem> entityFrom) {
            if(entityFrom == null)
                return new Dictionary<int, clsSiteMapItem>();

            return entityFrom.ToDictionary(
                item => item.Key,
                item => new clsSiteMapItem() {
                    HouseNumber = item.Value.HouseNumber,
                    HouseType = (DalnoMex.ControllerType)item.Value.HouseType,
                    RoomNumbers = item.Value.RoomNumbers,
                    ConnectionStatus = item.Value.deviceStatus == DeviceStatus.Offline ? eConnectionStatus.Offline : eConnectionStatus.Connected
                });
        }
    }
}
