/*
 * Two-value unit choice stored in one byte, with LT as 0 and GL as 1.
 */
namespace DalnoMex
{
    public enum VolumeUnits : byte
    {
        LT=0,
        GL=1,
    }
}
