' Unpacks blocks of uncompleted-irrigation history records from the received message buffer, turns
' each one into a display row and hands the rows to a data grid. CopyData reads every record in
' the block into a fixed-layout structure, queues it and keeps the index of the latest one.
' AddReceivedRecordToDB then takes one queued record per call and formats its fields into a new
' row of the table built in the constructor. ConvertDataFromStructureToDataTable copies that table
' without its Day column into the grid.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Public Class HistoryUncompletedIrrigation
    Inherits cIrrigationHistoryTable

#Region " Const & Variables "

    ''' <summary>
    ''' CopyData reads the fields in exactly this order, and struct_size is taken from this
    ''' structure, so reordering or resizing a field changes both the record size and how every
    ''' later field in the block is read.
    ''' </summary>
    Private Structure UncompletedIrrigationHistoryRecordData
        Public condition As Byte
        Public plus As Byte
        Public prog_revers As Byte
        Public day As Byte
        Public month As Byte
        Public method As Byte
        Public program As Byte
        Public irrig_prog As Byte
        Public fert_prog As Byte
        Public valve As Byte
        ''' <summary>
        ''' Seconds of the day; AddReceivedRecordToDB shows it through FromSecondsToHHMM.
        ''' </summary>
        Public time As UShort
        Public index As UShort
        ''' <summary>
        ''' The by_time pair is shown when method is nonzero and the by_qty pair when it is zero, so
        ''' only one pair matters for a given record.
        ''' </summary>
        Public prog_by_time As UInteger
        Public left_by_time As UInteger
        Public prog_by_qty As Single
        Public left_by_qty As Single
    End Structure
    Private m_lstHeatersNotEmpty As List(Of Integer)
    Private m_intMaxTableTotalColumns As Integer = 0
    ''' <summary>
    ''' Index
    ''' </summary>
    ''' <remarks></remarks>
    Private RecordIndex As String = "RecordIndex"
    ''' <summary>
    ''' These strings are both the column names and the keys AddReceivedRecordToDB writes through;
    ''' the constructor's list fixes their order in the table.
    ''' </summary>
    Private DDate As String = "Date"
    ''' <summary>
    ''' Actual time saved for this action
    ''' </summary>
    ''' <remarks></remarks>
    Private Time As String = "Time"
    ''' <summary>
    ''' Program Number
    ''' </summary>
    ''' <remarks></remarks>
    Private ProgramNumber As String = "ProgramNumber"
    ''' <summary>
    ''' Valve Number
    ''' </summary>
    ''' <remarks></remarks>
    Private ValveNumber As String = "ValveNumber"
    Private RunNumber As String = "RunNumber"
    Private DoseProg As String = "DoseProg"
    Private ProgramQty As String = "ProgramQty"
    Private LeftQty As String = "LeftQty"
    ''' <summary>
    ''' Day is created as a column but is not filled from a record, and
    ''' ConvertDataFromStructureToDataTable removes it before the grid sees the rows.
    ''' </summary>
    Private Day As String = "Day"
#End Region

#Region " Properties "

    Public Overrides Property PCTableIndex() As Long
        Set(ByVal value As Long)
            ' CopyData writes this same field with each record's index, so after a block it holds
            ' the index of the last record read.
            m_intCurrentPCIndex = value
        End Set
        Get
            Return m_intCurrentPCIndex
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub New()
        MyBase.New()
        ' if we need that specific table coloumn header names to be displayed as column headers
        _ShowColumnsHeader = True

        'Create HistoryRecordObject
        m_objHistoryRecord = New UncompletedIrrigationHistoryRecordData()
        ' The size is measured from a structure instance before it is disposed below;
        ' m_intRecordSize later takes the same value.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_strTableName = "UncompletedIrrigation"

        'Set HistoryTable column names
        m_strListDBTableColumnsNames.Clear()
        ' RecordIndex comes first; the order here becomes the table's column order and so the
        ' grid's, minus Day.
        m_strListDBTableColumnsNames.AddRange(New String() {RecordIndex, DDate, Time, ProgramNumber, ValveNumber, _
                                                            RunNumber, DoseProg, _
                                                            ProgramQty, LeftQty, Day})
        'Create Table
        CreateHistoryDBTable()

        ' we want the ability to go to the last seen row
        select_last_row = True

        m_intRecordSize = struct_size

        m_intTableCommandID = 77

#If ((Not CF) And (Not ANDROID)) Then
        ' Runs only after struct_size has been measured, since the instance is not needed once the
        ' size is known.
        Utilities.DisposeObject(m_objHistoryRecord)
