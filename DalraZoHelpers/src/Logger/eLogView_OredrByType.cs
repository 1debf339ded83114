/*
 * Log view ordering choices; None is 0 and so is the default value.
 */
namespace DalraZo.Helpers.Logger
{
    public enum eLogView_OredrByType
    {
        None = 0,
        UnionTimeStamp = 1,
        ServerTimeStampAndStepNumber = 2,
        UTCTimeStamp = 3,
        LocalTimeStamp = 4
    }
}
