/*
 * Ventilation modes valued 1, 2 and 4, one bit each; zero is not a member.
 */
namespace Velvono.Interfaces.Models
{
    public enum eVentilationMode
    {
        MIN_VENT_MODE = 1,
        TUNNEL_MODE = 2,
        NATURAL_MODE = 4
    }
}
