/*
 * Weight unit in one byte: KG is 0, LB is 1.
 */
namespace Element.Common.Models
{
    public enum WeightUnits : byte
    {
        KG = 0,
        LB = 1,
    }
}
