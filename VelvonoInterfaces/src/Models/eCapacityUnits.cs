/*
 * Capacity units numbered from m3h at zero, with BTU pinned at 2, its own position.
 */
namespace Velvono.Interfaces.Models
{
    public enum eCapacityUnits
    {
        m3h,
        CFM,
        BTU = 2,
        KwCoolingHeat,
        KG1000SquareMeters,
        PPM
    }
}
