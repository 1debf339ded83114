/*
 * Byte-sized production type where PP_BROILER is 0 and PP_BREEDER follows at 1.
 */
namespace DalnoMex
{
    public enum PP_ProductionType : byte
    {
        PP_BROILER = 0,
        PP_BREEDER
    }
}
