''' <summary>
''' UN_KNOWN is 4, not 0, so an unset mode reads as SEXED.
''' </summary>
Public Enum ScaleMode As Byte
    SEXED = 0
    MIXED = 1
    FEMALE = 2
    MALE = 3
    UN_KNOWN = 4
End Enum
