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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AUTO_MANUAL = 106
    CurrentSense = CURRENT_SENSE
    CurrentSense_8 = 107
    Emergency_Card = EMERGENCY
    GOLDEN_EGG = 108
    GOLDEN_EGG_3 = 109
    LoadCell = 110
    NC = NORMALY_CLOSE
    NO = NORMALY_OPEN
    NO_Curr = CARD_N_O_CURRENT
    NO_Emer = 112
    NO_Ven = 113
    None = NOT_AVAILABLE
    NONE_RELAY_CARD = NOT_AVAILABLE
    NORMAL = 114
    NORMALLY_CLOSE = NORMALY_CLOSE
    NORMALLY_OPEN = NORMALY_OPEN
    NormalyClose = NORMALY_CLOSE
    NormalyOpen = NORMALY_OPEN
    OK_CURR_NO = 115
    OK_EMER_NC = 116
    ON_OFF = 117
    ON_OFF_MANUAL = 118
    ON_OFF_OPP = 119
    ON_OFF_OPP_NEW = 120
    Relay_Sub100 = 121
    RSU_HP = 122
    Scales = 123
    SNEK = 124
    TRIAC = 125
    Vent_NO = 126
    Winch = WINTCH
End Enum
