''' <summary>
''' Starts at GP = 1, so 0 names no type.
''' </summary>
Public Enum RSW2_TYPES As Byte
    GP = 1
    BROILER
    PIG
    BREEDER
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    eant = 5
    Plus = 6
    Standard = 7
    Tunnel = 8
    Y1500 = 9
End Enum