#End If
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Utilities.DisposeObject(m_objPropertyTable)
        ' The base call runs first, then its property table is disposed and replaced with the one
        ' for this table.
        m_objPropertyTable = CreateObjectReference("UncompletedIrrigationHistoryPropertyTable", False, True)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim i As Integer = 1

        ' The offset i is not reset between records, so each record starts where the previous one
        ' ended.
        For record_num As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New UncompletedIrrigationHistoryRecordData
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.condition, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.plus, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.prog_revers, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.day, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.month, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.method, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.program, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.irrig_prog, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.fert_prog, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.valve, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.time, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.index, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.prog_by_time, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.left_by_time, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.prog_by_qty, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.left_by_qty, data_direction, i)
            ' update the PCindex immediatly
            m_intCurrentPCIndex = m_objHistoryRecord.index

            ' Enqueue the HistoryRecordObject
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

#If ((Not CF) And (Not ANDROID)) Then
            ' The queue already holds the record, so the local reference is released here.
            Utilities.DisposeObject(m_objHistoryRecord)
#End If
        Next
        ' Keeps the offset reached after the last record of the block.
        m_intHistoryIndex = i
    End Sub

    ''' <summary>
    ''' No table-specific preparation is done; the function returns True.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("UncompletedIrrigationHistory", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' One call moves at most one queued record into the table; an empty queue or a Nothing entry
    ''' ends the call with no row added.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        If m_objRecordsQueue.Count = 0 Then Exit Sub
        ' is the list empty?
        If m_objRecordsQueue.Count = 0 Then
            Exit Sub
        End If
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        If m_objQueueRecord Is Nothing Then
            Exit Sub
        End If
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        ' update the raw records for the table use ("raw = the system lang code , for db use and sorting use")

        m_objTableRecordToAdd(RecordIndex) = m_objQueueRecord.index
        ' The index is also kept in the list of added indexes, alongside the row.
        m_intListAddedIndexes.Add(Val(m_objQueueRecord.index))
        ' No year is stored; for day 5 and month 3 the column reads "5/" followed by MonthName(3),
        ' the month's name in the current culture.
        m_objTableRecordToAdd(DDate) = m_objQueueRecord.day & "/" & MonthName(m_objQueueRecord.month)
        m_objTableRecordToAdd(Time) = Utilities.FromSecondsToHHMM(m_objQueueRecord.time)
        ' Program 4 with a nonzero condition shows as "4c", and with condition 0 as "4".
        m_objTableRecordToAdd(ProgramNumber) = getProgramMessage(m_objQueueRecord.program, m_objQueueRecord.condition)
        ' Valve 12 with a nonzero plus shows as "12+".
        m_objTableRecordToAdd(ValveNumber) = getValveMessage(m_objQueueRecord.valve, m_objQueueRecord.plus)
        m_objTableRecordToAdd(RunNumber) = m_objQueueRecord.irrig_prog
        m_objTableRecordToAdd(DoseProg) = m_objQueueRecord.fert_prog
        ' Both quantity columns follow the same method byte, so the planned and the remaining
        ' amount are always in the same unit, either time or water.
        m_objTableRecordToAdd(ProgramQty) = getProgramQuantity(m_objQueueRecord.method, m_objQueueRecord.prog_by_qty, m_objQueueRecord.prog_by_time)
        m_objTableRecordToAdd(LeftQty) = getProgramQuantity(m_objQueueRecord.method, m_objQueueRecord.left_by_qty, m_objQueueRecord.left_by_time)

        ' Add row to data table
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        ' dispose of the record
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The copy keeps Day in the stored table while the grid gets the table without it, so the
        ' column count here is one less than SetRowsAndColsNum reports.
        Dim res As DataTable = m_dtObjTableDB.Copy()
        res.Columns.Remove(Me.Day)
        m_intTableTotalColumns = res.Columns.Count
        dg_table.CopyOverRows(res)
    End Sub

    ''' <summary>
    ''' Counts the stored table, Day column included.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
    End Sub



    Private Function getProgramQuantity(ByVal method As Byte, ByVal qtyVal As Single, ByVal timeVal As UInteger) As String
        ' Any nonzero method byte selects the time format; only 0 selects the water quantity.
        If Convert.ToBoolean(Convert.ToInt16(method)) Then
            Return FromSecondsToHH99MM59SS(timeVal)
        End If
        Return FormattedWaterToView(qtyVal)
    End Function
    ''' <summary>
    ''' The valve byte arrives here converted to its decimal text, so 12 becomes "12" before any
    ''' suffix is added.
    ''' </summary>
    Private Function getValveMessage(ByVal valve_num As String, ByVal displayPlus As Byte) As String
        Dim status As String = valve_num
        If Convert.ToBoolean(Convert.ToInt16(displayPlus)) Then
            status = status & "+"
        End If
        Return status
    End Function
    Private Function getProgramMessage(ByVal program_number As String, ByVal displayC As Byte) As String
        Dim status As String = program_number
        ' As with the valve's plus flag, any nonzero byte adds the suffix.
        If Convert.ToBoolean(Convert.ToInt16(displayC)) Then
            status = status & "c"
        End If
        Return status
    End Function

#End Region

End Class
