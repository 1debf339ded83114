''' <summary>
''' The property tables that the engine creates by name in this assembly: cIrrigationHistoryTable
''' asks for "DailyHistoryPropertyTable" before a history table sets its own, and HistoryAlarms
''' for "AlarmHistoryPropertyTable". The read commands follow the irrigation property reads
''' 193 to 197; 198 for the alarms history is taken as the next of that range.
''' </summary>
Public Class DailyHistoryPropertyTable
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 193
        m_strTableName = "DailyTablesProperty"
    End Sub
End Class

Public Class AlarmHistoryPropertyTable
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 198
        m_strTableName = "AlarmTableProperty"
    End Sub
End Class
