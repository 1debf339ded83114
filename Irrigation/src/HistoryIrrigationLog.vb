' Decodes blocks of irrigation log records received from the controller, stores each record as a
' formatted row in a history DataTable, and builds a display copy of that table. CopyData reads
' each record field by field from conv_buf into a new structure and queues it.
' AddReceivedRecordToDB takes one queued record per call, fills a row and updates
' TotalDosingChannels. PrepareMDT and ConvertDataFromStructureToDataTable drop the fertilizer
' columns past that channel count, so they depend on a record having been added first.
Imports DalnoMex
Imports SolnoLio
Imports ControllerConfiguration
Imports DevicesGroupsManager

Public Class HistoryIrrigationLog : Inherits cIrrigationHistoryTable


#Region "Class Variables"
    ''' <summary>
    ''' Number of fertilizer channels in each record; it fixes how many fert and fert_time values
    ''' CopyData reads and how many Fert columns exist.
    ''' </summary>
    Private Const QTY_FERTILIZER As Integer = 8
    ''' <summary>
    ''' Channel count copied from the most recently added record. While it is 0, PrepareMDT and
    ''' ConvertDataFromStructureToDataTable remove all eight Fert Qty and Time columns.
    ''' </summary>
    Private TotalDosingChannels As Integer = 0
    Private m_lstHeatersNotEmpty As List(Of Integer)
    Private m_intMaxTableTotalColumns As Integer = 0

    ''' <summary>
    ''' These strings are the DataTable column names; the constructor's column list and the row
    ''' indexers must use the same spellings.
    ''' </summary>
    Private RecordIndex As String = "RecordIndex"
    Private DDate As String = "Date"
    Private Time As String = "Time"
    Private Valve As String = "Valve"
    Private Reason As String = "Reason"
    Private Water As String = "Water"
    Private Duration As String = "Duration"
    Private Flow As String = "Flow"
    Private EC_Low As String = "EC_Low"
    Private EC_Avg As String = "EC_Avg"
    Private EC_High As String = "EC_High"
    Private PH_Low As String = "PH_Low"
    Private PH_Avg As String = "PH_Avg"
    Private PH_High As String = "PH_High"
    Private Day As String = "Day"
    Private Fert1_Qty As String = "Fert1_Qty"
    Private Fert2_Qty As String = "Fert2_Qty"
    Private Fert3_Qty As String = "Fert3_Qty"
    Private Fert4_Qty As String = "Fert4_Qty"
    Private Fert5_Qty As String = "Fert5_Qty"
    Private Fert6_Qty As String = "Fert6_Qty"
    Private Fert7_Qty As String = "Fert7_Qty"
    Private Fert8_Qty As String = "Fert8_Qty"
    Private Fert1_Time As String = "Fert1_Time"
    Private Fert2_Time As String = "Fert2_Time"
    Private Fert3_Time As String = "Fert3_Time"
    Private Fert4_Time As String = "Fert4_Time"
    Private Fert5_Time As String = "Fert5_Time"
    Private Fert6_Time As String = "Fert6_Time"
    Private Fert7_Time As String = "Fert7_Time"
    Private Fert8_Time As String = "Fert8_Time"
    Private Dosing_Chnl_Qty As String = "Dosing_Chnl_Qty"
    Private TimeBetweenIrrigation As String = "TimeBetweenIrrigation"
    ''' <summary>
    ''' Formatted with a 1-based channel number, e.g. 3 gives "Fert3_Qty", matching the fixed names
    ''' above.
    ''' </summary>
    Private FertQtyTemplate As String = "Fert{0}_Qty"
    Private FertTimeTemplate As String = "Fert{0}_Time"
#End Region
    ''' <summary>
    ''' The order of fields here does not set the wire layout; the order of ElementConverterA calls
    ''' in CopyData does.
    ''' </summary>
    Private Structure IrrigationLogHistoryRecordData
        Dim dosing_chnl_qty As Byte
        Dim day As Byte
        Dim month As Byte
        Dim time As UInt16
        Dim valve As UInt16
        Dim flow As Integer
        Dim ec_low As UInt16
        Dim ec_avg As UInt16
        Dim ec_high As UInt16
        Dim ph_low As UInt16
        Dim ph_avg As UInt16
        Dim ph_high As UInt16
        Dim reason As UInt16
        Dim irrLogIndex As UInt16
        Dim irrig_time As Integer
        Dim fert() As Single
        Dim water As Single
        Dim fert_time() As Single
        Dim rad_sum As Single
        Dim drain_pct As Single
        Dim drain_qty As Single
        Dim time_bet_irrig As UInt32
        ''' <summary>
        ''' ReDim takes the upper bound, so an argument of 7 gives 8 elements (0 to 7), one for each
        ''' of the QTY_FERTILIZER channels.
        ''' </summary>
        Public Sub New(ByVal Fert_Qty As Integer)
            ReDim fert(Fert_Qty)
            ReDim fert_time(Fert_Qty)
        End Sub
    End Structure

