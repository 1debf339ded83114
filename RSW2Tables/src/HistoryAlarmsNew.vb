' Unpacks blocks of fixed-layout alarm history records from the shared conversion buffer into a
' queue, then turns each queued record into a row of the history DataTable. CopyData fills
' m_objRecordsQueue one record per loop pass and tracks the next expected index in
' m_intCurrentPCIndex. AddReceivedRecordToDB then dequeues one record, fills a row through the
' overridable GetMessage and InitNewRecordFields, and adds it. InitializeTable must run first,
' because it sets the column list, record size and table that those steps use. HistoryAlarmsNewBro
' repeats the pattern but also reads and shows the GrowthDay field.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryAlarmsNew
    Inherits cRSWHistoryTable
    Protected m_intOffset As Integer
    Protected m_objAlarmLanguage As MyCol

    ''' <summary>
    ''' The size of a new instance becomes m_intRecordSize in InitializeTable, so adding, removing
    ''' or reordering fields changes the record size the base class works with.
    ''' </summary>
    Public Structure Message_Struct
        Public RecordIndex As UShort
        Public SourceCode As UShort
        Public GrowthDay As UShort
        Public Clock As UInt32
    End Structure

    ''' <summary>
    ''' Subclasses such as HistoryEventsNew run this body first and then replace the table name and
    ''' command ID in their own constructors.
    ''' </summary>
    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Alarms"

        select_last_row = True

        m_intTableCommandID = 39
    End Sub

    Public Overrides Property PCTableIndex As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        ' The base call builds the starting column list, so GrowthDay can only be removed after
        ' it; the four display columns are then appended, and CreateHistoryDBTable is called once
        ' the column list and struct_size are in place.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strListDBTableColumnsNames.Remove("GrowthDay")
        m_strListDBTableColumnsNames.AddRange(New String() {"#", "Event_Message", "Event_Time", "Alarms_AlarmDate"})

        m_objHistoryRecord = New Message_Struct()
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        IsHistoryTable = True

        m_objPropertyTable = CreateObjectReference(GetType(HistoryAlarmIndexesNew).Name, False, True)

    End Sub

    ''' <summary>
    ''' Drops the GrowthDay row from the MDT so the alarms view has no GrowthDay entry; any
    ''' exception is logged and reported as False instead of being thrown.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            RemoveRowMDTByFieldName("GrowthDay")
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryAlarmsNew", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim buf_offset As Short = 1

        Try
            ' Each pass reads one record; with m_intNofRecordsInBlock at 0 nothing is enqueued.
            For i As Integer = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New Message_Struct()
                ' The same buf_offset variable goes to every conversion, in the order RecordIndex,
                ' SourceCode, Clock, so these calls must follow the field order in the buffer;
                ' GrowthDay is not read in this class.
                ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, buf_offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.SourceCode, data_direction, buf_offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, buf_offset, IsBigEndian)

                ' A record that carries the expected index moves the expected index one past it;
                ' any other record makes it jump to that record's index. For example, expected 5
                ' with record 5 gives 6, and expected 5 with record 9 gives 9. The +1 is done as
                ' Integer, so 65535 becomes 65536 instead of wrapping.
                m_intCurrentPCIndex = If(m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex, m_objHistoryRecord.RecordIndex + 1, m_objHistoryRecord.RecordIndex)
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            ' Records enqueued before the failure stay in the queue; only the current one is
            ' released before the exception is rethrown.
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Fixed at four to match the four display columns added in InitializeTable; the row count
        ' is read from the DataTable each time.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Consumes one queued record per call; the record and the new row are kept in fields
        ' because GetMessage and InitNewRecordFields read them from there, so both must be set
        ' before those calls.
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' The same index is also noted in m_intListAddedIndexes, converted back through Val from
        ' the row value.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        m_objTableRecordToAdd("#") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd("Event_Message") = GetMessage()

        InitNewRecordFields()

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Overridable hook: alarms look up text from SourceCode, while the event subclasses build a
    ''' key instead.
    ''' </summary>
    Protected Overridable Function GetMessage() As String
        Return Utilities.GetAlarmMessage(m_objQueueRecord.SourceCode)
    End Function

    Protected Overridable Sub InitNewRecordFields()
        ' Both columns come from the one Clock value, split into its time part here and its date
        ' part below.
        m_objTableRecordToAdd("Event_Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.TIME)
        m_objTableRecordToAdd("Alarms_AlarmDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DAT)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Base cleanup runs first, then the alarm language collection is released.
        MyBase.Dispose(disposing)
        DisposeObject(m_objAlarmLanguage)
    End Sub

End Class

''' <summary>
''' Same flow as HistoryAlarmsNew, except that GrowthDay stays in the column list, is read from the
''' buffer and is written to its own column, which gives five columns.
''' </summary>
Public Class HistoryAlarmsNewBro
    Inherits cRSWHistoryTable
    Protected m_intOffset As Integer
    Protected m_objAlarmLanguage As MyCol

    Public Structure Message_Struct
        Public RecordIndex As UShort
        Public SourceCode As UShort
        Public GrowthDay As UShort
        Public Clock As UInt32
    End Structure

    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Alarms"

        select_last_row = True

        m_intTableCommandID = 39
    End Sub

    Public Overrides Property PCTableIndex As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strListDBTableColumnsNames.AddRange(New String() {"#", "Event_Message", "Event_Time", "Alarms_AlarmDate"})
        m_objHistoryRecord = New Message_Struct()
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        IsHistoryTable = True

        m_objPropertyTable = CreateObjectReference(GetType(HistoryAlarmIndexesNew).Name, False, True)

    End Sub

    ''' <summary>
    ''' Leaves the MDT as it is, so the GrowthDay row stays visible.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryAlarmsNew", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim buf_offset As Short = 1

        Try
            For i As Integer = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New Message_Struct()
                ' Four conversions in buffer order, with GrowthDay read between SourceCode and
                ' Clock.
                ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, buf_offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.SourceCode, data_direction, buf_offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, buf_offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, buf_offset, IsBigEndian)

                m_intCurrentPCIndex = If(m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex, m_objHistoryRecord.RecordIndex + 1, m_objHistoryRecord.RecordIndex)
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The four display columns plus GrowthDay.
        m_intTableTotalColumns = 5
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        m_objTableRecordToAdd("#") = m_objQueueRecord.RecordIndex
        ' GrowthDay is copied straight into its own column; this is the one field the non-Bro
        ' class leaves out.
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("Event_Message") = GetMessage()

        InitNewRecordFields()

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Protected Overridable Function GetMessage() As String
        Return Utilities.GetAlarmMessage(m_objQueueRecord.SourceCode)
    End Function

    Protected Overridable Sub InitNewRecordFields()
        m_objTableRecordToAdd("Event_Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.TIME)
        m_objTableRecordToAdd("Alarms_AlarmDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DAT)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        DisposeObject(m_objAlarmLanguage)
    End Sub

End Class
