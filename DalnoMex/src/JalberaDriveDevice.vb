''' <summary>
''' None is 0, so an unset drive device reads as None.
''' </summary>
Public Enum JalberaDriveDevice As Byte

    None
    Exhaust
    Tunnel
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ExhaustFan = 3
    NotInUse = 4
    TunnelFan = 5
End Enum
