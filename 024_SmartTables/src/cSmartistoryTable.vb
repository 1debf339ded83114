Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Adds nothing to cHistoryTable; it gives Smart history tables their own type.
''' </summary>
Public Class cSmartistoryTable
    Inherits cHistoryTable

End Class
