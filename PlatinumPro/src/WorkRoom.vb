' Holds the work room's on/off set points for two heaters and two fans, and moves them between a
' controller record and a grid. Each device is one grid row, with a label in column 0, its on
' value in column 1 and its off value in column 2. CopyData fills or reads the data object against
' conv_buf, and ConvertDataFromStructureToDataTable and UpdateStruct convert between that object
' and the grid. CheckValidation keeps each row's on/off gap and records accepted pairs in
' help_array. It also uses help_array to put back cells that fail default validation.
Imports SolnoLio
Imports DalnoMex
Imports Microsoft.VisualBasic

Public Class WorkRoom
    Inherits cPlatinumProTable
    ''' <summary>
    ''' A class rather than a structure, so it needs the New in the constructor before CopyData or
    ''' UpdateStruct touch its fields.
    ''' </summary>
    Private Class WorkRoomControlStructure
        Public Heater1_On As Single
        Public Heater1_Off As Single
        Public Heater2_On As Single
        Public Heater2_Off As Single
        Public Fan1_On As Single
        Public Fan1_Off As Single
        Public Fan2_On As Single
        Public Fan2_Off As Single
    End Class
    Dim m_objStruct As WorkRoomControlStructure
    Private Const ON_COL As Byte = 1
    Private Const OFF_COL As Byte = 2
    Private Const HEATER1_ROW As Byte = 0
    Private Const HEATER2_ROW As Byte = 1
    Private Const FAN1_ROW As Byte = 2
    Private Const FAN2_ROW As Byte = 3

    Public Sub New()
        m_intTableCommandID = 143
        m_objStruct = New WorkRoomControlStructure
        ' No record size is computed from the fields here; this flag is set in its place.
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' The shared iCounter, starting at 1, makes the call order the record layout: each
        ' device's on value is followed by its off value.
        Dim iCounter As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_objStruct.Heater1_On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Heater1_Off, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Heater2_On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Heater2_Off, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan1_On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan1_Off, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan2_On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan2_Off, data_direction, iCounter)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds a row label and columns 1 and 2 the on and off values, with one row per
        ' device.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Depends on SetRowsAndColsNum having set m_intTableTotalRows. With 4 rows the labels are
        ' WorkRoom0 to WorkRoom3; with 0 rows the loop does not run.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = String.Format("WorkRoom{0}", i)
        Next
        dg_table(HEATER1_ROW, ON_COL) = TempToView(m_objStruct.Heater1_On)
        dg_table(HEATER2_ROW, ON_COL) = TempToView(m_objStruct.Heater2_On)
        dg_table(FAN1_ROW, ON_COL) = TempToView(m_objStruct.Fan1_On)
        dg_table(FAN2_ROW, ON_COL) = TempToView(m_objStruct.Fan2_On)
        dg_table(HEATER1_ROW, OFF_COL) = TempToView(m_objStruct.Heater1_Off)
        dg_table(HEATER2_ROW, OFF_COL) = TempToView(m_objStruct.Heater2_Off)
        dg_table(FAN1_ROW, OFF_COL) = TempToView(m_objStruct.Fan1_Off)
        dg_table(FAN2_ROW, OFF_COL) = TempToView(m_objStruct.Fan2_Off)
        ' Fills help_array from the grid just shown; CheckValidation later falls back to those
        ' values.
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Reads cells by the row and column constants, the reverse of
        ' ConvertDataFromStructureToDataTable. CSng throws InvalidCastException on a non-numeric
        ' cell.
        m_objStruct.Heater1_On = TempToTransmit(CSng(dg_table(HEATER1_ROW, ON_COL)))
        m_objStruct.Heater2_On = TempToTransmit(CSng(dg_table(HEATER2_ROW, ON_COL)))
        m_objStruct.Fan1_On = TempToTransmit(CSng(dg_table(FAN1_ROW, ON_COL)))
        m_objStruct.Fan2_On = TempToTransmit(CSng(dg_table(FAN2_ROW, ON_COL)))
        m_objStruct.Heater1_Off = TempToTransmit(CSng(dg_table(HEATER1_ROW, OFF_COL)))
        m_objStruct.Heater2_Off = TempToTransmit(CSng(dg_table(HEATER2_ROW, OFF_COL)))
        m_objStruct.Fan1_Off = TempToTransmit(CSng(dg_table(FAN1_ROW, OFF_COL)))
        m_objStruct.Fan2_Off = TempToTransmit(CSng(dg_table(FAN2_ROW, OFF_COL)))
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        ' Every cell gets the same 0.2 to 50 range, whatever its row or column.
        m_objNumricMinMaxValue.MinValue = TempToView(0.2)
        m_objNumricMinMaxValue.MaxValue = TempToView(50.0)
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim smallest_difference As Object
        Dim on_val As Object
        Dim off_val As Object
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' A value that fails the base check puts the edited cell in the copy back to its
        ' help_array value and skips the gap handling.
        If (CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The partner is the other value column of the same row: column 1 is on and column 2 is
        ' off.
        If col_num = 1 Then
            on_val = value
            off_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2)
        Else
            off_val = value
            on_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1)
        End If

        ' Converted by DiffToView so the gap is in the same form as the shown cells.
        smallest_difference = Val(DiffToView(0.2))

        Select Case row_num
            ' Heaters keep off at least the gap above on. Editing on to 20 with off at 20.1 raises
            ' off to 20.2, and editing off lowers on to off minus the gap.
            Case 0, 1
                Select Case col_num
                    Case 1
                        If (on_val + smallest_difference > off_val) Then
                            off_val = Val(on_val) + smallest_difference
                        End If
                    Case 2
                        If (off_val - smallest_difference < on_val) Then
                            on_val = Val(off_val) - smallest_difference
                        End If


                End Select
            ' Fans run the other way, with on at least the gap above off. Editing on to 30 with
            ' off at 29.9 gives 30.1 > 30, so off becomes 29.8.
            Case 2, 3
                Select Case col_num
                    Case 1
                        If (off_val + smallest_difference > on_val) Then
                            off_val = Val(on_val) - smallest_difference
                        End If
                    Case 2
                        If (on_val - smallest_difference < off_val) Then
                            on_val = Val(off_val) + smallest_difference
                        End If

                End Select
        End Select
        ' Storing the pair in help_array makes it the fallback for the next edit on this row that
        ' fails default validation.
        help_array(row_num, 1) = on_val
        help_array(row_num, 2) = off_val
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = on_val
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = off_val

        Return m_objCheckValidationResult
    End Function
End Class
