/*
 * Names seven table template kinds numbered 0 to 6, with TT_NONE explicitly 0, so the default
 * value is none.
 */
namespace DalnoMex
{
    public enum MDT_TableTemplate
    {
        TT_NONE = 0,
        TT_COLUMN_DATA,
        TT_CATPION_DATA,
        TT_COLUMN_CAPTION_COMBINED,          
        TT_COLUMN_CAPTION_SEPERATED,              
        TT_RELAYS,            
        TT_HOUSE_DIMENTIONS
    }
}
