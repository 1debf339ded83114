/*
 * Numbers versions 1 through 16 explicitly in hex, so each member's value equals the number in its
 * name: VER10 is 0x0A, which is 10.
 */
namespace DalnoMex
{
    public enum Memory_Version
    {
        VER1 = 0x01,
        VER2 = 0x02,
        VER3 = 0x03,
        VER4 = 0x04,
        VER5 = 0x05,
        VER6 = 0x06,
        VER7 = 0x07,
        VER8 = 0x08,
        VER9 = 0x09,
        VER10 = 0x0A,
        VER11 = 0x0B,
        VER12 = 0x0C,
        VER13 = 0x0D,
        VER14 = 0x0E,
        VER15 = 0x0F,
        VER16 = 0x10,
    }
}
