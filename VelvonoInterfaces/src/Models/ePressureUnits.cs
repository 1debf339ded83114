/*
 * Pressure units numbered implicitly; InHg is pinned at 6, followed by PSI and Bar.
 */
namespace Velvono.Interfaces.Models
{
    public enum ePressureUnits
    {
        MILIBAR,
        INWC,
        PASCAL,
        CMWC,
        MMWC,
        NONE,
        InHg = 6,
        PSI,
        Bar
    }
}
