' These classes are history tables that turn fixed-size controller records into DataTable rows.
' Each CopyData unpacks every record in a block from conv_buf into a struct, field by field, and
' queues it, leaving the PC index at the last record's index. AddReceivedRecordToDB later dequeues
' one record and writes it into a new row whose columns the constructor named. Subclasses keep the
' parent's layout and change only the table name and command ID, then call CreateHistoryDBTable
' again. The index classes only pick a command ID, and cRSWHistoryTable works out how many records
' remain and the byte offset of the next block.
Imports DalnoMex

Imports SolnoLio

Public Class HistorySiloFilling
    Inherits cHistoryTable
    Protected Const FEED_FILLING = 100
    ''' <summary>
    ''' Fields are declared in the same order CopyData reads them: Clock, then RecordIndex, Feed and
    ''' Inventory.
    ''' </summary>
    Protected Structure FeedFilling_Struct
        Public Clock As UInt32
        Public RecordIndex As UInt16
        Public Feed As Int16
        Public Inventory As Int16
    End Structure
    Protected m_intOffset As Int32

    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New FeedFilling_Struct

        ' The struct's measured size becomes m_intRecordSize, so adding or reordering fields
        ' changes how many bytes each record takes.
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        ' The column list is set before CreateHistoryDBTable runs, and AddReceivedRecordToDB
        ' writes to these names plus RecordIndex, so the two must agree.
        Me.m_strListDBTableColumnsNames.Remove("GrowthDay")
        Me.m_strListDBTableColumnsNames.AddRange({"Date", "Filling", "Inventory"})
        Me.m_strTableName = "Silo1 Filling"
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 26
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The added index is read back from the row with Val and recorded in
        ' m_intListAddedIndexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
        m_objTableRecordToAdd.Item("Date") = FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.Date_)
        ' The "0" format rounds to a whole number, so a converted weight of 12.6 is stored as
        ' "13".
        m_objTableRecordToAdd.Item("Filling") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Feed))
        m_objTableRecordToAdd.Item("Inventory") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Inventory))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DalnoMex.Utilities.DisposeObject(m_objQueueRecord)
        DalnoMex.Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' j is handed to every ElementConverter call and is never reset inside the loop, so each
    ''' record's fields continue from where the previous call left it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Int16
        Dim j As Int16
        j = 0

        Try

            ' When m_intNofRecordsInBlock is zero, the loop does not run and nothing is queued.
            For i = 0 To (m_intNofRecordsInBlock - 1)

                m_objHistoryRecord = New FeedFilling_Struct
                ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, j, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, j, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, j, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Inventory, data_direction, j, IsBigEndian)
                ' After the loop the PC index holds the index of the last record in the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)

            Next


        Catch ex As Exception
            ' Records queued before the failure stay in the queue, and the exception still reaches
            ' the caller.
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub
End Class
''' <summary>
''' The base constructor runs first and builds the Silo1 table; this one renames it, builds again
''' and uses command 27 instead of 26.
''' </summary>
Public Class HistorySilo2Filling
    Inherits HistorySiloFilling

    Public Sub New()


        m_strTableName = "Silo2 Filling"

        CreateHistoryDBTable()

        m_intTableCommandID = 27

    End Sub


End Class

Public Class HistoryAlarms
    Inherits cHistoryTable
    ''' <summary>
    ''' The alarm layout differs from the filling layout: RecordIndex and SourceCode come first and
    ''' Clock is last, and CopyData reads them in that order.
    ''' </summary>
    Public Structure Message_Struct
        Public RecordIndex As UInt16
        Public SourceCode As UInt16
        Public Clock As UInt32
    End Structure
    Protected m_intOffset As Int32
    Protected m_objAlarmLanguage As MyCol
    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New Message_Struct

        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        ' The instance exists only to be measured, so it is disposed right after struct_size is
        ' taken.
        DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)
        Me.m_strListDBTableColumnsNames.Remove("GrowthDay")
        Me.m_strListDBTableColumnsNames.AddRange({"#", "Message", "Time", "Date"})
        Me.m_strTableName = "Alarms"
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 39
    End Sub
    ''' <summary>
    ''' The value is read and written without conversion, and CopyData overwrites it with each
    ''' record's index.
    ''' </summary>
    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property
    Public Overrides Sub LoadAlarmsFile(ByVal SelectedLanguage As Lang,
                                ByVal FullFileName As String)
        Try
            m_objAlarmLanguage = New MyCol(SelectedLanguage)

            ' Whatever the loader returns replaces the collection made on the line before.
            m_objAlarmLanguage = Load_International_Msg(SelectedLanguage, FullFileName)

        Catch ex As Exception
            ' A failed load is logged and swallowed, and the collection is disposed rather than
            ' left half-filled.
            WriteErrorToFile("", "LoadAlarmsFile", 0, 0, ex.ToString)
            DisposeObject(m_objAlarmLanguage)
        End Try
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Int16
        Dim j As Int16
        j = 0

        Try

            For i = 0 To (m_intNofRecordsInBlock - 1)

                m_objHistoryRecord = New Message_Struct
                ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, j, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.SourceCode, data_direction, j, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, j, IsBigEndian)
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)
            Next


        Catch ex As Exception
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
        ' The "#" column repeats the record index for display.
        m_objTableRecordToAdd.Item("#") = m_objQueueRecord.RecordIndex
        ' The table name picks the message source: HistoryEvents sets "Events" and so takes the
        ' else branch.
        If m_strTableName = "Alarms" Then
            m_objTableRecordToAdd.Item("Message") = GetAlarmMessage(m_objQueueRecord.SourceCode)
        Else


            ' Str puts a leading space before positive numbers and Trim removes it, so source code
            ' 5 becomes "RSW2_His_Events5".
            m_objTableRecordToAdd.Item("Message") = "RSW2_His_Events" + Trim(Str(m_objQueueRecord.SourceCode))
        End If
        ' One clock value fills both the Time and the Date columns.
        m_objTableRecordToAdd.Item("Time") = FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.Time_)
        m_objTableRecordToAdd.Item("Date") = FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.Date_)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DalnoMex.Utilities.DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
    ''' <summary>
    ''' The base class is disposed before the alarm language collection.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        DisposeObject(m_objAlarmLanguage)

    End Sub
End Class
''' <summary>
''' HistoryEvents reuses the alarm record layout and columns, and differs only in name and command
''' ID 37.
''' </summary>
Public Class HistoryEvents
    Inherits HistoryAlarms

    Public Sub New()

        m_strTableName = "Events"

        CreateHistoryDBTable()

        m_intTableCommandID = 37

    End Sub


End Class

''' <summary>
''' Each of these index tables only selects a command ID for HistoryPropertyBaseTable.
''' </summary>
Public Class HistoryFeedIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_FEED_INDEXES
    End Sub
