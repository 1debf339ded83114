/*
 * Day selector in which Daily is 0 and Sunday through Saturday are 1 to 7.
 */
namespace DalnoMex
{
    public enum WeekDays : byte
    {
        Daily = 0,
        Sunday = 1,
        Monday = 2,
        Tuesday = 3,
        Wednesday = 4,
        Thursday = 5,
        Friday = 6,
        Saturday = 7,

    }
}
