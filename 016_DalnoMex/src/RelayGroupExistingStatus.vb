''' <summary>
''' Group_Exist is 0, so an unset status reads as existing.
''' </summary>
Public Enum RelayGroupExistingStatus As Integer
    Group_Exist
    Group_Not_Exist
End Enum
