''' <summary>
''' Starts at GP = 1, so 0 names no type.
''' </summary>
Public Enum RSW2_TYPES As Byte
    GP = 1
    BROILER
    PIG
    BREEDER
End Enum
