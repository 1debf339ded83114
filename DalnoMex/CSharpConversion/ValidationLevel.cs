/*
 * Two validation levels, int-backed and numbered 0 and 1.
 */
namespace DalnoMex
{
    public enum ValidationLevel
    {
        ContainsAtLeastOneTable = 0,
        ContainsSepecificTable = 1,
    }
}
