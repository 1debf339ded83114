/*
 * Byte scale modes where SEXED is 0 and the default, and UN_KNOWN is last at 2.
 */
namespace DalnoMex
{
    public enum ScaleMode : byte
    {
        SEXED,
        MIXED,
        UN_KNOWN
    }
}
