''' <summary>
''' NO is 0, LEVEL is 1 and PROG is 2. An unset value reads as NO.
''' </summary>
Public Enum NaturalVent As Byte

    NO
    LEVEL
    PROG

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Direct_Natural = 3
    Exhaust = 4
    INLET_CURTAIN = 5
    Natural = 6
    OPEN_CURTAIN_AND_SIDE_VENTS = 7
    OPEN_ONLY_CURTAIN = 8
    TUNNEL_CURTAIN = 9
    Vacuum = 10
    WithBaseMinimumVent = 11
    WithoutBaseMinimumVent = 12
End Enum
