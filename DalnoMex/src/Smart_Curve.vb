''' <summary>
''' Zero-based, so Curve_1 is 0 and Curve_3 is 2.
''' </summary>
Public Enum Smart_Curve
    Curve_1 = 0
    Curve_2 = 1
    Curve_3 = 2
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Day_0_1 = 3
    Day_0_1_2_3 = 4
    Exponential = Three_Set_Points_No_KFactor
    Linear = Two_Set_Points_Kfactor
    None = 7
    [Nothing] = One_Set_Poinat_With_Kfactor
    One_Set_Poinat_With_Kfactor = 9
    Three_Set_Points_No_KFactor = 10
    Two_Set_Points_Kfactor = 11
End Enum
