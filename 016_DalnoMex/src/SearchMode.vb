''' <summary>
''' ClosedListSearch is 0 and is what an unset mode reads as.
''' </summary>
Public Enum SearchMode As Integer
    ClosedListSearch
    RangeSearch
End Enum
