''' <summary>
''' Byte-backed I/O kind: Relay 0, AnalogOutput 1, ALL 2.
''' </summary>
Public Enum enumIOType As Byte
    Relay
    AnalogOutput
    ALL
End Enum
