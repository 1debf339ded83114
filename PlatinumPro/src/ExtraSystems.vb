' Edits a four-row table where each row holds a time window, a temperature range, a humidity range
' and on/off seconds, and moves that data between a byte buffer, an array of structures and a
' grid. CopyData reads or writes conv_buf in a fixed field order, depending on the direction it is
' given. ConvertDataFromStructureToDataTable fills the grid from the array, and UpdateStruct reads
' the grid back into it. CheckValidation and GetMinMaxValue limit edits so that each row's To
' temperature stays at least one step above its From temperature.
Imports DalnoMex
Imports SolnoLio
Imports System.Data

Public Class ExtraSystems
    Inherits cTable

    Private Const TOTAL_EXT_SYS As Short = 4
    ''' <summary>
    ''' The upper bound is TOTAL_EXT_SYS - 1, so the array has indices 0 to 3, which gives four
    ''' entries; every loop below depends on this count.
    ''' </summary>
    Private extra_systems(TOTAL_EXT_SYS - 1) As ExtraSystems_Struct

    ''' <summary>
    ''' The order of the fields here does not set the buffer layout; CopyData's call order does.
    ''' </summary>
    Private Structure ExtraSystems_Struct
        Dim Start_Time As Short
        Dim End_time As Short
        Dim From_Temp As Single
        Dim To_Temp As Single
        Dim From_Hum As Short
        Dim To_Hum As Short
        Dim On_Sec As Short
        Dim Off_Sec As Short
    End Structure

    ''' <summary>
    ''' These indices must match the grid's columns, and UpdateStruct reads the grid with the
    ''' literals 1 to 8, so both must change together.
    ''' </summary>
    Private COLUMN_TEXT As Byte = 0
    Private COLUMN_STARTTIME As Byte = 1
    Private COLUMN_ENDTIME As Byte = 2
    Private COLUMN_FROMTEMP As Byte = 3
    Private COLUMN_TOTEMP As Byte = 4
    Private COLUMN_FROMHUM As Byte = 5
    Private COLUMN_TOHUM As Byte = 6
    Private COLUMN_ONSEC As Byte = 7
    Private COLUMN_OFFSEC As Byte = 8

    Public Sub New()
        Me.m_intTableCommandID = 40
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True
    End Sub

    'Copy Structure data to byte array
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' The same index variable is passed to every call, so the buffer layout is the call order
        ' below: for each system, start, end, from/to humidity and on/off seconds, then from/to
        ' temperature. Reordering the calls changes the layout.
        Dim index As Integer = 1
        For j As Integer = 1 To TOTAL_EXT_SYS
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).Start_Time, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).End_time, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).From_Hum, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).To_Hum, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).On_Sec, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).Off_Sec, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).From_Temp, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, extra_systems(j - 1).To_Temp, data_direction, index)
        Next j
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' There are nine columns: one row-label column plus one column for each of the eight
        ' structure fields.
        m_intTableTotalColumns = 9
        m_intTableTotalRows = TOTAL_EXT_SYS
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer

        For i = 0 To Me.m_intTableTotalRows - 1
            ' The label column shows a 1-based row number, so array entry 0 appears as row 1.
            dg_table.AddData(i + 1, i, Me.COLUMN_TEXT)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(extra_systems(i).Start_Time), i, Me.COLUMN_STARTTIME)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(extra_systems(i).End_time), i, Me.COLUMN_ENDTIME)
            ' A stored temperature of 0 is shown as 0.0 without passing through TempToView, so a
            ' zero stays 0.0 in any unit.
            dg_table.AddData(IIf(extra_systems(i).From_Temp = 0, 0.0, TempToView(extra_systems(i).From_Temp, False)), i, Me.COLUMN_FROMTEMP)
            dg_table.AddData(IIf(extra_systems(i).To_Temp = 0, 0.0, TempToView(extra_systems(i).To_Temp, False)), i, Me.COLUMN_TOTEMP)
            dg_table.AddData(String.Format(extra_systems(i).From_Hum, "##0"), i, Me.COLUMN_FROMHUM)
            dg_table.AddData(String.Format(extra_systems(i).To_Hum, "##0"), i, Me.COLUMN_TOHUM)
            dg_table.AddData(String.Format(extra_systems(i).On_Sec, "##0"), i, Me.COLUMN_ONSEC)
            dg_table.AddData(String.Format(extra_systems(i).Off_Sec, "##0"), i, Me.COLUMN_OFFSEC)
        Next

        ' The help array is refreshed from the filled grid; CheckValidation later updates it one
        ' cell at a time.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To Me.m_intTableTotalRows - 1
            extra_systems(i).Start_Time = DalnoMex.Utilities.FromTimeToNum(dg_table.Item(i, 1, -1))
            extra_systems(i).End_time = DalnoMex.Utilities.FromTimeToNum(dg_table.Item(i, 2, -1))
            ' Only the temperatures go through TempToTransmit; the humidity and seconds cells are
            ' assigned directly and converted implicitly to Short.
            extra_systems(i).From_Temp = TempToTransmit(dg_table.Item(i, 3, -1))
            extra_systems(i).To_Temp = TempToTransmit(dg_table.Item(i, 4, -1))
            extra_systems(i).From_Hum = dg_table.Item(i, 5, -1)
            extra_systems(i).To_Hum = dg_table.Item(i, 6, -1)
            extra_systems(i).On_Sec = dg_table.Item(i, 7, -1)
            extra_systems(i).Off_Sec = dg_table.Item(i, 8, -1)
        Next
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minTime, maxTime As Object
        minTime = 0
        maxTime = 0

        ' Changes are made on a copy of the table as it was before the edit, and that copy is
        ' returned to the caller.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        Me.m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.NO_ERROR
        Me.m_objCheckValidationResult.ErrorMsg = ""

        ' An empty cell is rejected before anything is written, so the returned copy is unchanged.
        If value.ToString = "" Then 'row is empty
            Me.m_objCheckValidationResult.ErrorMsg = "COMMON_CheckValidEmptyCell"
            Me.m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ERROR_EMPTY_CELL
            Return Me.m_objCheckValidationResult
        End If

        If (col_num = Me.COLUMN_FROMTEMP) Then
            ' A new From temperature pushes To up to From plus 0.5 in Celsius, or plus 0.9
            ' otherwise. For example, in Celsius with From = 22, a To of 22.3 becomes 22.5, while
            ' a To of 25 stays as it is.
            If (CType(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(Me.COLUMN_TOTEMP), Single) < CType(value, Single) + IIf(Me.temp_unit = TempUnits.Celsius, 0.5, 0.9)) Then
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(Me.COLUMN_TOTEMP) = CSng(CType(value, Single) + IIf(Me.temp_unit = TempUnits.Celsius, 0.5, 0.9))
            End If
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Me.help_array(row_num, col_num) = value
        Else
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Me.help_array(row_num, col_num) = value
        End If

        Return Me.m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Both bounds start at 0, so a column that no Case matches, such as the time columns, gets the
    ''' range 0 to 0.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        Me.m_objNumricMinMaxValue.MaxValue = 0
        Me.m_objNumricMinMaxValue.MinValue = 0
        Me.m_objNumricMinMaxValue.Message = ""

        Dim cellValue As Object = dt_table.Rows(row_num).Item(col_num)

        Select Case col_num

            Case Me.COLUMN_FROMTEMP

                ' The limits are -20 and 50 in stored units, converted to the unit shown on
                ' screen.
                Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(-20.0, False)
                Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(50.0, False)

            Case Me.COLUMN_TOTEMP

                Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(50.0, False)

                ' If From is 0, To only needs to be at least the view value of 0.5.
                If Val(dt_table.Rows(row_num).Item(Me.COLUMN_FROMTEMP)) = 0 Then
                    Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                Else
                    If Val(dt_table.Rows(row_num).Item(col_num)) > Me.m_objNumricMinMaxValue.MaxValue Then
                        If Val(dt_table.Rows(row_num).Item(Me.COLUMN_FROMTEMP)) > Me.m_objNumricMinMaxValue.MaxValue Then
                            Me.m_objNumricMinMaxValue.MaxValue = Me.m_objNumricMinMaxValue.MinValue
                        Else
                            Me.m_objNumricMinMaxValue.MinValue = Val(dt_table.Rows(row_num).Item(Me.COLUMN_FROMTEMP)) + IIf(Me.temp_unit = TempUnits.Celsius, 0.5, 0.9)
                        End If
                    Else
                        ' Otherwise, To's minimum is From plus one step. For example, in
                        ' Fahrenheit with From = 70, the range is 70.9 up to the view value of 50.
                        Me.m_objNumricMinMaxValue.MinValue = Val(dt_table.Rows(row_num).Item(Me.COLUMN_FROMTEMP)) + IIf(Me.temp_unit = TempUnits.Celsius, 0.5, 0.9)
                    End If
                End If
            Case Me.COLUMN_FROMHUM, Me.COLUMN_TOHUM

                ' MinValue stays at 0 from the reset above, so humidity ranges from 0 to 100.
                Me.m_objNumricMinMaxValue.MaxValue = 0
                Me.m_objNumricMinMaxValue.MaxValue = 100
                cellValue = String.Format(cellValue, "#0")

            Case Me.COLUMN_ONSEC, Me.COLUMN_OFFSEC

                Me.m_objNumricMinMaxValue.MaxValue = 0
                ' MinValue stays at 0, so the on and off seconds range from 0 to 9999.
                Me.m_objNumricMinMaxValue.MaxValue = 9999
                cellValue = String.Format(cellValue, "#0")

        End Select

        ' The returned object is a field that each call refills, so callers should read it before
        ' calling again.
        Return Me.m_objNumricMinMaxValue

    End Function

End Class
