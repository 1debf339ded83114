''' <summary>
''' NONE is 5, not 0, so an unset unit reads as MILIBAR.
''' </summary>
Public Enum PressureUnits As Byte
    MILIBAR = 0
    INWC = 1
    PASCAL
    CMWC
    MMWC
    NONE
End Enum
