''' <summary>
''' Zero-based, so Curve_1 is 0 and Curve_3 is 2.
''' </summary>
Public Enum Smart_Curve
    Curve_1 = 0
    Curve_2 = 1
    Curve_3 = 2
End Enum
