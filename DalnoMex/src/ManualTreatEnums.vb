''' <summary>
''' Implicit Byte values start at 0 in listed order, so reordering changes each member's number.
''' </summary>
Public Enum FERT_METHOD As Byte
    _FERT_PRP_QTY
    _FERT_PRP_TIME
    _FERT_QTY
    _FERT_TIME
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    METHOD_PROG_BY_TIME = 4
    METHOD_PROG_BY_TIME_VOLUME = 5
End Enum
Public Enum PRG_STATUS As Byte
    _OFF
    _IRRIGATION
    _END
    _WAIT
    _CONDITION
    _PAUSE
End Enum
Public Enum FEED_QTY As Byte
    No
    Silo
    FeedCounter
End Enum
Public Enum VALVE_OPERATION As Byte
    _Quantity
    _Time
End Enum
