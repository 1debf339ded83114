''' <summary>
''' Group_Exist is 0, so an unset status reads as existing.
''' </summary>
Public Enum RelayGroupExistingStatus As Integer
    Group_Exist
    Group_Not_Exist
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Read_NoUpdateDefaultMsgValue = 2
    Read_NoUpdateRemoveMsg = 3
End Enum
