/*
 * Three min/max cases, numbered 0 to 2: Basic, SoftMin, Weight.
 */
namespace Element.Common.Models
{
    public enum MinMaxSpacialCase
    {
        Basic,
        SoftMin,
        Weight
    }
}
