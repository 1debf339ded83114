/*
 * Byte-backed direction of an I/O point, with NONE (2) meaning neither.
 */
namespace DalnoMex
{
    public enum TypeOfIO : byte
    {
        Input = 0,
        Output = 1,
        NONE = 2,

    }
}
