' Turns blocks of fixed-size binary history records from conv_buf into DataTable rows for three
' history tables: feed conversion, alarms and events. CopyData walks the block record by record;
' FeedConversion writes each record to m_dtObjTableDB straight away, while HistoryAlarms and
' HistoryEvents put records on m_objRecordsQueue, and AddReceivedRecordToDB takes off one record
' per call. HistoryEvents reuses the alarm record layout and constructor, then replaces the
' command ID and name and drops IsActive. Before display, ConvertDataFromStructureToDataTable
' works on a copy of the table, removing internal columns and filling Message, so the stored table
' keeps the raw source codes.
Imports DalnoMex
Imports SolnoLio

Public Class FeedConversion : Inherits cPlatinumProHistoryTable

#Region "Private, Public Structures"

    ''' <summary>
    ''' Binary layout of one feed conversion record; CopyData reads the fields in this order, so the
    ''' field order must match the record layout in conv_buf.
    ''' </summary>
    Private Structure FeedConversion_Struct
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim BirdWeight As UShort
        Dim FeedConversion As Integer
        Dim DailyFeed As UInteger
    End Structure

#End Region

#Region "Public Methods"
    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Feed Conversion History"
        select_last_row = True
        m_intTableCommandID = 147
        m_objHistoryRecord = New FeedConversion_Struct

        ' The record size comes from the structure, so adding or resizing a field changes how far
        ' each record reaches into the block.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size

        m_strListDBTableColumnsNames.AddRange(New String() {"BirdWeight", "DailyFeed", "FeedConversion"})

        CreateHistoryDBTable()
        DisposeObject(m_objHistoryRecord)
    End Sub


#End Region

#Region "End"

#End Region

#Region "Private Methods"

#End Region

#Region "protected Methods"

    ''' <summary>
    ''' Each record is written to the table as soon as it is read; no queue is used here.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim index As Integer = 1


        For count_msgs = 0 To m_intNofRecordsInBlock - 1


            m_objHistoryRecord = New FeedConversion_Struct
            ' index is passed to every call and is stored after the loop, so the order of these
            ' calls must follow the record layout in conv_buf.
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.BirdWeight, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FeedConversion, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.DailyFeed, data_direction, index)
            ' After the loop this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            AddReceivedRecordToDB()
            DisposeObject(m_objHistoryRecord)
        Next
        ' Keeps the buffer position reached after the last record of the block.
        m_intHistoryIndex = index
    End Sub

    'Adds history record queued information message
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow


        m_objTableRecordToAdd("GrowthDay") = m_objHistoryRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objHistoryRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        ' BirdWeight arrives in thousandths before unit conversion, e.g. a raw 2500 becomes 2.5.
        m_objTableRecordToAdd("BirdWeight") = WeightToViewNoFormat(m_objHistoryRecord.BirdWeight / 1000)

        ' A raw -1 is stored as LANG_KEY_NA instead of a number; other values are in
        ' ten-thousandths, e.g. 15000 becomes 1.5.
        m_objTableRecordToAdd("FeedConversion") = IIf(m_objHistoryRecord.FeedConversion = -1, _
                                                LANG_KEY_NA, m_objHistoryRecord.FeedConversion / 10000)

        ' DailyFeed arrives in tenths: a raw 1234 becomes 123.4, is unit-converted, rounded to
        ' zero decimals and then truncated with Fix.
        m_objTableRecordToAdd("DailyFeed") = Fix(RoundNumber(WeightToViewNoFormat(m_objHistoryRecord.DailyFeed / 10), 0))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Protected Overrides Sub SaveHistoryTableDatabase()
    End Sub

    ''' <summary>
    ''' When the table has a RecordIndex column, it is left out of the column count.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        'setting table total rows
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

        'setting table total columns
        If m_dtObjTableDB.Columns.Contains("RecordIndex") Then
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
        Else
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
        End If
    End Sub
#End Region


End Class

#Region "Alarms"
Public Class HistoryAlarms : Inherits cPlatinumProHistoryTable

