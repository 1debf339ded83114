/*
 * The _START markers at 1, 10 and 18 split the sensor types into analog, digital and weight groups
 * by declaration order. For example, Co2 at 5 sits between the analog and digital markers, and
 * TotalSensors is 21. Inserting a member shifts every later marker and value.
 */
namespace DalnoMex
{
    public enum SensorsTypes
    {
        None,
        ANALOG_SENSORS_START,        
        Temperature,        
        HumidityIn,        
        HumidityOut,       
        Co2,
        Light,                         
        CircuitBreaker,
        Potentiometer,         
        PowerSense,        
        DIGITAL_SENSORS_START,        
        WaterMeter,        
        CoolPadWaterMeter,        
        FoggerWaterMeter,        
        FeedCount,        
        Auger,        
        AuxAlarm,         
        LowWaterPressure,        
        WEIGHT_SENSORS_START,        
        Scale,        
        FeedBin,     
        TotalSensors
    }
}
