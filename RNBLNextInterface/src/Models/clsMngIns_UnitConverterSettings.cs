/*
 * Keeps the unit chosen for each of eight measures, with defaults set by the constructor, and
 * builds UnitsStr, a dot-joined string of each unit's enum name and numeric value.
 */
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Models
{
    public class clsMngIns_UnitConverterSettings
    {
        #region Public Properties
        public Velvono.Interfaces.Models.eTempUnits TemperatureUnit { set; get; }
        public Velvono.Interfaces.Models.eWeightUnits WeightUnit { set; get; }
        public Velvono.Interfaces.Models.ePressureUnits PressureUnit { set; get; }
        public Velvono.Interfaces.Models.eCapacityUnits CapacityUnit { set; get; }
        public Velvono.Interfaces.Models.eLengthUnits LengthUnit { set; get; }
        public Velvono.Interfaces.Models.eVolumeFluidUnits VolumeFluidUnit { set; get; }
        public Velvono.Interfaces.Models.eSpeedUnits SpeedUnit { set; get; }
        public Velvono.Interfaces.Models.eRainUnits RainUnit { set; get; }

        /// <summary>
        /// Recomputed on every read in a fixed order: temperature, weight, pressure, capacity,
        /// length, fluid volume, speed, rain, giving sixteen dot-separated parts. With the defaults
        /// it begins "Celsius." followed by that member's number; a value with no named member
        /// prints its number twice, e.g. "7.7".
        /// </summary>
        public string UnitsStr
        {
            get
            {
                return string.Format("{0}.{1}", TemperatureUnit, (int)TemperatureUnit) +
                string.Format(".{0}.{1}", WeightUnit, (int)WeightUnit) +
                string.Format(".{0}.{1}", PressureUnit, (int)PressureUnit) +
                string.Format(".{0}.{1}", CapacityUnit, (int)CapacityUnit) +
                string.Format(".{0}.{1}", LengthUnit, (int)LengthUnit) +
                string.Format(".{0}.{1}", VolumeFluidUnit, (int)VolumeFluidUnit) +
                string.Format(".{0}.{1}", SpeedUnit, (int)SpeedUnit) +
                string.Format(".{0}.{1}", RainUnit, (int)RainUnit);
            }
        }

        #endregion

        #region Ctor

        public clsMngIns_UnitConverterSettings()
        {
            TemperatureUnit = eTempUnits.Celsius;
            WeightUnit = eWeightUnits.Kg;
            PressureUnit = ePressureUnits.Bar;
            CapacityUnit = eCapacityUnits.m3h;
            LengthUnit = eLengthUnits.METERIC;
            VolumeFluidUnit = eVolumeFluidUnits.Litter;
            SpeedUnit = eSpeedUnits.KM_H;
            RainUnit = eRainUnits.MM;
        }

        #endregion
    }

}