End Class

Public Class HistorySilo1FillingIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_SILO1_FILLING_INDEXES
    End Sub
End Class
Public Class HistorySilo2FillingIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_SILO2_FILLING_INDEXES
    End Sub
End Class
Public Class HistoryFeedWaterIndexesNewBro   'RSW
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_FEED_WATER_INDEXES
    End Sub
End Class
Public Class HistoryAlarmIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_ALARM_INDEXES
    End Sub
End Class
Public Class HistoryEventsIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = eTableCommands.CMD_GET_HISTORY_EVENTS_INDEXES
    End Sub


End Class
Public Class cRSWHistoryTable
    Inherits cHistoryTable

    ' The RSW2 variant, filled from the preferences' RSW2Type as cRSW2Table's.
    Protected m_enumRSW2Type As DalnoMex.RSW2_TYPES

    Public Property RSW2Type() As DalnoMex.RSW2_TYPES
        Get
            Return Me.m_enumRSW2Type
        End Get
        Set(ByVal value As DalnoMex.RSW2_TYPES)
            Me.m_enumRSW2Type = value
        End Set
    End Property

    ''' <summary>
    ''' The records still to read run from the PC's record index (0 when it holds none) up to the
    ''' controller's index; CopyData moves the PC index on by each record it takes.
    ''' </summary>
    Protected Overrides Sub CalculatedRecords()
        ' A negative PC index is treated as an empty PC, so counting starts from zero.
        If m_intCurrentPCIndex < 0 Then m_intCurrentPCIndex = 0
        ' With controller index 50 and PC index 20, 30 records remain; if the PC is ahead of the
        ' controller, Max gives 0.
        m_intTotalNofRecordsToComplete = CInt(Math.Max(0, m_intCurrentControllerIndex - m_intCurrentPCIndex))
        ' A nonzero total is kept, so later calls update only the remaining count.
        If m_intTotalNofRecords = 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        CalculateOffsetAndByteToRead()
    End Sub

    ''' <summary>
    ''' The PC index counts records: record n (from 1) starts at byte (n - 1) times the record size.
    ''' </summary>
    Protected Overrides Function NextBlockOffset() As Long
        ' With PC index 20 and a record size of 10, the next block starts at byte 200, where
        ' record 21 begins.
        Return m_intCurrentPCIndex * m_intRecordSize
    End Function

    ''' <summary>
    ''' The override is empty, so this class itself never turns queued records into rows.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub
End Class
