/*
 * Names reference time choices, from Now at 0 through Customize at 3.
 */
namespace DalnoMex
{
    public enum REFERENCE_TIME
    {
        Now,
        Midnight,
        Noon,
        Customize
    }
}
