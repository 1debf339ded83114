''' <summary>
''' Starts at VER1 = 1, so an unset value of 0 matches no member. VER24 is the highest named.
''' </summary>
Public Enum Memory_Version As Integer

    VER0 = 0
    VER1 = 1
    VER2 = 2
    VER3 = 3
    VER4 = 4
    VER5 = 5
    VER6 = 6
    VER7 = 7
    VER8 = 8
    VER9 = 9
    VER10 = 10
    VER11 = 11
    VER12 = 12
    VER13 = 13
    VER14 = 14
    VER15 = 15
    VER16 = 16
    VER17 = 17
    VER18 = 18
    VER19 = 19
    VER20 = 20
    VER21 = 21
    VER22 = 22
    VER23 = 23
    VER24 = 24

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    V16_Version = VER16
    V17_Version = VER17
    V1_Version = VER1
    V4_Version = VER4
    ' The engine (ValbeTix) parses these names from text.
    Version_11 = VER11
    Version_33 = 33
End Enum
