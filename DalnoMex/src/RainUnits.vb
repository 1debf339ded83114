''' <summary>
''' MM is 0, so an unset unit reads as MM.
''' </summary>
Public Enum RainUnits As Byte

    MM
    INCH

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Metric = MM
End Enum
