/*
 * Converts a house scan result into clsHouseScan. It passes the house number, three scan-update
 * codes cast by value into the interface enums, and the controller strings to the constructor by
 * position. A null input yields an empty clsHouseScan.
 */
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class HouseScanInterfaceConverter : BaseConverter<HouseScan, clsHouseScan>{

        public override clsHouseScan Convert(HouseScan entityFrom) {
            if(entityFrom == null)
                return new clsHouseScan();

            return new clsHouseScan(entityFrom.intHouseNumber, (eScanUpdateType)entityFrom.ScanUpdateType, (eScanUpdateResult)entityFrom.ScanUpdateResult, (eScanUpdateMessage)entityFrom.ScanUpdateMessage, entityFrom.strController, entityFrom.strControllerType);
        }
    }
}
