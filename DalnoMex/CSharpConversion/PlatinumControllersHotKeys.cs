/*
 * Names hot keys numbered from 0. Scales aliases ScalesAndFeed at 3, and numbering resumes after
 * it, so LightStatus is 4. ZoneInlet aliases EggRoom at 10.
 */
namespace DalnoMex
{
    public enum PlatinumControllersHotKeys
    {
        TemperatrueAndHumidity ,
        CurveStatus,   
        CurtainsPosition,   
        ScalesAndFeed,
        Scales = ScalesAndFeed,
        LightStatus,
        AnalogOutputStatus,
        WaterAndFeedStatus,           
        AirStatus,          
        FeedBin,
        StirFan,
        EggRoom,
        ZoneInlet = EggRoom,
        FeedScale,
        Natural,
    }
}
