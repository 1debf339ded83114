/*
 * Byte card types numbered 0 to 5, matching RelayCardType's first six names and values.
 */
namespace DalnoMex
{
    public enum SWITCHED_CARD_TYPE : byte
    {
        NOT_AVAILABLE,      
        NORMALY_OPEN,     
        NORMALY_CLOSE,      
        WINTCH,        
        EMERGENCY, 
        CURRENT_SENSE
    }
}
