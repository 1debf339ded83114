/*
 * Temperature units, Celsius at zero and Fahrenheit at one.
 */
namespace Velvono.Interfaces.Models
{
    public enum eTempUnits
    {
        Celsius,
        Fahrenheit
    }
}
