' Reads history indexes by giving the base history table its command ID.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryIndexes

    Inherits HistoryPropertyBaseTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = COMODO_MONITOR_COMMAND.READ_HISTORY_INDEXS
    End Sub

End Class
