''' <summary>
''' Line layouts numbered from 1: single line is 1, multi line is 2.
''' </summary>
Public Enum RFS6_TYPES As Byte
    RFS6_SINGLE_LINE = 1
    RFS6_MULTI_LINE
End Enum
