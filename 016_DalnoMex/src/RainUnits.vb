''' <summary>
''' MM is 0, so an unset unit reads as MM.
''' </summary>
Public Enum RainUnits As Byte

    MM
    INCH

End Enum
