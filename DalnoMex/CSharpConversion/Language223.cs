/*
 * Defines a fixed set of string keys for device groups, held as public constants in a class nested
 * inside Language223. Each value repeats the text of its own identifier, with one exception noted
 * below, so code can name a key through the constant and still compare or look it up as plain
 * text. No methods, state or call order are involved. Because these are const fields, C# copies
 * each literal into any code compiled against it at compile time, so changing a value affects
 * callers only once they are rebuilt.
 */
namespace DalnoMex
{
    public partial class Language223
    {
        #region Classes

        /// <summary>
        /// Holds only const string fields and no instance members. Constants are reached through
        /// the type name, as in DeviceGroupsKeys.DeviceGroup_Heat, and are not available through an
        /// instance, so creating one gives access to nothing.
        /// </summary>
        public class DeviceGroupsKeys
        {
            /// <summary>
            /// Each value matches its identifier text exactly, so a stored key can be mapped back
            /// to its constant by name. A new key should keep this pattern and use a value no other
            /// constant has, because two constants with the same text could not be told apart once
            /// only the string is compared.
            /// </summary>
            public const string DeviceGroup_None = "DeviceGroup_None";
            public const string DeviceGroup_Heat = "DeviceGroup_Heat";
            public const string DeviceGroup_RadiantLow = "DeviceGroup_RadiantLow";
            public const string DeviceGroup_RadiantHigh = "DeviceGroup_RadiantHigh";
            public const string DeviceGroup_RadiantIgnition = "DeviceGroup_RadiantIgnition";
            public const string DeviceGroup_TunnelFan = "DeviceGroup_TunnelFan";
            public const string DeviceGroup_ExhaustFan = "DeviceGroup_ExhaustFan";
            public const string DeviceGroup_StirFan = "DeviceGroup_StirFan";
            public const string DeviceGroup_Cool = "DeviceGroup_Cool";
            public const string DeviceGroup_CoolPad = "DeviceGroup_CoolPad";
            public const string DeviceGroup_Fogger = "DeviceGroup_Fogger";
            public const string DeviceGroup_CurtainOpen = "DeviceGroup_CurtainOpen";
            public const string DeviceGroup_CurtainClose = "DeviceGroup_CurtainClose";
            public const string DeviceGroup_ExtraSystem = "DeviceGroup_ExtraSystem";
            public const string DeviceGroup_TunnelOpen = "DeviceGroup_TunnelOpen";
            public const string DeviceGroup_TunnelClose = "DeviceGroup_TunnelClose";
            public const string DeviceGroup_InletOpen = "DeviceGroup_InletOpen";
            public const string DeviceGroup_InletClose = "DeviceGroup_InletClose";
            public const string DeviceGroup_Water = "DeviceGroup_Water";
            public const string DeviceGroup_WaterMain = "DeviceGroup_WaterMain";
            public const string DeviceGroup_WaterBypass = "DeviceGroup_WaterBypass";
            public const string DeviceGroup_WaterLine = "DeviceGroup_WaterLine";
            public const string DeviceGroup_WaterOnDemand = "DeviceGroup_WaterOnDemand";
            public const string DeviceGroup_Feed = "DeviceGroup_Feed";
            public const string DeviceGroup_Light = "DeviceGroup_Light";
            public const string DeviceGroup_Auger = "DeviceGroup_Auger";
            public const string DeviceGroup_FeederWindowOpen = "DeviceGroup_FeederWindowOpen";
            public const string DeviceGroup_FeederWindowClose = "DeviceGroup_FeederWindowClose";
            public const string DeviceGroup_FeedLineUp = "DeviceGroup_FeedLineUp";
            public const string DeviceGroup_FeedLineDown = "DeviceGroup_FeedLineDown";
            public const string DeviceGroup_DrinkLineUp = "DeviceGroup_DrinkLineUp";
            public const string DeviceGroup_DrinkLineDown = "DeviceGroup_DrinkLineDown";
            public const string DeviceGroup_Alarm = "DeviceGroup_Alarm";
            public const string DeviceGroup_VentSpeed = "DeviceGroup_VentSpeed";
            public const string DeviceGroup_AtticOpen = "DeviceGroup_AtticOpen";
            public const string DeviceGroup_AtticClose = "DeviceGroup_AtticClose";
            public const string DeviceGroup_FailSafe = "DeviceGroup_FailSafe";
            public const string DeviceGroup_AsRelay = "DeviceGroup_AsRelay";
            public const string DeviceGroup_TunnelCurtainOpen = "DeviceGroup_TunnelCurtainOpen";
            public const string DeviceGroup_TunnelCurtainClose = "DeviceGroup_TunnelCurtainClose";
            public const string DeviceGroup_ZoneInletOpen = "DeviceGroup_ZoneInletOpen";
            public const string DeviceGroup_ZoneInletClose = "DeviceGroup_ZoneInletClose";
            public const string DeviceGroup_EggRoomHeat = "DeviceGroup_EggRoomHeat";
            public const string DeviceGroup_EggRoomFan = "DeviceGroup_EggRoomFan";
            public const string DeviceGroup_EggRoomCool = "DeviceGroup_EggRoomCool";
            public const string DeviceGroup_EggRoomHum = "DeviceGroup_EggRoomHum";
            public const string DeviceGroup_Humidifier = "DeviceGroup_Humidifier";
            public const string DeviceGroup_VariableStirFan = "DeviceGroup_VariableStirFan";
            public const string DeviceGroup_VariableHeat = "DeviceGroup_VariableHeat";
            public const string DeviceGroup_VariableSpeedFan = "DeviceGroup_VariableSpeedFan";
            public const string DeviceGroup_LightDimmer = "DeviceGroup_LightDimmer";
            public const string DeviceGroup_AsAnalogOut = "DeviceGroup_AsAnalogOut";
            public const string DeviceGroup_Valve = "DeviceGroup_Valve";
            public const string DeviceGroup_Temperature = "DeviceGroup_Temperature";
            public const string DeviceGroup_CircuitBreaker = "DeviceGroup_CircuitBreaker";
            /// <summary>
            /// Unlike the others, this value ends in a period while the identifier ends in an
            /// underscore, because a C# identifier cannot contain a period. Code matching this key
            /// must use the constant or the exact dotted text, not text rebuilt from the
            /// identifier's name. The next constant follows the same rule.
            /// </summary>
            public const string DeviceGroup_1stVentPos_ = "DeviceGroup_1stVentPos.";
            public const string DeviceGroup_2ndVentPos_ = "DeviceGroup_2ndVentPos.";
            public const string DeviceGroup_PowerSense = "DeviceGroup_PowerSense";
            public const string DeviceGroup_CO2 = "DeviceGroup_CO2";
            public const string DeviceGroup_LightSensor = "DeviceGroup_LightSensor";
            public const string DeviceGroup_HumidityIn = "DeviceGroup_HumidityIn";
            public const string DeviceGroup_HumidityOut = "DeviceGroup_HumidityOut";
            public const string DeviceGroup_Potentiometer = "DeviceGroup_Potentiometer";
            public const string DeviceGroup_WaterMeter = "DeviceGroup_WaterMeter";
            public const string DeviceGroup_CoolPadWaterMeter = "DeviceGroup_CoolPadWaterMeter";
            public const string DeviceGroup_FoggerWaterMeter = "DeviceGroup_FoggerWaterMeter";
            public const string DeviceGroup_FeedCount = "DeviceGroup_FeedCount";
            public const string DeviceGroup_AuxAlarm = "DeviceGroup_AuxAlarm";
            public const string DeviceGroup_LowWaterPressure = "DeviceGroup_LowWaterPressure";
            public const string DeviceGroup_Scale = "DeviceGroup_Scale";
            public const string DeviceGroup_Silo = "DeviceGroup_Silo";
            public const string DeviceGroup_AugerOvertime = "DeviceGroup_AugerOvertime";
            public const string DeviceGroup_WinDirection = "DeviceGroup_WinDirection";
            public const string DeviceGroup_WinSpeed = "DeviceGroup_WinSpeed";
            public const string DeviceGroup_RainDetector = "DeviceGroup_RainDetector";
            public const string DeviceGroup_FloorHeat = "DeviceGroup_FloorHeat";
            /// <summary>
            /// The value is the identifier text exactly as written, in the same pattern as the
            /// others. Renaming the value would change the key itself, not just its label.
            /// </summary>
            public const string DeviceGroup_WOD = "DeviceGroup_WOD";
            public const string DeviceGroup_RDT5 = "DeviceGroup_RDT5";
            public const string DeviceGroup_WaterOnDemandPressure = "DeviceGroup_WaterOnDemandPressure";
            public const string DeviceGroup_WaterOnDemandAnalog = "DeviceGroup_WaterOnDemandAnalog";

            /// <summary>
            /// Under ordinary string equality, this key matches only its own text. It does not
            /// match DeviceGroup_VentSpeed or the VentPos keys, even though they begin with the
            /// same characters.
            /// </summary>
            public const string DeviceGroup_Vent = "DeviceGroup_Vent";

            /// <summary>
            /// This value differs from DeviceGroup_TunnelCurtainOpen and
            /// DeviceGroup_TunnelCurtainClose above. A key without the Open or Close suffix is a
            /// separate string, not a shorthand that matches either of them.
            /// </summary>
            public const string DeviceGroup_TunnelCurtain = "DeviceGroup_TunnelCurtain";
            /// <summary>
            /// The spelling Curtin appears in both the identifier and the value. The value is what
            /// gets compared, so correcting the spelling here would change the key and stop it
            /// equalling any text produced with the current spelling.
            /// </summary>
            public const string DeviceGroup_Curtin = "DeviceGroup_Curtin";
        }
        #endregion
    }
}
