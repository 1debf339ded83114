/*
 * Byte-backed selector with Cycle as 0 and Speed as 1.
 */
namespace DalnoMex
{
    public enum VAR_FAN_BY : byte
    {
        Cycle = 0,
        Speed = 1
    }
}
