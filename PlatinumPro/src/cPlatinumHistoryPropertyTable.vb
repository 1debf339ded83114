' Defines four property tables for the daily, alarm, event and history-view groups. Each differs
' from HistoryPropertyBaseTable only in the controller command it reads with and the table name it
' is saved under.
Imports SolnoLio
Imports DalnoMex

Public Class DailyHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    ''' <summary>
    ''' The base constructor runs first, and then the command ID and name replace whatever it set.
    ''' </summary>
    Sub New()
        MyBase.New()
        'Make sure that the parameters are saved on the database correctly
        Me.m_intTableCommandID = Command_Read_Daily_Group_COMM
        m_strTableName = "DailyTablesProperty"
    End Sub

End Class

Public Class AlarmHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Sub New()
        MyBase.New()

        Me.m_intTableCommandID = Command_Read_Alarm_Group_COMM
        m_strTableName = "AlarmTableProperty"
    End Sub

End Class

Public Class EventHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Sub New()
        MyBase.New()

        Me.m_intTableCommandID = Command_Read_Event_Group_COMM
        m_strTableName = "EventTableProperty"
    End Sub

End Class

Public Class HistoryViewHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Sub New()
        MyBase.New()

        Me.m_intTableCommandID = Command_Read_History_Group_COMM
        m_strTableName = "HistoryViewTableProperty"
    End Sub

End Class
