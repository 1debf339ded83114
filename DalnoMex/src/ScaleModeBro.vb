''' <summary>
''' Values are explicit, so reordering these lines keeps each preset's number.
''' </summary>
Public Enum ScaleModeBro As Byte
    Auto = 0
    Custom = 1
    Cobb500 = 2
    Cobb700 = 3
    Ross308 = 4
    Ross708 = 5
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    None = 6
    CURVE_MODE = Custom
    Off = None
End Enum
