/*
 * Byte card types where CURRENT_SENSE, CARD_CURRENT_SENSE and CARD_N_O_CURRENT all equal 5.
 * Numbering resumes after them, so CARD_N_C_CURRENT is 6 and END_OF_RELAY_CARD_TYPE is 9.
 */
namespace DalnoMex
{
    public enum RelayCardType : byte
    {
        NOT_AVAILABLE,      
        NORMALY_OPEN,      
        NORMALY_CLOSE,      
        WINTCH,       
        EMERGENCY, 
        CURRENT_SENSE,
        CARD_CURRENT_SENSE = CURRENT_SENSE,
        CARD_N_O_CURRENT = CURRENT_SENSE,
        CARD_N_C_CURRENT,
        CARD_W_CURRENT,
        CARD_EMERGENCY_CURRENT,
        END_OF_RELAY_CARD_TYPE
    }
}
