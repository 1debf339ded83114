/*
 * Revisions use only the top two bits: 0x40, 0x80 and 0xC0 are 1, 2 and 3 shifted left by six.
 */
namespace DalnoMex
{
    public enum TableInterfaceVersion
    {
        Rev_2 = 0x40,
        Rev_3 = 0x80,
        Rev_4 = 0xC0
    }
}
