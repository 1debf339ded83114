/*
 * Names the hour, minute and seconds parts of a time, numbered 0 to 2.
 */
namespace DalnoMex
{
    public enum Time_Part
    {
        Hour = 0,
        Minute = 1,
        Seconds = 2
    }
}
