/*
 * Fluid volume units: Litter at zero, Gallon at one.
 */
namespace Velvono.Interfaces.Models
{
    public enum eVolumeFluidUnits
    {
        Litter,
        Gallon
    }
}
