/*
 * Byte-backed pair with PRECISION as 0 and STANDARD as 1, the same numbers eVentType uses for
 * these names.
 */
namespace DalnoMex
{
    public enum VentMode : byte
    {
        PRECISION = 0,
        STANDARD = 1,
    }
}
