''' <summary>
''' Now is 0 and is what an unset value reads as.
''' </summary>
Public Enum REFERENCE_TIME As Integer
    Now
    Midnight
    Noon
    Customize
End Enum
