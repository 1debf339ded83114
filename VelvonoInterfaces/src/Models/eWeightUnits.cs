/*
 * Weight units: Kg at zero, Lb at one.
 */
namespace Velvono.Interfaces.Models
{
    public enum eWeightUnits
    {
        Kg,
        Lb
    }
}
