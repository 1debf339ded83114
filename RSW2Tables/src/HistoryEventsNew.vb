' Events history tables that reuse the record flow of HistoryAlarmsNew and HistoryAlarmsNewBro,
' changing the table name, command ID, date column, property table and message source. Each
' InitializeTable lets the base build its alarm table first, then rebuilds the column list and
' calls CreateHistoryDBTable again, so the base setup is done and then replaced.
Imports DalnoMex
Imports SolnoLio
Public Class HistoryEventsNew

    Inherits HistoryAlarmsNew

    ''' <summary>
    ''' Runs after the base constructor and replaces its "Alarms" name and command ID 39.
    ''' </summary>
    Public Sub New()
        m_strTableName = "Events"
        m_intTableCommandID = 37
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The base's alarm columns are thrown away; the list is rebuilt with RecordIndex and the
        ' event columns, then the record size and property table are set again for the events
        ' layout.
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.Add("RecordIndex")
        m_strListDBTableColumnsNames.AddRange(New String() {"#", "Event_Message", "Event_Time", "Events_EventDate"})

        m_objHistoryRecord = New Message_Struct()
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        IsHistoryTable = True

        m_objPropertyTable = CreateObjectReference(GetType(HistoryEventsIndexesNew).Name, False, True)
    End Sub

    Protected Overrides Sub InitNewRecordFields()
        m_objTableRecordToAdd("Event_Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.TIME)
        ' The date goes to Events_EventDate, which takes the place of Alarms_AlarmDate in this
        ' layout.
        m_objTableRecordToAdd("Events_EventDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DAT)
    End Sub

    Protected Overrides Function GetMessage() As String
        ' Returns a key, not text: Str(12) yields " 12" with a leading space, and Trim drops it,
        ' giving "RSW2_His_Events12".
        Return "RSW2_His_Events" & Trim(Str(m_objQueueRecord.SourceCode))
    End Function

End Class

Public Class HistoryEventsNewBro

    Inherits HistoryAlarmsNewBro

    Public Sub New()
        m_strTableName = "Events"
        m_intTableCommandID = 37
    End Sub

    ''' <summary>
    ''' Like the Bro base, this returns True and leaves every MDT row, including GrowthDay, in
    ''' place.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryAlarmsNew", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.Add("RecordIndex")
        ' GrowthDay comes right after RecordIndex, matching the Bro record that CopyData reads
        ' with GrowthDay.
        m_strListDBTableColumnsNames.Add("GrowthDay")
        m_strListDBTableColumnsNames.AddRange(New String() {"#", "Event_Message", "Event_Time", "Events_EventDate"})

        ' Names the Bro structure explicitly; it is the same type the base class measures.
        m_objHistoryRecord = New HistoryAlarmsNewBro.Message_Struct()
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        IsHistoryTable = True

        m_objPropertyTable = CreateObjectReference(GetType(HistoryEventsIndexesNew).Name, False, True)
    End Sub

    Protected Overrides Sub InitNewRecordFields()
        m_objTableRecordToAdd("Event_Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.TIME)
        m_objTableRecordToAdd("Events_EventDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DAT)
    End Sub

    Protected Overrides Function GetMessage() As String
        Return "RSW2_His_Events" & Trim(Str(m_objQueueRecord.SourceCode))
    End Function

End Class
