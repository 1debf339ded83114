''' <summary>
''' No member is set explicitly, so UT_Temperature is 0. An unset unit therefore reads as
''' temperature, not as none.
''' </summary>
Public Enum MDT_UnitTypes As Byte
    UT_Temperature
    UT_Weight
    UT_Pressure
    UT_Length
    UT_Capacity
    UT_Number
    UT_Text
    UT_Date
    UT_Time
    UT_DateTime
    UT_Percent
    UT_OnOff
    UT_Volume
End Enum
