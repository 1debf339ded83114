/*
 * Bundles one selection each for length, pressure, temperature, weight, capacity and volume units,
 * the same six unit types cProgramConfigData exposes as properties, so they travel together as a
 * single value.
 */
using DalnoMex;

namespace DalnoMex
{
    public struct UnitsHolder
    {
        public LengthUnits LengthUnit;
        public PressureUnits PressureUnit;
        public TempUnits TemperatureUnit;
        public WeightUnits WeightUnit;
        public CapcityUnits CapacityUnit;
        public VolumeUnits VolumeUnit;

        /// <summary>
        /// C'tor
        /// </summary>
        /// <param name="_LengthUnit"></param>
        /// <param name="_PressureUnit"></param>
        /// <param name="_TemperatureUnit"></param>
        /// <param name="_WeightUnit"></param>
        /// <param name="_CapacityUnit"></param>
        /// <param name="_VolumeUnit"></param>
        public UnitsHolder(LengthUnits _LengthUnit,
                            PressureUnits _PressureUnit,
                            TempUnits _TemperatureUnit,
                            WeightUnits _WeightUnit,
                            CapcityUnits _CapacityUnit,
                            VolumeUnits _VolumeUnit)
        {
            // Sets all six fields from the arguments in order; a UnitsHolder made with default or
            // new UnitsHolder() instead leaves each unit at its enum's zero value.
            this.LengthUnit = _LengthUnit;
            this.PressureUnit = _PressureUnit;
            this.TemperatureUnit = _TemperatureUnit;
            this.WeightUnit = _WeightUnit;
            this.CapacityUnit = _CapacityUnit;
            this.VolumeUnit = _VolumeUnit;
        }
    }
}
