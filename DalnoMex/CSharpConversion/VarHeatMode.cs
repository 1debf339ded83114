/*
 * Byte-backed mode with PROPORTIONAL as 0 and LINEAR as 1.
 */
namespace DalnoMex
{
    public enum VarHeatMode : byte
    {
        PROPORTIONAL = 0,
        LINEAR = 1
    }
}
