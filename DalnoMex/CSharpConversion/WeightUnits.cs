/*
 * Byte-backed unit pair, with KG as 0 and LB as 1.
 */
namespace DalnoMex
{
    public enum WeightUnits : byte
    {
        KG =0,
        LB =1,
    }
}