#Region "Private, Public Data Members"

    ''' <summary>
    ''' Same field order rules as the feed record; HistoryEvents reuses this layout as well.
    ''' </summary>
    Private Structure AlarmsHistoryData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim Source As UShort
        Dim State As UShort
        Dim Time As UInteger
    End Structure


    Private m_objAlarmLanguage As MyCol
    ''' <summary>
    ''' Set to True in InitializeTable once MemoryVersion is at least 27 and never set back; it is
    ''' passed to GetAlarmMessage.
    ''' </summary>
    Private MemoryFlag As Boolean

#End Region

#Region "End"

    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New AlarmsHistoryData
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        m_strTableName = "Alarms"
        ' The column list is cleared first, so only these seven columns are created for this
        ' table.
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange( _
            New String() {"RecordIndex", "GrowthDay", "Time", "Message", _
                          "IsActive", "MessageSource", "Code"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 87
        DisposeObject(m_objHistoryRecord)
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Plain wrapper over m_intCurrentPCIndex, which CopyData overwrites with the RecordIndex of
    ''' each record it reads.
    ''' </summary>
    Public Overrides Property PCTableIndex() As Long
        Get
            Return (m_intCurrentPCIndex)
        End Get
        Set(value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, _
                            Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'Create property table based on selected results
        DisposeObject(m_objPropertyTable)
        ' Any property table created by the base call is disposed before it is replaced.
        m_objPropertyTable = CreateObjectReference("AlarmHistoryPropertyTable")

        If MemoryVersion >= 27 Then MemoryFlag = True

    End Sub

    Public Overrides Sub LoadAlarmsFile(SelectedLanguage As Lang, FullFileName As String)
        Try
            m_objAlarmLanguage = New MyCol(SelectedLanguage)
            ' The result of Load_International_Msg replaces the object built on the line above.
            m_objAlarmLanguage = Utilities.Load_International_Msg(SelectedLanguage, FullFileName)
        Catch ex As Exception
            ' On any failure the error goes to the log file and the language object is disposed.
            Utilities.WriteErrorToFile("", "LoadAlarmsFile", 0, 0, ex.ToString(), 0, False)
            DisposeObject(m_objAlarmLanguage)
        End Try
    End Sub

    ''' <summary>
    ''' Records are only queued here; rows appear in the table as AddReceivedRecordToDB dequeues
    ''' them, one per call.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim index As Integer = 1

        For count_msgs = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New AlarmsHistoryData
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Source, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.State, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Time, data_direction, index)

            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
        m_intHistoryIndex = index
    End Sub

    'Adds history record queued information message
    Protected Overrides Sub AddReceivedRecordToDB()
        ' Returns without doing anything when the queue is empty or the dequeued entry is Nothing.
        If m_objRecordsQueue.Count = 0 Then Exit Sub

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        If IsNothing(m_objQueueRecord) Then Exit Sub

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow


        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_intListAddedIndexes.Add(Val(m_objQueueRecord.RecordIndex))

        m_objTableRecordToAdd("Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Time)

        'Save original Source message for proper pasing by controller constructor for controller messages
        m_objTableRecordToAdd("MessageSource") = m_objQueueRecord.Source
        ' Code and MessageSource both start as the raw Source; MessageSource is later replaced by
        ' a message and removed from the display copy, while Code stays as shown.
        m_objTableRecordToAdd("Code") = m_objQueueRecord.Source

        ' State is round-tripped through a string into Short, so a State above 32767 makes
        ' Short.Parse throw.
        Dim alarm_state = CType(Short.Parse(CStr(m_objQueueRecord.State)), AlarmState)

        'Consider only active Alarms
        If alarm_state = AlarmState.casActive OrElse alarm_state = AlarmState.casActiveAccepted Then
            m_objTableRecordToAdd("IsActive") = 1
        Else
            m_objTableRecordToAdd("IsActive") = 0 'new record is always unaccepted
        End If

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Works on a copy, so the stored table keeps RecordIndex, IsActive and MessageSource. Of the
    ''' seven columns, three are removed, so four remain: GrowthDay, Time, Message and Code.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                             SelectedLanguage As Lang)
        Dim dtConverted = m_dtObjTableDB.Copy
        dtConverted.Columns.Remove("RecordIndex")
        dtConverted.Columns.Remove("IsActive")

        For Each row As DataRow In dtConverted.Rows
            row("Message") = Utilities.GetAlarmMessage(row("MessageSource"), MemoryFlag)
        Next

        dtConverted.Columns.Remove("MessageSource")
        ' Counted after the removals, so it reflects the columns handed to dg_table.
        m_intTableTotalColumns = dtConverted.Columns.Count

        dg_table.CopyOverRows(dtConverted)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        'setting table total rows
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

        'setting table total columns
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base class is disposed first, then the alarm language object this class owns.
        MyBase.Dispose(disposing)
        DisposeObject(m_objAlarmLanguage)
    End Sub

#End Region

End Class 'cPlatinumProHistoryTablesAlarms

#End Region

#Region "Events"

'HistoryEvents
Public Class HistoryEvents : Inherits HistoryAlarms

#Region "Private, Public Data Members"

    Private m_listOfEvents As New List(Of UShort)


#End Region

#Region "End"

    ''' <summary>
    ''' The HistoryAlarms constructor runs first, so the table already exists with the alarm
    ''' columns; only the command ID and names change here.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 91
        m_strTableName = "Table Of Events"
        m_dtObjTableDB.TableName = m_strTableName
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, _
                            Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'Create property table based on selected results
        DisposeObject(m_objPropertyTable)
        m_objPropertyTable = CreateObjectReference("EventHistoryPropertyTable")
        ' Events have no active state, so IsActive is removed from the stored table when it is
        ' present.
        If m_dtObjTableDB.Columns.Contains("IsActive") Then
            m_dtObjTableDB.Columns.Remove("IsActive")
        End If
    End Sub

    'Adds history record queued information message
    Protected Overrides Sub AddReceivedRecordToDB()
        If m_objRecordsQueue.Count = 0 Then Exit Sub

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        If IsNothing(m_objQueueRecord) Then Exit Sub

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow


        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_intListAddedIndexes.Add(Val(m_objQueueRecord.RecordIndex))
        m_objTableRecordToAdd("Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Time)

        ' Neither Code nor IsActive is filled for events; Message is built later from
        ' MessageSource.
        m_objTableRecordToAdd("MessageSource") = m_objQueueRecord.Source

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                             SelectedLanguage As Lang)
        Dim dtConverted = m_dtObjTableDB.Copy
        dtConverted.Columns.Remove("RecordIndex")

        If MemoryVersion >= 24 Then
            For Each row As DataRow In dtConverted.Rows
                Dim msg_code As UShort
                ' Only the low byte is compared. For example, MessageSource 844 (0x34C) has low
                ' byte 76, which is in 75..79, so the high byte 3 gives "EvebtsLoadTableMessage3";
                ' 300 (0x12C) has low byte 44, so the whole value gives "PP_H_EventNew300".
                msg_code = row("MessageSource") >> 0 And &HFF
                If msg_code >= 75 AndAlso msg_code <= 79 Then
                    Dim msg_number = Trim(CStr((row("MessageSource") >> 8) And &HFF))
                    row("Message") = "EvebtsLoadTableMessage" & msg_number
                Else
                    row("Message") = "PP_H_EventNew" & Trim(Str(row("MessageSource")))
                End If
            Next
        Else
            ' When MemoryVersion is below 24, every message key is built from the full source
            ' value with the older prefix.
            For Each row As DataRow In dtConverted.Rows
                row("Message") = "PP_H_Event" & Trim(Str(row("MessageSource")))
            Next
        End If
        dtConverted.Columns.Remove("MessageSource")
        dg_table.CopyOverRows(dtConverted)
        m_intTableTotalColumns = dtConverted.Columns.Count
    End Sub

#End Region

End Class 'cPlatinumProHistoryTablesEvents

#End Region
