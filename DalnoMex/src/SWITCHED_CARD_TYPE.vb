''' <summary>
''' Card type codes 0 to 5, matching the first six RelayCardType values by name and number.
''' </summary>
Public Enum SWITCHED_CARD_TYPE As Byte
    NOT_AVAILABLE
    NORMALY_OPEN
    NORMALY_CLOSE
    WINTCH
    EMERGENCY
    CURRENT_SENSE
End Enum
