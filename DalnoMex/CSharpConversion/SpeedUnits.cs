/*
 * Byte speed units numbered from KM_H at 0 to FEET_MIN at 4.
 */
namespace DalnoMex
{
    public enum SpeedUnits : byte
    {
        KM_H,
        MILE_H,
        METER_SEC,
        FEET_SEC,
        FEET_MIN
    }
}
