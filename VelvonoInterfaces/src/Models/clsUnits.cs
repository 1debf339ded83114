namespace Velvono.Interfaces.Models
{
    public class clsUnits
    {
        public eTempUnits TemperatureUnit { get; set; }
        public eWeightUnits WeightUnit { get; set; }
        public ePressureUnits PressureUnit { get; set; }
        public eCapacityUnits CapacityUnit { get; set; }
        public eLengthUnits LengthUnit { get; set; }
        public eSpeedUnits SpeedUnit { get; set; }
        public eVolumeFluidUnits VolumeFluidUnits { get; set; }
    }
}
