''' <summary>
''' None is 0, so an unset drive device reads as None.
''' </summary>
Public Enum JalberaDriveDevice As Byte

    None
    Exhaust
    Tunnel
End Enum
