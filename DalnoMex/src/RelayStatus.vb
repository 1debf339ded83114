''' <summary>
''' Relay state byte codes; OFF is 0, so zero-initialized values read as off.
''' </summary>
Public Enum RelayStatus As Byte
    OFF
    _ON
    AUTO_OFF
    AUTO_ON
    FAULT
    NOT_EXIST

End Enum
