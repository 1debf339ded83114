/*
 * Unit members take 0 to 5 and metric flags 6 to 11, each six past its unit: CapacityUnit 4,
 * IsCapacityMetric 10.
 */
namespace Element.Common.Models
{
    public enum ControllerMainScreenUnits
    {
        LengthUnit, //No.0
        PressureUnit, //No.1
        TemperatureUnit, //No.2
        WeightUnit, //No.3
        CapacityUnit, //No.4
        VolumeUnit, //No.5
        IsLengthMetric,
        IsPressureMetric,
        IsTemperatureMetric,
        IsWeightMetric,
        IsCapacityMetric,
        IsVolumeMetric
    }
}
