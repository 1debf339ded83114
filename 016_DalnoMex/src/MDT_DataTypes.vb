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
End Enum
