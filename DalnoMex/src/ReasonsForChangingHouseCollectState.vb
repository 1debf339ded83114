''' <summary>
''' NONE is 0, removals are 1 and 2, additions are 3 through 6.
''' </summary>
Public Enum ReasonsForChangingHouseCollectState As Integer
    NONE
    Remove_ControllerNotFoundInScan
    Remove_ByUserFromCollectForm
    Add_ControllerReFoundInScan
    Add_ByUserFromCollectForm
    Add_NewConroller
    Add_ByDefault
End Enum
