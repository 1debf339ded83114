Public Enum RelayCardType As Byte
    NOT_AVAILABLE
    NORMALY_OPEN
    NORMALY_CLOSE
    WINTCH
    EMERGENCY = 4
    CURRENT_SENSE = 5
    ''' <summary>
    ''' CURRENT_SENSE, CARD_CURRENT_SENSE and CARD_N_O_CURRENT all equal 5.
    ''' </summary>
    CARD_CURRENT_SENSE = 5
    CARD_N_O_CURRENT = 5
    CARD_N_C_CURRENT
    CARD_W_CURRENT
    CARD_EMERGENCY_CURRENT 'CardEmergencyCurrent8
    END_OF_RELAY_CARD_TYPE
    'Fake Cards
    RSU = 104
    CARD2_SCALE = 105
End Enum