#Region "PropertiesData"
    ''' <summary>
    ''' Backed by m_intCurrentPCIndex, which CopyData sets to the irrLogIndex of the last record it
    ''' decodes.
    ''' </summary>
    Public Overrides Property PCTableIndex As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property


#End Region


    Public Sub New()

        _ShowColumnsHeader = True

        ' A temporary record is built only so its size can be measured; it is disposed at the end
        ' of the constructor.
        m_objHistoryRecord = New IrrigationLogHistoryRecordData(7)
        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        m_strTableName = "IrrigationLog"
        m_strListDBTableColumnsNames.Clear()
        ' The column list must exist before CreateHistoryDBTable runs. Day is listed but is
        ' removed again from the display copy.
        m_strListDBTableColumnsNames.AddRange(New String() {RecordIndex, DDate, Time, Valve, Reason, Water, Duration, Flow,
                                            EC_Low, EC_Avg, EC_High, PH_Low, PH_Avg, PH_High, Day, Fert1_Qty, Fert2_Qty, Fert3_Qty,
                                            Fert4_Qty, Fert5_Qty, Fert6_Qty, Fert7_Qty, Fert8_Qty, Fert1_Time,
                                            Fert2_Time, Fert3_Time, Fert4_Time, Fert5_Time, Fert6_Time, Fert7_Time, Fert8_Time, Dosing_Chnl_Qty, TimeBetweenIrrigation})

        CreateHistoryDBTable()
        select_last_row = True
        ' The record size that the base class works with comes from the measured structure size.
        m_intRecordSize = struct_size
        m_intTableCommandID = eCommandID.CI_GetLastIrrLog
        DisposeObject(m_objHistoryRecord)
    End Sub
    ''' <summary>
    ''' The base initialization runs first, and then any existing property table is disposed before
    ''' a new reference is created.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        DisposeObject(m_objPropertyTable)
        m_objPropertyTable = MyBase.CreateObjectReference("IrrigationLogHistoryPropertyTable", False, True)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim data_index As Integer = 1


        ' Each pass decodes one record, and the call order below is the exact field order within
        ' the block.
        For rec_cnt = 0 To m_intNofRecordsInBlock - 1

            ' A fresh structure is built for every record, so each queued entry gets its own fert
            ' and fert_time arrays instead of sharing them with the next record.
            m_objHistoryRecord = New IrrigationLogHistoryRecordData(7)

            ElementConverterA(conv_buf, m_objHistoryRecord.dosing_chnl_qty, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.day, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.month, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.time, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.valve, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.flow, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ec_low, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ec_avg, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ec_high, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ph_low, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ph_avg, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.ph_high, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.reason, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.irrLogIndex, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.irrig_time, data_direction, data_index)
            ' The layout is interleaved: eight fertilizer amounts, then water, then eight
            ' fertilizer times.
            For indx = 0 To QTY_FERTILIZER - 1
                ElementConverterA(conv_buf, m_objHistoryRecord.fert(indx), data_direction, data_index)
            Next
            ElementConverterA(conv_buf, m_objHistoryRecord.water, data_direction, data_index)
            For indx = 0 To QTY_FERTILIZER - 1
                ElementConverterA(conv_buf, m_objHistoryRecord.fert_time(indx), data_direction, data_index)
            Next
            ElementConverterA(conv_buf, m_objHistoryRecord.rad_sum, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.drain_pct, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.drain_qty, data_direction, data_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.time_bet_irrig, data_direction, data_index)
            ' After the loop this holds the index of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.irrLogIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
        ' The buffer position after the last decoded field is kept as the history index.
        m_intHistoryIndex = data_index
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Removes the layout rows of unused channels. With TotalDosingChannels = 3, i runs 3
            ' to 7 and removes Fert4 to Fert8; with 8 or more the loop does not run.
            For i As Integer = TotalDosingChannels To QTY_FERTILIZER - 1
                Me.RemoveRowMDTByFieldName(String.Format("HistoryIrrigationLog_Fert{0}_Qty", (i + 1).ToString))
                Me.RemoveRowMDTByFieldName(String.Format("HistoryIrrigationLog_Fert{0}_Time", (i + 1).ToString))
            Next
            Return True
        Catch ex As Exception
            ' Any failure is logged and reported as False to the caller.
            WriteErrorToFile("IrrigationLogHistory", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Turns one queued record into one DataTable row per call; the caller repeats it to drain the
    ''' queue.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        If m_objRecordsQueue.Count = 0 Then
            Exit Sub
        End If

        If m_objRecordsQueue.Count = 0 Then
            Exit Sub
        End If

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        ' A Nothing entry ends the call without adding a row.
        If m_objQueueRecord Is Nothing Then
            Exit Sub
        End If
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd(RecordIndex) = m_objQueueRecord.irrLogIndex
        ' The record index is also kept in the list of added indexes.
        m_intListAddedIndexes.Add(Val(m_objQueueRecord.irrLogIndex))
        ' Date is day plus month name, e.g. day 5 and month 3 give "5/March" in an English
        ' culture. MonthName throws for a month outside 1 to 13.
        m_objTableRecordToAdd(DDate) = m_objQueueRecord.day & "/" & MonthName(m_objQueueRecord.month)
        ' The time field is passed as a number of seconds and is shown as hours and minutes.
        m_objTableRecordToAdd(Time) = FromSecondsToHHMM(m_objQueueRecord.time)
        m_objTableRecordToAdd(Valve) = m_objQueueRecord.valve
        m_objTableRecordToAdd(Reason) = m_objQueueRecord.reason
        m_objTableRecordToAdd(Water) = IrrigationViewConverters.WaterToView(m_objQueueRecord.water)
        m_objTableRecordToAdd(Duration) = FromSecondsToHH99MM59SS(m_objQueueRecord.irrig_time)
        ' Flow is an Integer in the record, so it is converted with a different helper from the
        ' Single water value above.
        m_objTableRecordToAdd(Flow) = FormattedWaterToView(m_objQueueRecord.flow)
        m_objTableRecordToAdd(EC_Low) = ECPHToView_Int(m_objQueueRecord.ec_low)
        m_objTableRecordToAdd(EC_Avg) = ECPHToView_Int(m_objQueueRecord.ec_avg)
        m_objTableRecordToAdd(EC_High) = ECPHToView_Int(m_objQueueRecord.ec_high)
        m_objTableRecordToAdd(PH_Low) = ECPHToView_Int(m_objQueueRecord.ph_low)
        m_objTableRecordToAdd(PH_Avg) = ECPHToView_Int(m_objQueueRecord.ph_avg)
        m_objTableRecordToAdd(PH_High) = ECPHToView_Int(m_objQueueRecord.ph_high)
        m_objTableRecordToAdd(Dosing_Chnl_Qty) = m_objQueueRecord.dosing_chnl_qty
        m_objTableRecordToAdd(TimeBetweenIrrigation) = FromSecondsToHH99MM59SS(m_objQueueRecord.time_bet_irrig)
        ' The last added record decides how many channels PrepareMDT and the display copy keep.
        TotalDosingChannels = m_objQueueRecord.dosing_chnl_qty
        Dim nIndex As Integer
        Dim FertName As String
        ' All eight channels are stored even when fewer are in use; trimming happens only in the
        ' display copy.
        For i As Integer = 0 To QTY_FERTILIZER - 1
            FertName = String.Format(FertQtyTemplate, (i + 1).ToString)
            m_objTableRecordToAdd(FertName) = IrrigationViewConverters.WaterToView(m_objQueueRecord.fert(i))
            FertName = String.Format(FertTimeTemplate, (i + 1).ToString)
            nIndex = i
            m_objTableRecordToAdd(FertName) = FromSecondsToHH99MM59SS(m_objQueueRecord.fert_time(nIndex))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Works on a copy, so the stored table keeps every column while the view loses the hidden
    ''' ones.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim dt_new_table As DataTable = m_dtObjTableDB.Copy
        dt_new_table.Columns.Remove(Day)
        dt_new_table.Columns.Remove(TimeBetweenIrrigation)
        dt_new_table.Columns.Remove(Dosing_Chnl_Qty)
        For Each row As DataRow In dt_new_table.Rows
            ' The numeric reason code stored in the row is replaced by its language key, e.g. 3
            ' becomes "LangKey_RadSum".
            row(Reason) = GetReasonMessage(row(Reason))
        Next
        'Remove Unused Fert and Fert Time columns from the DataTable
        For i As Integer = TotalDosingChannels To QTY_FERTILIZER - 1
            ' The name is built from the 1-based channel number, e.g. i = 5 removes Fert6_Qty and
            ' Fert6_Time.
            dt_new_table.Columns.Remove(String.Format(FertQtyTemplate, (i + 1).ToString))
            dt_new_table.Columns.Remove(String.Format(FertTimeTemplate, (i + 1).ToString))
        Next
        ' The column count comes from the trimmed copy, whereas SetRowsAndColsNum counts the full
        ' stored table.
        m_intTableTotalColumns = dt_new_table.Columns.Count
        dg_table.CopyOverRows(dt_new_table)
    End Sub
    ''' <summary>
    ''' Row and column counts are read from the full stored table, including the columns that the
    ''' display copy hides.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
    End Sub

    ''' <summary>
    ''' Maps reason codes 0 to 8 to language key strings and any other value to "- - -". With no As
    ''' clause, the result is returned as Object.
    ''' </summary>
    Public Function GetReasonMessage(ByVal reason As Integer)
        Dim value As Object
        Select Case reason
            Case 0
                value = "LangKey_MainValve" 'MainValve
            Case 1
                value = "LangKey_MainProgram" 'MainProgram
            Case 2
                value = "LangKey_DryCont" 'DryCont
            Case 3
                value = "LangKey_RadSum" 'RadSum
            Case 4
                value = "LangKey_UncompProg" 'UncompProg
            Case 5
                value = "LangKey_TimeMin" 'TimeMin
            Case 6
                value = "LangKey_TimeMax" 'TimeMax
            Case 7
                value = "LangKey_VPDSum" 'VPDSum
            Case 8
                value = "LangKey_GenAnalogSensor" 'GenAnalog1
            Case Else
                value = "- - -"
        End Select
        Return value
    End Function

End Class
