/*
 * Length unit flag in one byte: METERIC is 0, NON_METRIC is 1.
 */
namespace Element.Common.Models
{
    public enum LengthUnits : byte
    {
        METERIC = 0,
        NON_METRIC = 1,
    }
}
