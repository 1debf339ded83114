/*
 * Byte flag with _Off explicitly 0 and _On explicitly 1.
 */
namespace DalnoMex
{
    public enum ON_OFF : byte
    {
        _Off = 0,
        _On = 1
    }
}
