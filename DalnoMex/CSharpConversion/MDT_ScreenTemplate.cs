/*
 * Names screen template kinds, with Unknown at 0 as the default value.
 */
namespace DalnoMex
{
    public enum MDT_ScreenTemplate
    {
        Unknown,
        ST_MenuTable,    
        ST_SetPointTable,
        ST_SubHeader
    }
}
