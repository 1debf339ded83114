''' <summary>
''' Implicit values run from DT_Char 0 to DT_Array 9. Reordering changes the Byte each type maps
''' to.
''' </summary>
Public Enum MDT_DataTypes As Byte
    DT_Char = 0
    DT_String
    DT_Number
    DT_Float
    DT_Boolean
    DT_Date
    DT_Time
    DT_DateTime
    DT_Range
    DT_Array
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    [ENUM] = 10
    [INTEGER] = 11
    NUMBER = 12
    REAL_DATA_TYPE_ID = 13
    [SINGLE] = 14
    [STRING] = 15
    TEMPLATE = 16
    Time = 17
End Enum
