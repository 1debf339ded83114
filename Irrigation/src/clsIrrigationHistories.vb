' Two history tables, a system log and an events log, decode fixed-layout records from a received
' block buffer and show them as rows in a grid, with a small property table class paired to each.
' Each history constructor builds a seven-column table and measures the record size.
' InitializeTable then creates the paired property table, and LoadAlarmsFile loads a message
' collection. CopyData splits conv_buf into records and queues them. AddReceivedRecordToDB moves
' one queued record into the stored table per call. ConvertDataFromStructureToDataTable builds a
' display copy that has message text and drops the helper columns.
Imports DalnoMex
Imports SolnoLio


Public Class SystemLogHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Public Sub New()

        MyBase.New()

        ' Each property table class sets only a distinct command ID and table name over what the
        ' base constructor sets.
        m_intTableCommandID = 197
        m_strTableName = "SystemLogTableProperty"

    End Sub

End Class
Public Class HistorySystemLog
    Inherits cIrrigationHistoryTable

    ''' <summary>
    ''' CopyData reads these fields in declaration order, four bytes and then two UIntegers.
    ''' Reordering or resizing a field changes how each record is cut from the buffer, and it also
    ''' changes struct_size, which becomes m_intRecordSize.
    ''' </summary>
    Private Structure SystemLogHistoryRecordData
        Dim Day As Byte
        Dim Month As Byte
        Dim Code As Byte
        Dim ParameterNum As Byte
        Dim Time As UInteger
        Dim RecordIndex As UInteger
    End Structure
    Private m_objAlarmLanguage As MyCol


    ''' <summary>
    ''' This holds the RecordIndex of the last record that CopyData decoded.
    ''' </summary>
    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property

    Public Sub New()

        MyBase.New()

        _ShowColumnsHeader = True

        m_objHistoryRecord = New SystemLogHistoryRecordData
        ' A temporary instance is created only so its size can be measured. It is disposed at the
        ' end of the constructor.
        struct_size = sizeof(m_objHistoryRecord)

        m_strTableName = "SystemLog"

        m_strListDBTableColumnsNames.Clear()
        ' Message starts empty and is filled only in the display copy. Code, Day and ParameterNum
        ' are kept in the stored table but removed before display.
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Message", "Date", "Time", "Code", "Day", "ParameterNum"})
        ' This is called only after the column list has been replaced, so the table follows the
        ' list above.
        CreateHistoryDBTable()

        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 121

        DisposeObject(m_objHistoryRecord)

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The property table made by the base call is disposed before it is replaced, so the
        ' earlier reference is not left undisposed.
        DisposeObject(m_objPropertyTable)
        m_objPropertyTable = CreateObjectReference("SystemLogHistoryPropertyTable", False, True)

    End Sub


    Public Overrides Sub LoadAlarmsFile(ByVal SelectedLanguage As Lang, ByVal FullFileName As String)

        Try

            m_objAlarmLanguage = New MyCol(SelectedLanguage)

            ' The instance built on the previous line is replaced by the loaded collection.
            m_objAlarmLanguage = Load_International_Msg(SelectedLanguage, FullFileName)

        Catch ex As Exception

            ' A failure is logged and the collection is disposed instead of rethrowing, so the
            ' caller carries on without messages.
            WriteErrorToFile("", "LoadAlarmsFile", 0, 0, ex.ToString, 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)

            DisposeObject(m_objAlarmLanguage)

        End Try


    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_record_a_index As Integer = 1

        ' If m_intNofRecordsInBlock is zero, the loop does nothing, the queue stays unchanged and
        ' m_intHistoryIndex is set to 1.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New SystemLogHistoryRecordData()

            ' The position is passed to every converter call in turn, and each field is read from
            ' where the previous one ended.
            ElementConverterA(conv_buf, m_objHistoryRecord.Day, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.Month, data_direction, int_record_a_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Code, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.ParameterNum, data_direction, int_record_a_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Time, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_record_a_index)


            ' After the loop, this is the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            DisposeObject(m_objHistoryRecord)

        Next

        ' This stores the buffer position reached after the last field of the last record.
        m_intHistoryIndex = int_record_a_index

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        ' An empty queue, or a Nothing entry, adds no row, so callers can call this repeatedly
        ' until the queue is drained.
        If m_objRecordsQueue.Count = 0 Then Exit Sub

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        If m_objQueueRecord Is Nothing Then Exit Sub


        m_objTableRecordToAdd = m_dtObjTableDB.NewRow


        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd.Item("Day") = m_objQueueRecord.Day


        ' The index is also kept in m_intListAddedIndexes alongside the new row.
        m_intListAddedIndexes.Add(Val(m_objQueueRecord.RecordIndex))

        ' MonthName gives the month's full name, so Day 5 and Month 3 give "5/March" under an
        ' English culture.
        m_objTableRecordToAdd.Item("Date") = m_objQueueRecord.Day & "/" & MonthName(m_objQueueRecord.Month)
        ' Time is stored as a count of seconds and is turned into display text by
        ' FromSecondsToHHMM.
        m_objTableRecordToAdd.Item("Time") = FromSecondsToHHMM(m_objQueueRecord.Time)

        m_objTableRecordToAdd.Item("Code") = m_objQueueRecord.Code
        m_objTableRecordToAdd.Item("ParameterNum") = m_objQueueRecord.ParameterNum

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim temp_table As DataTable

        ' Working on a copy leaves the stored table with all seven columns, which
        ' SetRowsAndColsNum still counts.
        temp_table = m_dtObjTableDB.Copy

        ' Day is removed at once. Code and ParameterNum are removed only after the loop, because
        ' the loop reads both to build each message.
        temp_table.Columns.Remove("Day")

        For Each row As DataRow In temp_table.Rows

            row.Item("Message") = GetEventMessage(CInt(row.Item("Code")), CInt(row.Item("ParameterNum")))

        Next

        temp_table.Columns.Remove("ParameterNum")
        temp_table.Columns.Remove("Code")

        ' This is 7 − 3 = 4 columns (RecordIndex, Message, Date, Time), which replaces the seven
        ' counted by SetRowsAndColsNum.
        m_intTableTotalColumns = temp_table.Columns.Count

        dg_table.CopyOverRows(temp_table)


    End Sub

    Public Overrides Sub SetRowsAndColsNum()


        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        ' This counts the stored table, so it gives seven columns including the hidden ones.
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count

    End Sub


    'IDisposable
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The base class is disposed first, and then the message collection this class loaded.
        MyBase.Dispose(disposing)

        DisposeObject(m_objAlarmLanguage)


    End Sub

