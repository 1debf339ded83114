/*
 * Byte-sized mode with explicit values: NO is 0, LEVEL is 1 and PROG is 2.
 */
namespace DalnoMex
{
    public enum NaturalVent : byte
    {
        NO = 0,
        LEVEL = 0x01,
        PROG = 0x02
    }
}
