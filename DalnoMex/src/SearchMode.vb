''' <summary>
''' ClosedListSearch is 0 and is what an unset mode reads as.
''' </summary>
Public Enum SearchMode As Integer
    ClosedListSearch
    RangeSearch
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    All = 2
    ByControllerList = 3
    ByHouseRange = 4
    Range = 5
End Enum
