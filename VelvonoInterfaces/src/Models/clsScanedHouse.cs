namespace Velvono.Interfaces.Models
{
    public class clsScanedHouse
    {
        public int HouseNumber { get; set; }
        public bool HouseFound { get; set; }
        public string ControllerType { get; set; }
        public int ControllerMajorVersion { get; set; }
        public int ControllerMinorVersion { get; set; }
        public int ControllerRevisionVersion { get; set; }
        public int MemoryVersion { get; set; }
        public string TemperatureUnit { get; set; }
        public string PressureUnit { get; set; }
        public string LengthUnit { get; set; }
        public string CapcityUnit { get; set; }
        public string WeightUnit { get; set; }
        public string VolumeUnit { get; set; }
    }
}
