/*
 * Byte-backed choice between PRESSURE (0) and POSITION (1) operation.
 */
namespace DalnoMex
{
    public enum ZoneInletOperationMode : byte
    {
        PRESSURE = 0,
        POSITION = 1
    }
}