End Class
Public Class UncompletedIrrigationHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 194
        m_strTableName = "UncompletedIrrigationHistoryPropertyTable"
    End Sub

End Class
Public Class EventsLogHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 195
        m_strTableName = "EventsLogTableProperty"
    End Sub

End Class
''' <summary>
''' This works the same way as HistorySystemLog. It differs only in its table name, command ID and
''' paired property table.
''' </summary>
Public Class HistoryEventsLog
    Inherits cIrrigationHistoryTable

    Private Structure EventsLogHistoryRecordData
        Dim Day As Byte
        Dim Month As Byte
        Dim Code As Byte
        Dim ParameterNum As Byte
        Dim Time As UInteger
        Dim RecordIndex As UInteger
    End Structure
    Private m_objAlarmLanguage As MyCol

    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property

    Public Sub New()

        MyBase.New()

        _ShowColumnsHeader = True

        m_objHistoryRecord = New EventsLogHistoryRecordData
        ' The size comes from a record with the same layout as the system log, so both tables
        ' split blocks the same way.
        struct_size = sizeof(m_objHistoryRecord)

        m_strTableName = "EventsLog"

        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Message", "Date", "Time", "Code", "Day", "ParameterNum"})
        CreateHistoryDBTable()

        select_last_row = True
        m_intRecordSize = struct_size
        ' This is the command ID for the events log. Its property table uses 195.
        m_intTableCommandID = 80

        DisposeObject(m_objHistoryRecord)

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        DisposeObject(m_objPropertyTable)
        ' The name passed here must match the EventsLogHistoryPropertyTable class above.
        m_objPropertyTable = CreateObjectReference("EventsLogHistoryPropertyTable", False, True)

    End Sub


    Public Overrides Sub LoadAlarmsFile(ByVal SelectedLanguage As Lang, ByVal FullFileName As String)

        Try

            m_objAlarmLanguage = New MyCol(SelectedLanguage)

            m_objAlarmLanguage = Load_International_Msg(SelectedLanguage, FullFileName)

        Catch ex As Exception

            WriteErrorToFile("", "LoadAlarmsFile", 0, 0, ex.ToString, 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)

            DisposeObject(m_objAlarmLanguage)

        End Try


    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_record_a_index As Integer = 1

        ' Each pass decodes one record of struct_size bytes and queues it. m_intCurrentPCIndex
        ' ends at the last RecordIndex in the block.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New EventsLogHistoryRecordData()

            ElementConverterA(conv_buf, m_objHistoryRecord.Day, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.Month, data_direction, int_record_a_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Code, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.ParameterNum, data_direction, int_record_a_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Time, data_direction, int_record_a_index)

            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_record_a_index)


            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            DisposeObject(m_objHistoryRecord)

        Next

        m_intHistoryIndex = int_record_a_index


    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        If m_objRecordsQueue.Count = 0 Then Exit Sub

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        ' A record taken from the queue is not returned to it, even if adding it fails later.
        If m_objQueueRecord Is Nothing Then Exit Sub


        m_objTableRecordToAdd = m_dtObjTableDB.NewRow


        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd.Item("Day") = m_objQueueRecord.Day


        m_intListAddedIndexes.Add(Val(m_objQueueRecord.RecordIndex))

        m_objTableRecordToAdd.Item("Date") = m_objQueueRecord.Day & "/" & MonthName(m_objQueueRecord.Month)
        m_objTableRecordToAdd.Item("Time") = FromSecondsToHHMM(m_objQueueRecord.Time)

        m_objTableRecordToAdd.Item("Code") = m_objQueueRecord.Code
        m_objTableRecordToAdd.Item("ParameterNum") = m_objQueueRecord.ParameterNum

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim temp_table As DataTable

        temp_table = m_dtObjTableDB.Copy

        temp_table.Columns.Remove("Day")

        For Each row As DataRow In temp_table.Rows

            ' Message text is built from each row's Code and ParameterNum before those columns are
            ' dropped.
            row.Item("Message") = GetEventMessage(CInt(row.Item("Code")), CInt(row.Item("ParameterNum")))

        Next

        temp_table.Columns.Remove("ParameterNum")
        temp_table.Columns.Remove("Code")

        m_intTableTotalColumns = temp_table.Columns.Count

        ' Only the trimmed copy reaches the grid. The stored table keeps its hidden columns for
        ' later conversions.
        dg_table.CopyOverRows(temp_table)


    End Sub

    Public Overrides Sub SetRowsAndColsNum()


        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count

    End Sub


    'IDisposable
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)

        ' The message collection is disposed after the base class, as in HistorySystemLog.
        DisposeObject(m_objAlarmLanguage)


    End Sub


End Class
