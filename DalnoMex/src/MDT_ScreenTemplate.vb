''' <summary>
''' There is no As clause, so this is Integer. Unknown is 0 and is what an unset value reads as.
''' </summary>
Public Enum MDT_ScreenTemplate
    Unknown = 0
    ST_MenuTable = 1
    ST_SetPointTable = 2
    ST_SubHeader = 3


    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Column_X_Screen_Template = 4
    [Default] = 5
    DevicesTable = 6
    Grid_YX_Screen_Template = 7
    Horizontal = 8
    MenuListTemplate = 9
    SetPointTemplate = 10
    Special_SplitViewTables_StirFans = 11
    SubHeaderTemplate = 12
    VentLevels = 13
End Enum
