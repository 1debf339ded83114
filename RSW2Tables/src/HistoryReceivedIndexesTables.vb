' Defines five history index tables that add no behaviour of their own. Each constructor only sets
' the command ID, and all reading and display logic comes from HistoryPropertyBaseTable.
Imports SolnoLio

Public Class HistoryFeedIndexes
    Inherits HistoryPropertyBaseTable

    Sub New()
        m_intTableCommandID = 30
    End Sub
End Class
Public Class HistorySilo1FillingIndexes
    Inherits HistoryPropertyBaseTable

    Sub New()
        m_intTableCommandID = 24
    End Sub
End Class
Public Class HistorySilo2FillingIndexes
    Inherits HistoryPropertyBaseTable

    Sub New()
        m_intTableCommandID = 25
    End Sub
End Class

Public Class HistoryAlarmIndexes
    Inherits HistoryPropertyBaseTable

    Sub New()
        m_intTableCommandID = 35
    End Sub
End Class
Public Class HistoryEventsIndexes
    Inherits HistoryPropertyBaseTable

    Sub New()
        m_intTableCommandID = 48
    End Sub

End Class
