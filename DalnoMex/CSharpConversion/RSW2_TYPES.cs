/*
 * Byte values run 1 to 4 starting from GP, so the default 0 names no member.
 */
namespace DalnoMex
{
    public enum RSW2_TYPES : byte
    {
        GP = 0x01,
        BROILER,
        PIG,  
        BREEDER
    }
}
