' An abstract history table; the shown code adds no members to cHistoryTable.
Imports DalnoMex
Imports SolnoLio

Public MustInherit Class cSmartistoryTable
    Inherits cHistoryTable

End Class
