/*
 * Byte rain units where MM is 0, which is also the default, and INCH is 1.
 */
namespace DalnoMex
{
    public enum RainUnits : byte
    {
        MM,
        INCH
    }
}
