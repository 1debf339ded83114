' Holds a fixed table of 20 CO2 treatment rows, each a day plus start, stop, delay and duration
' values, and moves it between a conversion buffer, a grid table and user edits. CopyData fills or
' drains the array through conv_buf. ConvertDataFromStructureToDataTable pushes the array into the
' grid and snapshots it with UpdateHelpArray, and UpdateStruct reads the grid back into the array.
' CheckValidation and GetMinMaxValue apply the same per-column ranges, with the stop limit tied to
' the same row's start value, and help_array keeps the last accepted values used to undo rejected
' edits.
Imports DalnoMex

Public Class CO2Treatment
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One row; its field order matches both the buffer order in CopyData and the column constants
    ''' below.
    ''' </summary>
    Structure CO2Treatment_Struct
        Public Day As Short
        Public StartCo2 As Short
        Public StopCo2 As Short
        Public Delay As Short
        Public Duration As Short
    End Structure

    ''' <summary>
    ''' Fixed at 20 entries; the loops below use the literal 19 and SetRowsAndColsNum reports 20
    ''' rows, so all three must change together.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 20
    Private Const DAY_COL As Byte = 0
    Private Const START_VALUE_COL As Byte = 1
    Private Const STOP_VALUE_COL As Byte = 2
    Private Const DELAY_COL As Byte = 3
    Private Const DURATION_COL As Byte = 4

    Private m_structCO2Treatment(ARRAY_SIZE - 1) As CO2Treatment_Struct

    Public Sub New()

        m_intTableCommandID = 146
        _ShowColumnsHeader = True
        m_strTableName = "Menu_1_10P"
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Computed from the structure size and passed unchanged to every ElementConverter call.
        Dim num_of_elements As Integer = Len(m_structCO2Treatment(0)) + 1
        Dim ii As Integer

        ' The same call sequence serves either data_direction, so the field order inside this loop
        ' fixes the row layout in conv_buf; reordering it shifts every later value.
        For ii = 0 To 19
            'Day
            ElementConverter(conv_buf, m_structCO2Treatment(ii).Day, data_direction, num_of_elements, IsBigEndian)
            'Pre_Treat_Start
            ElementConverter(conv_buf, m_structCO2Treatment(ii).StartCo2, data_direction, num_of_elements, IsBigEndian)
            'Pre_Treat_Stop
            ElementConverter(conv_buf, m_structCO2Treatment(ii).StopCo2, data_direction, num_of_elements, IsBigEndian)
            'Delay
            ElementConverter(conv_buf, m_structCO2Treatment(ii).Delay, data_direction, num_of_elements, IsBigEndian)
            'Duration
            ElementConverter(conv_buf, m_structCO2Treatment(ii).Duration, data_direction, num_of_elements, IsBigEndian)

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 20
        m_intTableTotalColumns = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)

        Dim jj As Integer

        For jj = 0 To 19
            'Day
            dg_table.AddData(m_structCO2Treatment(jj).Day, jj, DAY_COL)
            'Pre_Treat_Start
            dg_table.AddData(m_structCO2Treatment(jj).StartCo2, jj, START_VALUE_COL)
            'Pre_Treat_Stop
            dg_table.AddData(m_structCO2Treatment(jj).StopCo2, jj, STOP_VALUE_COL)
            'Delay
            dg_table.AddData(m_structCO2Treatment(jj).Delay, jj, DELAY_COL)
            'Duration 
            dg_table.AddData(m_structCO2Treatment(jj).Duration, jj, DURATION_COL)
        Next

        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim jj As Integer

        For jj = 0 To 19
            'Day
            m_structCO2Treatment(jj).Day = dg_table.Item(jj, 0)
            'Pre_Treat_Start
            m_structCO2Treatment(jj).StartCo2 = CShort(CSng(dg_table.Item(jj, 1)))
            'Pre_Treat_Stop (%)
            m_structCO2Treatment(jj).StopCo2 = CShort(CSng(dg_table.Item(jj, 2)))
            'Pre_Treat_Delay (h)
            m_structCO2Treatment(jj).Delay = CShort(CSng(dg_table.Item(jj, 3)))
            'Pre_Treat_Duration (h)
            m_structCO2Treatment(jj).Duration = CShort(CSng(dg_table.Item(jj, 4)))
        Next

    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case DAY_COL
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If
                m_objNumricMinMaxValue.MaxValue = 999

            Case START_VALUE_COL
                m_objNumricMinMaxValue.MinValue = 100
                m_objNumricMinMaxValue.MaxValue = 5000

            Case STOP_VALUE_COL
                m_objNumricMinMaxValue.MinValue = 0
                ' The stop limit follows the row's start value: a start of 1200 allows a stop of 0
                ' to 1100.
                m_objNumricMinMaxValue.MaxValue = dt_table.Rows(row_num)(START_VALUE_COL) - 100

            Case DELAY_COL, DURATION_COL
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 9999

        End Select

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        ' A nonzero result from the default check returns the reset result without touching the
        ' cell.
        If CheckDefaultValidation(value) <> 0 Then
            Return m_objCheckValidationResult
        End If

        ' Empty or non-numeric input restores the cell from help_array, but execution still
        ' continues to the range check below, which decides the final error state.
        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        If Not (CheckMinus(value)) Or Not IsNumeric(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        Select Case col_num
            Case DAY_COL
                If MemoryVersion >= 24 Then
                    MinValue = -7
                Else
                    MinValue = 0
                End If
                MaxValue = 999

            Case START_VALUE_COL
                MinValue = 100
                MaxValue = 5000

            Case STOP_VALUE_COL
                MinValue = 0
                ' Taken from CheckValidationChanges for this row, the same table that accepted
                ' values are written into.
                MaxValue = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(START_VALUE_COL) - 100

            Case DELAY_COL, DURATION_COL
                MinValue = 0
                MaxValue = 9999
        End Select

        If CheckMinMaxValue(value, MinValue, MaxValue) = False Then
            m_objCheckValidationResult.SetError(MinValue, MaxValue, CheckValidErrorCodes.ErrorOutOfRange, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value

            ' Lowering the start can leave the stop above its new limit, so the stop is clamped:
            ' changing start from 1000 to 600 with a stop of 800 sets the stop to 500 in both the
            ' changes and help_array.
            If col_num = START_VALUE_COL Then
                Dim maxStopTmp As Object = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(START_VALUE_COL) - 100
                If TableDataBeforeChange(row_num)(STOP_VALUE_COL) > maxStopTmp Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(STOP_VALUE_COL) = maxStopTmp
                    help_array(row_num, STOP_VALUE_COL) = maxStopTmp
                End If
            End If
        End If

        Return m_objCheckValidationResult

    End Function


End Class
