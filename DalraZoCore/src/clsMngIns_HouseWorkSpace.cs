/*
 * Holds one house's working state: number, rooms, menu, layout items, supported languages, unit
 * settings and controller type. IsPigsHouse applies the static pig check to this house's
 * controller info, which the constructor creates so that the check starts from a non-null object.
 */
using System.Collections.Generic;
using Velvono.Interfaces.Models;
using DalraZo.Contract;
using DalraZo.Contract.Enums;

namespace DalraZo.Core
{
    public class clsMngIns_HouseWorkSpace
    {
        public int HouseNumber { get; set; }
        public List<clsRoomStatus> Rooms { get; set; }
        public clsMenuItem Menu { get; set; }
        public Dictionary<int, clsMenuItemForLayout> DicMenuItemsForLayout { get; set; }
        public Dictionary<string, clsLanguage> DicSupportedLanguages { get; set; }
        public clsMngIns_UnitConverterSettings ControllerUnitSettings { get; set; }
        public clsControllerTypeInfo HouseControllerTypeInfo { get; set; }
        public bool IsTouchController { get; set; }
        /// <summary>
        /// Null gives false; otherwise true when Type is any of the three pig controller types or
        /// Mode is Pigs.
        /// </summary>
        public static bool CheckIsPigsHouse(clsControllerTypeInfo prmControllerTypeInfo)
        {
            bool retVal = false;

            if (prmControllerTypeInfo != null)
            {
                if (prmControllerTypeInfo.Type == eHouseControllerType.TouchFarm_Pigs
                || prmControllerTypeInfo.Mode == eHouseControllerMode.Pigs
                || prmControllerTypeInfo.Type == eHouseControllerType.TouchHen_Pigs || prmControllerTypeInfo.Type == eHouseControllerType.NovaTech_Pigs)
                    retVal = true;
            }

            return retVal;
        }
        public bool IsPigsHouse
        {
            get
            {
                // Computed on every read, so replacing HouseControllerTypeInfo changes the result
                // at once.
                return CheckIsPigsHouse(HouseControllerTypeInfo);
            }
        }

        /// <summary>
        /// Rooms, Menu and both dictionaries are left null here.
        /// </summary>
        public clsMngIns_HouseWorkSpace()
        {
            ControllerUnitSettings = new clsMngIns_UnitConverterSettings();
            HouseControllerTypeInfo = new clsControllerTypeInfo();
        }
    }
}
