Imports SolnoLio


''' <summary> class for accessing the HistoryHeater4 table in the DB </summary>
Public Class HistoryHeater4
    Inherits HistoryHeatersBaseClass

    Public Sub New()
        ' The command ID is the only thing that separates heaters 4, 5 and 6; all other behaviour
        ' comes from the shared base class.
        m_intTableCommandID = 81
    End Sub

End Class

''' <summary> class for accessing the HistoryHeater5 table in the DB </summary>
Public Class HistoryHeater5
    Inherits HistoryHeatersBaseClass

    Public Sub New()
        m_intTableCommandID = 82
    End Sub

End Class

''' <summary> class for accessing the HistoryHeater6 table in the DB </summary>
Public Class HistoryHeater6
    Inherits HistoryHeatersBaseClass

    Public Sub New()
        m_intTableCommandID = 83
    End Sub


End Class
