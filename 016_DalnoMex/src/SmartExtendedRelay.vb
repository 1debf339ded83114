''' <summary>
''' Byte values run from NONE = 0 to VAR_SPEED_FAN = 24 in listed order.
''' </summary>
Public Enum SmartExtendedRelay As Byte 'for Production
    NONE
    HEAT2
    HEAT3
    MV_FAN1
    MV_FAN2
    FAN1
    FAN2
    FAN3
    FAN4
    FAN5
    FAN6
    FAN7
    FAN8
    FAN9
    CURT1OPEN
    CURT1CLOSE
    CURT2OPEN
    CURT2CLOSE
    LIGHT
    ALARM
    COOL
    TIMER1
    TIMER2
    TIMER3
    VAR_SPEED_FAN
End Enum
