/*
 * The values are distinct powers of two, 1, 2 and 4, and none is zero.
 */
namespace DalnoMex
{
    public enum VentilationMode
    {
        MIN_VENT_MODE = 1,
        TUNNEL_MODE = 2,
        NATURAL_MODE = 4,
    }
}
