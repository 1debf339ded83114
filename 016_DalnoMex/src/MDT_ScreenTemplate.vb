''' <summary>
''' There is no As clause, so this is Integer. Unknown is 0 and is what an unset value reads as.
''' </summary>
Public Enum MDT_ScreenTemplate
    Unknown = 0
    ST_MenuTable = 1
    ST_SetPointTable = 2
    ST_SubHeader = 3


End Enum
