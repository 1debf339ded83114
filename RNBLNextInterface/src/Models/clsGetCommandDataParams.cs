/*
 * Groups the inputs for a command data request: the house, room and command numbers, a set-point
 * flag, the user token, the language index and the unit settings.
 */
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Models
{
    public class clsGetCommandDataParams
    {
        public int HouseNumber { get; set; }
        public int RoomNumber { get; set; }
        public int CommandID { get; set; }
        public bool IsSetPointCommand { get; set; }
        public string UserToken { get; set; }
        public int ClientLanguageIndex { get; set; }
        public clsMngIns_UnitConverterSettings UserUnitSettings { get; set; }
    }
}
