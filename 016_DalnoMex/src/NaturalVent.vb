''' <summary>
''' NO is 0, LEVEL is 1 and PROG is 2. An unset value reads as NO.
''' </summary>
Public Enum NaturalVent As Byte

    NO
    LEVEL
    PROG

End Enum
