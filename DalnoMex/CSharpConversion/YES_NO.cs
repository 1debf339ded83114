/*
 * Byte-backed flag in which No is 0, so a zero byte reads as No.
 */
namespace DalnoMex
{
    public enum YES_NO : byte
    {
        No = 0,
        Yes = 1,

    }
}
