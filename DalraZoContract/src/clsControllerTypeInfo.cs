/*
 * Describes a controller with type, model and mode enums, plus its ID, name, memory and version
 * numbers, main screen index and two type strings. The parameterless constructor leaves every
 * property at its default. The second constructor fills only two properties from a
 * clsControllerInfo.
 */
using Velvono.Interfaces.Models;
using DalraZo.Contract.Enums;
using System;
namespace DalraZo.Contract
{
    public class clsControllerTypeInfo
    {
        public eHouseControllerType Type { get; set; }
        public eHouseControllerModel Model { get; set; }
        public eHouseControllerMode Mode { get; set; }

        public int ControllerID { get; set; }
        public string ControllerName { get; set; }
        public int ControllerMemoryVersion { get; set; }
        public int ControllerVersionMajor { get; set; }
        public int ControllerVersionMinor { get; set; }
        public int ControllerVersionRevision { get; set; }
        public byte MainScreenIndex { get; set; }
        public string ClassName { get; set; }
        public string ControllerTypeStr { get; set; }
        public clsControllerTypeInfo()
        {

        }

        /// <summary>
        /// Copies only ControllerID and sets ControllerName from the info object's ClassName, so
        /// the enums, version numbers and other strings keep their defaults. A null argument throws
        /// NullReferenceException on the first property read.
        /// </summary>
        public clsControllerTypeInfo(clsControllerInfo prmControllerInfo)
        {
            ControllerID = prmControllerInfo.ControllerID;
             ControllerName = prmControllerInfo.ClassName;
        }
    }
}
