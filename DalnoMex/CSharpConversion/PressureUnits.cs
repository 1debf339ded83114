/*
 * Byte pressure units numbered 0 to 5, with NONE last, so the default value is MILIBAR rather than
 * NONE.
 */
namespace DalnoMex
{
    public enum PressureUnits : byte
    {
        MILIBAR,
        INWC,
        PASCAL,
        CMWC,
        MMWC,
        NONE   
    }
}
