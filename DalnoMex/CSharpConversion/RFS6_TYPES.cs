/*
 * Byte values start at 1 and 2, so the default 0 names no member.
 */
namespace DalnoMex
{
    public enum RFS6_TYPES : byte
    {
        RFS6_SINGLE_LINE = 0x01,  
        RFS6_MULTI_LINE
    }
}
