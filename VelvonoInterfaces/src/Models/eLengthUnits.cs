/*
 * Length unit systems, METERIC at zero and NON_METRIC at one.
 */
namespace Velvono.Interfaces.Models
{
    public enum eLengthUnits
    {
        METERIC,
        NON_METRIC
    }
}
