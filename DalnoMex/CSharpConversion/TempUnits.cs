/*
 * Two-value unit choice stored in a single byte, with C as 0 and F as 1.
 */
namespace DalnoMex
{
    public enum TempUnits : byte
    {
        C = 0,
        F = 1,
    }
}
