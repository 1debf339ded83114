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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AirFlow = 13
    BulletCounter = 14
    CO2_PPM = 15
    M = 16
    None = 17
    NOT_DEFINED = 18
    Percent = 19
    PPM = 20
    Speed = 21
    Temperature = 22
    Time = 23
    UT_DATE_YMD = 24
    UT_DEVICEID = 25
    UT_HOUR = 26
    Volumes = 27
    Weight = 28
End Enum
