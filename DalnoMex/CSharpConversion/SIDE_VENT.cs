/*
 * Side vent kinds: Vent is 0 and the default, and Tunnel_Curtain is 1.
 */
namespace DalnoMex
{
    public enum SIDE_VENT
    {
        Vent,
        Tunnel_Curtain
    }
}
