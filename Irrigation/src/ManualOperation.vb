' Exposes a fixed ten-byte manual-irrigation record as a two-column grid table, one value per row.
' CopyData moves the record to and from the shared conversion buffer,
' ConvertDataFromStructureToDataTable fills the grid, and UpdateStruct reads edits back before
' transmitting. PrepareMDT shapes the row metadata from the current record: it drops the message
' row, builds the filter list and locks rows. When the message row is dropped, every row index
' shifts up by one through RowsGap. CheckValidation and GetMinMaxValue use the same shifted
' indexes and help_array, which ConvertDataFromStructureToDataTable refreshes.
Imports System.Text
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManualOperation
    Inherits cIrrigationTable

    ''' <summary>
    ''' Field order here is the record layout; sizeof on this structure gives the record size used
    ''' in InitializeTable.
    ''' </summary>
    Private Structure ManualOperationData
        Dim irrigation As Byte
        Dim pause As Byte
        Dim sequence As Byte
        Dim valve As Byte
        Dim fert As Byte
        Dim valve_prg As Byte
        Dim valve_quantity As Byte
        Dim filter As Byte 'In case that irrigation=Cycle
        Dim filter_quantity As Byte
        Dim message As Byte
    End Structure
    Private m_structManualOperation As ManualOperationData

    ''' <summary>
    ''' Set to 1 in PrepareMDT when the message row is removed. Every index below is then read minus
    ''' this gap, so ValveRowIndex 5 addresses row 4.
    ''' </summary>
    Private RowsGap As Integer = 0
    ''' <summary>
    ''' Row positions assume the message row sits at row 0. Values fill rows 1 to 7 in the order
    ''' status, program sequence, pause, run time, valve, dosing and filter.
    ''' </summary>
    Private IrrigationStatusRowIndex As Integer = 1
    Private IrrigationProgramRowIndex As Integer = 2
    Private IrrigationPauseRowIndex As Integer = 3
    Private RunTimeRowIndex As Integer = 4
    Private ValveRowIndex As Integer = 5
    Private DosingProgramRowIndex As Integer = 6

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 66
        m_enumTableVersion = TableVersion.Version_1 'Vesion 2 is up to 127 cycles.
    End Sub

    Public ReadOnly Property Message() As String
        Get
            ' Appends the numeric code to a language key prefix, so code 3 yields
            ' "Manual_FailureMessage3".
            Return "Manual_FailureMessage" & m_structManualOperation.message
        End Get
    End Property

    Public ReadOnly Property Irrigation_Status() As String
        Get
            Return Utilities.LANG_KEY_ON_OFF(m_structManualOperation.irrigation)
        End Get
    End Property

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            ' A zero message code means no failure text, so its row is dropped and the remaining
            ' rows move up one place.
            If m_structManualOperation.message = 0 Then
                RemoveRowMDTByFieldName("Manual_Message")
                RowsGap = 1
            End If

            Dim dft_filter As String = GetConstStringByEnumAndLang(ConstStringType.EN, Utilities.CONST_STRING_ENUM_TYPES.TEXT_DEFAULT_FILTER_NAME)

            'Remove filter names if irrigation = 0 (Pause)
            If m_structManualOperation.filter_quantity = 0 Then
                RemoveRowMDTByFieldName("Irrigation_FilterToFlush")
            ElseIf m_structManualOperation.irrigation = 0 Then
                RemoveRowMDTByFieldName("Irrigation_FilterToFlush")
            Else
                ' The filter list is rebuilt as "name:value" pairs. 0 is none and 1 is all
                ' filters, and each filter is numbered from 2 up through cnt. With two filters and
                ' default name D the result is "LangKey_NONE:0;AllFilters:1;D1:2;D2:3".
                Dim row As DataRow = (From c In MetadataTable Where c("FieldName") = "Irrigation_FilterToFlush" Select c).FirstOrDefault()

                Dim itemList As Text.StringBuilder = New StringBuilder()
                Dim itemListLangKey As Text.StringBuilder = New StringBuilder()
                itemListLangKey.AppendFormat("<ListOfValues>")

                itemList.AppendFormat("LangKey_NONE:0;")
                itemList.AppendFormat("AllFilters:1;")

                itemListLangKey.AppendFormat("LangKey_NONE:AllFilters")

                Dim cnt As Byte = 2
                For i As Integer = 1 To m_structManualOperation.filter_quantity
                    Dim str As String = dft_filter & i
                    itemList.AppendFormat("{0}:{1};", str, GetIncrementValue(cnt))
                    itemListLangKey.AppendFormat(":{0}", str)
                Next
                ' Keeps the key text before "<ListOfValues>" and appends the rebuilt label list.
                ' If that marker is absent, IndexOf returns -1, Substring throws, and PrepareMDT
                ' returns False through the catch.
                Dim langStr As String = row("LangKey").ToString()
                langStr = langStr.Substring(0, langStr.IndexOf("<ListOfValues>"))

                ' Drops the trailing semicolon left by the last pair.
                itemList = itemList.Remove(itemList.Length - 1, 1)
                row("ListOfValues") = itemList.ToString
                row("LangKey") = langStr & itemListLangKey.ToString()
                row("MobileLangKey") = langStr & itemListLangKey.ToString()

            End If

            Dim r_irrigation_status As DataRow = MetadataTable.Rows(IrrigationStatusRowIndex - RowsGap)
            Dim r_program_seq As DataRow = MetadataTable.Rows(IrrigationProgramRowIndex - RowsGap)
            Dim r_run_time As DataRow = MetadataTable.Rows(RunTimeRowIndex - RowsGap)
            Dim r_valve_selection As DataRow = MetadataTable.Rows(ValveRowIndex - RowsGap)
            Dim r_pump_irrigation As DataRow = MetadataTable.Rows(DosingProgramRowIndex - RowsGap)

            'Disable modiffying value after starting irrigation
            If m_structManualOperation.irrigation = 0 Then
                r_irrigation_status("IsReadOnly") = "TRUE"
                r_run_time("IsReadOnly") = "FALSE"
                r_valve_selection("IsReadOnly") = "FALSE"
                r_pump_irrigation("IsReadOnly") = "FALSE"
                r_program_seq("IsReadOnly") = "FALSE"
            Else
                r_irrigation_status("IsReadOnly") = "FALSE"
                r_run_time("IsReadOnly") = "TRUE"
                r_valve_selection("IsReadOnly") = "TRUE"
                r_pump_irrigation("IsReadOnly") = "TRUE"
                r_program_seq("IsReadOnly") = "TRUE"
            End If
            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Must follow the base initialization. The table holds a single record, so the total data
        ' size equals the record size.
        struct_size = Utilities.sizeof(m_structManualOperation)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    ''' <summary>
    ''' The same call sequence serves both directions, so the order of these calls defines the byte
    ''' order in conv_buf. Reordering them would misread every field after the change.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structManualOperation.irrigation, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.pause, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.sequence, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.valve, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.fert, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.valve_prg, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.valve_quantity, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.filter, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.filter_quantity, data_direction, index)
        ElementConverterA(conv_buf, m_structManualOperation.message, data_direction, index)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Eight rows cover the message row plus the seven value rows. Values are always written to
        ' column 1.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 8
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim index As Integer = 0

        ' The message row is written only when a code is present, matching its removal in
        ' PrepareMDT. Otherwise the irrigation status lands in row 0.
        If m_structManualOperation.message > 0 Then
            dg_table.Item(GetIncrementValue(index), 1) = Message
        End If

        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.irrigation 'Irrigation_Status
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.sequence
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.pause
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.valve_prg
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.valve
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.fert
        dg_table.Item(GetIncrementValue(index), 1) = m_structManualOperation.filter

        ' Refreshes help_array from the grid, which CheckValidation uses as the last accepted
        ' value for each cell.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim index As Integer = 0
            ' Skips the message row so the reads line up with the rows written by
            ' ConvertDataFromStructureToDataTable.
            If m_structManualOperation.message > 0 Then
                index += 1
            End If

            ' The status value only chooses the branch below. It is never written into the
            ' irrigation field.
            Dim status As Integer = dg_table.Item(GetIncrementValue(index), 1)
            'irrigastion status =Stop?
            If m_structManualOperation.irrigation = 1 And status = 0 Then
                m_structManualOperation.sequence = 0
                index += 1
                m_structManualOperation.pause = dg_table.Item(GetIncrementValue(index), 1)
                m_structManualOperation.valve_prg = 0
                m_structManualOperation.valve = 0
                m_structManualOperation.fert = 0
                index += 3
                If m_structManualOperation.filter_quantity > 0 Then m_structManualOperation.filter = 0
            Else
                m_structManualOperation.sequence = dg_table.Item(GetIncrementValue(index), 1)
                m_structManualOperation.pause = dg_table.Item(GetIncrementValue(index), 1)
                m_structManualOperation.valve_prg = dg_table.Item(GetIncrementValue(index), 1)
                m_structManualOperation.valve = dg_table.Item(GetIncrementValue(index), 1)
                m_structManualOperation.fert = dg_table.Item(GetIncrementValue(index), 1)
                ' The filter row exists only when filters are present and irrigation is on,
                ' matching PrepareMDT, so the row is read only in that case.
                If m_structManualOperation.filter_quantity > 0 And m_structManualOperation.irrigation <> 0 Then
                    m_structManualOperation.filter = dg_table.Item(GetIncrementValue(index), 1)
                End If
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("Dosing Pump", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
            ' Any read or conversion failure is logged and marks the transmit as aborted instead
            ' of sending a partial record.
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim old_val As Object = 0
        Dim dosing_pump_by_program As Object = 0

        Dim MsgKey As String = "Irrigation_ManualOperation_Msg0"
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.OK Then
            Return m_objCheckValidationResult
        End If

        ' An empty value is reverted here. It also fails IsNumeric below, so the method returns
        ' with the old value restored.
        If value.ToString() = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        If Not CheckMinus(value) Or Not IsNumeric(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The value is accepted tentatively and then checked against the other rows. GetError
        ' reverts the cell if the check fails.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Select Case row_num
            ' Program sequence and the run time, valve and dosing settings exclude each other.
            ' Entering a program while the valve row holds 2 fails. The check looks only at the
            ' other rows' stored values, not at the new value.
            Case IrrigationProgramRowIndex - RowsGap
                If help_array(RunTimeRowIndex - RowsGap, col_num) > 0 Or _
                help_array(ValveRowIndex - RowsGap, col_num) > 0 Or _
                help_array(DosingProgramRowIndex - RowsGap, col_num) > 0 Then
                    Return GetError(row_num, col_num, MsgKey)
                End If
            Case RunTimeRowIndex - RowsGap To DosingProgramRowIndex - RowsGap
                If help_array(IrrigationProgramRowIndex - RowsGap, col_num) > 0 Then
                    Return GetError(row_num, col_num, MsgKey)
                End If
        End Select

        ' help_array stores only values that passed, so later cross-row checks see the accepted
        ' state.
        help_array(row_num, col_num) = value
        Return m_objCheckValidationResult

    End Function

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Every row except the valve row is left with 0 for both limits.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        If row_num = ValveRowIndex - RowsGap Then
            m_objNumricMinMaxValue.MinValue = 0
            ' A valve number may run from 0 up to the controller's reported valve count.
            m_objNumricMinMaxValue.MaxValue = m_structManualOperation.valve_quantity
        End If
        Return m_objNumricMinMaxValue
    End Function

    Private Function GetError(row_num As Integer, col_num As Integer, msg As String) As CheckValidationResult
        ' The cell is reset to its help_array value, and help_array is left unchanged, so the
        ' previous accepted value stays in effect.
        m_objCheckValidationResult.ErrorCode = -9999
        m_objCheckValidationResult.ErrorMsg = SetLanguageKey(msg, New List(Of String)())
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        Return m_objCheckValidationResult
    End Function
End Class
