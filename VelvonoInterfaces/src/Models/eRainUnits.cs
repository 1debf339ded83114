/*
 * Rain units: MM at zero, INCH at one.
 */
namespace Velvono.Interfaces.Models
{
    public enum eRainUnits
    {
        MM,
        INCH
    }
}
