''' <summary>
''' Now is 0 and is what an unset value reads as.
''' </summary>
Public Enum REFERENCE_TIME As Integer
    Now
    Midnight
    Noon
    Customize
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    HOURS = 4
End Enum
