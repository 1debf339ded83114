/*
 * Groups the six unit choices (length, pressure, temperature, weight, capacity and volume) into
 * one value type. The constructor sets each field from its argument, and a default instance holds
 * each enum's zero value.
 */
namespace Element.Common.Models
{
    public struct UnitsHolder
    {
        public LengthUnits   LengthUnit;
        public PressureUnits PressureUnit;
        public TempUnits     TemperatureUnit;
        public WeightUnits   WeightUnit;
        public CapcityUnits  CapacityUnit;
        public VolumeUnits   VolumeUnit;

        public UnitsHolder(LengthUnits _LengthUnit, PressureUnits _PressureUnit, TempUnits _TemperatureUnit, WeightUnits _WeightUnit, CapcityUnits _CapacityUnit, VolumeUnits _VolumeUnit)
        {
            LengthUnit = _LengthUnit;
            PressureUnit = _PressureUnit;
            TemperatureUnit = _TemperatureUnit;
            WeightUnit = _WeightUnit;
            CapacityUnit = _CapacityUnit;
            VolumeUnit = _VolumeUnit;
        }
    }
}
