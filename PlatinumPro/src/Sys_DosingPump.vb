' Holds one dosing-pump setting for table command 152 as a UInt16 and shows it as a single
' editable grid cell. CopyData moves the value between the controller buffer and the field in the
' requested direction. ConvertDataFromStructureToDataTable puts it in cell (0,1), and UpdateStruct
' reads the edited cell back. CheckValidation accepts edits only from 0 to 9999 on the DosingPump
' row and restores the previous value from help_array when it rejects one.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio.cVelvonoTable
Imports System.Math


Public Class Sys_DosingPump
    Inherits cPlatinumProTable
    Private DosingPump As UInt16
    Public Sub New()
        m_intTableCommandID = 152
        enable_send_to = True

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intElementsNumber As Integer = 1
        ' Uses the caller's direction, so the same call both loads and sends the value.
        ElementConverterA(conv_buf, DosingPump, data_direction, intElementsNumber)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' One row, with the value in column 1.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1


    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Sets the shown value before the help array is refreshed.
        dg_table.Item(0, 1) = DosingPump

        ' Keeps help_array in step with the shown value, so rejected edits can revert to it.
        MyBase.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' No rows are inserted here; the single value cell is filled by
    ''' ConvertDataFromStructureToDataTable.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' The cell is converted back to UInt16; validation keeps it within 0 to 9999.
        DosingPump = dg_table.Item(0, 1)
    End Sub
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Dim strValue As String
        ' The same bounds apply whatever row or column is asked for.
        m_objNumricMinMaxValue.MaxValue = 9999
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        strValue = CStr(dt_table.Rows(row_num).Item(0)).Split(".")(0)
        Return m_objNumricMinMaxValue
    End Function


    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim DoseOnTime As Object = 0
        Dim DoseOffTime As Object = 0
        Dim objNumricMinMaxValue As DalnoMex.NumricMinMaxValueObject = New DalnoMex.NumricMinMaxValueObject
        ' Edits are applied to a copy of the pre-change table, which is returned to the caller.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""
        ' A value failing the base check reverts to its previous value, with ErrorCode left at 0.
        If Not (MyBase.CheckDefaultValidation(value) = 0) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' The row label up to its first ".", so "DosingPump.1" gives "DosingPump".
        Dim strValue As String = CStr(TableDataBeforeChange.Rows(row_num).Item(0)).Split(".")(0)
        If strValue = "DosingPump" Then
            DoseOnTime = 9999
            DoseOffTime = 0
        End If
        ' Any other label leaves both bounds at 0. A value such as 12000 on the DosingPump row
        ' fails this check.
        If Not (CheckMinMaxValue(value, DoseOffTime, DoseOnTime)) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutOfRange
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If Not help_array Is Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If

            Return m_objCheckValidationResult
        End If


        If Not (help_array Is Nothing) Then
            ' The accepted value becomes the restore point for later rejected edits.
            help_array(row_num, col_num) = value

        End If
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Return m_objCheckValidationResult
    End Function
End Class
