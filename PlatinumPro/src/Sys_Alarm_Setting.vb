' Edits one alarm mode byte through a single grid row, with the key SysPar_Alarm_AdvAlarm in
' column 0 and the value in column 1. Grid edits pass through CheckValidation, which works on a
' copy of the previous table and mirrors accepted values into help_array. UpdateStruct or
' UpdateStructFromDataTable then store the value in AlarmMode, and CopyData places it at buffer
' offset 1 under command &H72.
Imports DalnoMex
Imports SolnoLio

Public Class Sys_Alarm_Setting : Inherits cPlatinumProTable

    Public _alarmMode As Byte

    Public Property AlarmMode() As Byte
        Get
            Return _alarmMode
        End Get
        Set(ByVal value As Byte)
            _alarmMode = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = &H72

        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ElementConverter(conv_buf, AlarmMode, data_direction, 1)
    End Sub

    ''' <summary>
    ''' One row of two columns: the key name and the mode value.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        UpdateDataGridVer(dg_table)
    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)
        dg_table.Item(0, 0) = "SysPar_Alarm_AdvAlarm"
        dg_table.Item(0, 1) = AlarmMode

        ' UpdateHelpArray is called after the cells are filled, so it sees the new value.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table)
    End Sub

    Private Sub UpdateStructVer(ByVal dg_table As datagridTable)
        AlarmMode = dg_table.Item(0, 1)
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_Alarm_AdvAlarm"
            ' The key cell uses row_num as passed; the value cell's row comes from
            ' increase(row_num), which also receives the caller's ByRef counter.
            .Item(increase(row_num), 1) = AlarmMode
        End With
    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        AlarmMode = GetValueFromGridByName(dg_table, "SysPar_Alarm_AdvAlarm")
    End Sub



    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim temp1 As Object = 0, temp2 As Object = 0
        Dim temp_str As String

        ' Changes go to a copy, so the caller's before-change table stays untouched; ErrorCode and
        ' ErrorMsg are reset because the result object is reused across calls.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' On a default-check failure the cell goes back to its help_array value and the result
        ' returns with ErrorCode still 0.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) =
                CType(help_array, Object(,))(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If

        ' Only the text before the first dot of column 0 picks the case, so a key like
        ' SysPar_Alarm_AdvAlarm.x still matches.
        temp_str = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split({"."c})(0)

        Select Case temp_str
            ' This key skips the range check; the edit is stored as typed.
            Case "SysPar_Alarm_AdvAlarm"
                If help_array IsNot Nothing Then
                    CType(help_array, Object(,))(row_num, col_num) = value
                End If

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult
        End Select

        ' Reached only for other keys; the bounds passed are both 0.
        If CheckMinMaxValue(value, temp1, temp2) = True Then
            If help_array IsNot Nothing Then
                CType(help_array, Object(,))(row_num, col_num) = value
            End If

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NumberIsNotValid
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) =
                    CType(help_array, Object(,))(row_num, col_num)
            End If
        End If

        Return m_objCheckValidationResult
    End Function

End Class
