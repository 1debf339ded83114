/*
 * Copies a controller description field by field into clsControllerInfo. The controller type is
 * cast into DalnoMex.ControllerType, and the attached menu tree is converted through
 * MenuItemInterfaceConverter, which recurses into submenus and pages. A null input yields an empty
 * clsControllerInfo rather than null.
 */
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class ControllerInfoInterfaceConverter : BaseConverter<ControllerInfo, clsControllerInfo>{

        public override clsControllerInfo Convert(ControllerInfo entityFrom) {
            if(entityFrom == null)
                return new clsControllerInfo();

            // The ControllerType cast keeps the numeric value, so both ControllerType enums must
            // assign the same numbers to matching members.
            return new clsControllerInfo() {
                ControllerID = entityFrom.ControllerID,
                ClassName = entityFrom.ClassName,
                ControllerMemoryVersion = entityFrom.ControllerMemoryVersion,
                ControllerName = entityFrom.ControllerName,
                ControllerType = (DalnoMex.ControllerType)entityFrom.ControllerType,
                ControllerVersionMajor = entityFrom.ControllerVersionMajor,
                ControllerVersionMinor = entityFrom.ControllerVersionMinor,
                ControllerVersionRevision = entityFrom.ControllerVersionRevision,
                MainScreenIndex = entityFrom.MainScreenIndex,
                TheMenu = new MenuItemInterfaceConverter().Convert(entityFrom.TheMenu)
            };
        }
    }
}
