''' <summary>
''' Holds a table of per-day level entries (day, cold_min, min, max and a padding byte) that is
''' moved to and from a byte buffer and edited in a grid. InitializeTable must run first, because it
''' sets the entry count from the memory version; CopyData then moves entries between conv_buf and
''' the array. SetRowsAndColsNum and ConvertDataFromStructureToDataTable map entries from index 1
''' onward into grid rows, and UpdateStruct writes edited rows back to the same entries.
''' LevelControl chooses the layout: three columns (day, min, max) for the two by-day modes, or four
''' (day, cold_min, min, max) for the soft-min mode. CheckValidation checks each cell edit. It
''' pushes other cells of the row up so that min does not fall below cold_min and max does not fall
''' below min, and it fills default levels when a day is entered. It uses help_array as each cell's
''' last accepted value, to restore the cell when an edit is rejected.
''' </summary>
Public Class MinMaxLevelDay
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Entry count, including entry 0, which CopyData transfers but the grid never shows. It is 11
    ''' by default and becomes 31 in InitializeTable for memory version 16 and above, giving 10 or
    ''' 30 grid rows.
    ''' </summary>
    Private ARRAY_SIZE As Short = 11

    ''' <summary>
    ''' One entry in buffer order. CopyData converts the fields in the order they are declared here,
    ''' so reordering or retyping a field changes the byte layout read and written.
    ''' </summary>
    Structure MinMaxLevelDay_Struct
        Dim Day As Short
        Dim cold_min As Byte
        Dim min As Byte
        Dim max As Byte
        Dim dummy As Byte
    End Structure

    ''' <summary>
    ''' Indexed 0 to ARRAY_SIZE - 1. Grid row r corresponds to element r + 1.
    ''' </summary>
    Dim min_max_level(ARRAY_SIZE - 1) As MinMaxLevelDay_Struct
    Dim set_button

    ''' <summary>
    ''' Chooses the grid layout and validation rules. With any other value, SetRowsAndColsNum leaves
    ''' the counts unchanged, and the conversion and update methods do nothing.
    ''' </summary>
    Public Property LevelControl As modConsts.LevelControl

    ''' <summary>
    ''' Only sets inherited fields: the table command ID, showing the column header, and enabling
    ''' send-to.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 31
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base initialization runs before the size check, which reads m_intMemoryVersion as it
        ' stands afterwards.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' If problem with SendToCU command in the future set to 6
        ' Old BIOS (bios<=15 works only with 11)
        If (m_intMemoryVersion >= 16) Then
            ARRAY_SIZE = 31
            ' ReDim without Preserve replaces the array with 31 default entries. This has to
            ' happen before CopyData and SetRowsAndColsNum, which depend on the array length and
            ' on ARRAY_SIZE.
            ReDim min_max_level(ARRAY_SIZE - 1)
        End If

    End Sub

    ''' <summary>
    ''' One loop serves both directions; data_direction decides whether each field is read from
    ''' conv_buf or written to it.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim array_idx, struct_idx, element_size, current_buf_position As Integer
        struct_idx = 0
        current_buf_position = 1

        ' Byte size of one entry. Index 1 is used, but every element has the same size.
        element_size = Len(min_max_level(1))

        ' array_idx is a 1-based byte offset stepped by the entry size, so the loop runs once per
        ' entry in m_intTotalTableDataSize. For example, with an entry size of s and a total of 11
        ' × s bytes, it runs 11 times and fills elements 0 to 10.
        For array_idx = 1 To m_intTotalTableDataSize Step element_size

            ' The five fields share current_buf_position and are converted in declaration order,
            ' which must match the buffer layout.
            DalnoMex.Utilities.ElementConverterA(conv_buf, min_max_level(struct_idx).Day, data_direction, current_buf_position)
            DalnoMex.Utilities.ElementConverterA(conv_buf, min_max_level(struct_idx).cold_min, data_direction, current_buf_position)
            DalnoMex.Utilities.ElementConverterA(conv_buf, min_max_level(struct_idx).min, data_direction, current_buf_position)
            DalnoMex.Utilities.ElementConverterA(conv_buf, min_max_level(struct_idx).max, data_direction, current_buf_position)
            DalnoMex.Utilities.ElementConverterA(conv_buf, min_max_level(struct_idx).dummy, data_direction, current_buf_position)

            ' struct_idx starts at 0, so entry 0 is transferred even though the grid skips it.
            struct_idx = struct_idx + 1
        Next
    End Sub

    ''' <summary>
    ''' Rows are ARRAY_SIZE - 1 because element 0 is not shown: 10 rows for 11 entries, 30 for 31.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If (LevelControl = modConsts.LevelControl.CM_ByDay Or LevelControl = modConsts.LevelControl.CM_ByDayCurve) Then
            m_intTableTotalColumns = 3
            m_intTableTotalRows = ARRAY_SIZE - 1
        End If

        If LevelControl = modConsts.LevelControl.CM_SoftMin Then
            m_intTableTotalColumns = 4
            m_intTableTotalRows = ARRAY_SIZE - 1
        End If

    End Sub
    ''' <summary>
    ''' Grid row i - 1 is filled from element i. In the by-day modes cold_min gets no column and
    ''' stays hidden.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer

        If (LevelControl = modConsts.LevelControl.CM_ByDay Or LevelControl = modConsts.LevelControl.CM_ByDayCurve) Then
            For i = 1 To m_intTableTotalRows
                dg_table.AddData(min_max_level(i).Day, i - 1, 0)
                dg_table.AddData(min_max_level(i).min, i - 1, 1)
                dg_table.AddData(min_max_level(i).max, i - 1, 2)

            Next
        ElseIf LevelControl = modConsts.LevelControl.CM_SoftMin Then
            For i = 1 To m_intTableTotalRows
                dg_table.AddData(min_max_level(i).Day, i - 1, 0)
                dg_table.AddData(min_max_level(i).cold_min, i - 1, 1)
                dg_table.AddData(min_max_level(i).min, i - 1, 2)
                dg_table.AddData(min_max_level(i).max, i - 1, 3)
            Next
        End If

        ' Called after the grid is filled. CheckValidation later reads help_array as each cell's
        ' last accepted value.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reverse of ConvertDataFromStructureToDataTable: element i is read from grid row i - 1, so
    ''' element 0 is never changed here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        If (LevelControl = modConsts.LevelControl.CM_ByDay Or LevelControl = modConsts.LevelControl.CM_ByDayCurve) Then
            For i = 1 To m_intTableTotalRows
                min_max_level(i).Day = dg_table.Item(i - 1, 0)
                min_max_level(i).min = dg_table.Item(i - 1, 1)
                min_max_level(i).max = dg_table.Item(i - 1, 2)

                ' cold_min has no column in the by-day modes, so it is lowered to min whenever min
                ' drops below it, keeping cold_min <= min. For example, cold_min 5 with a new min
                ' of 3 becomes 3; if min is 5 or more, cold_min is kept.
                If min_max_level(i).min < min_max_level(i).cold_min Then
                    min_max_level(i).cold_min = min_max_level(i).min
                End If
                ' The padding byte is written as 0 whenever a row is stored.
                min_max_level(i).dummy = 0
            Next
        ElseIf LevelControl = modConsts.LevelControl.CM_SoftMin Then
            For i = 1 To m_intTableTotalRows
                min_max_level(i).Day = dg_table.Item(i - 1, 0)
                min_max_level(i).cold_min = dg_table.Item(i - 1, 1)
                min_max_level(i).min = dg_table.Item(i - 1, 2)
                min_max_level(i).max = dg_table.Item(i - 1, 3)

                min_max_level(i).dummy = 0

            Next
        End If
    End Sub

    ''' <summary>
    ''' Gives the allowed range for one cell. Columns not listed get 0..0 with an empty message.
    ''' Column numbers are shared by both layouts, so column 1 is min in the by-day modes and
    ''' cold_min in soft-min mode, both 1..30.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case 0 'Day number

                If m_intMemoryVersion >= 22 Then 'Bios 22 support negative days
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0 'In generic we support only min of 0
                End If

                m_objNumricMinMaxValue.MaxValue = 999

            Case 1 'Min Level
                m_objNumricMinMaxValue.MinValue = 1
                m_objNumricMinMaxValue.MaxValue = 30

            Case 2 'max Level
                ' The lower bound is the current value in column 1 of the same row, so the
                ' column-2 value cannot go below it. For example, column 1 holding 7 gives a range
                ' of 7..30.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(col_num - 1)

                m_objNumricMinMaxValue.MaxValue = 30
            Case 3
                ' Column 3 exists only in soft-min mode, where its lower bound is the min held in
                ' column 2.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(col_num - 1)
                m_objNumricMinMaxValue.MaxValue = 30
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Validates one edited cell against CheckValidationChanges, which is reset from
    ''' TableDataBeforeChange. To keep the row consistent it may also change other cells of that
    ''' row, updating help_array alongside. Returns the same result object; a rejection is reported
    ''' through SetError.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim i As Integer
        Dim j As Integer

        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        ' A non-zero result from the base check ends validation, returning the result as it was
        ' reset.
        If CheckDefaultValidation(value) <> 0 Then
            Return m_objCheckValidationResult
        End If

        'Reset
        If (value.ToString = "") Then
            ' The empty input is restored from help_array, but the method does not return, so the
            ' range checks below still run on it.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        'Check if a value in a column (except 0) is not numeric or a minus
        If (Not (DalnoMex.Utilities.CheckMinus(value)) Or Not (IsNumeric(value))) Then
            ' As with empty input, the cell is restored but processing continues.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        If (LevelControl = modConsts.LevelControl.CM_ByDay Or LevelControl = modConsts.LevelControl.CM_ByDayCurve) Then
            Select Case col_num
                Case 0 'Days
                    ' Same day bounds as GetMinMaxValue column 0.
                    min_value = 0

                    If m_intMemoryVersion >= 22 Then 'Bionary version 22 we support negative visualliy for user interface
                        min_value = -7
                    Else
                        'Before version 22 we did not support negative days
                        min_value = 0
                    End If

                    max_value = 999

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        ' Reads the day held in the changes table, not value. When that is 0, a
                        ' min of 0 becomes 1 and a max of 0 becomes 30; non-zero levels are kept.
                        If Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)) = 0 Then
                            If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = 0 Then
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = 1
                                help_array(row_num, 1) = 1
                            End If
                            If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = 0 Then
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = 30
                                help_array(row_num, 2) = 30
                            End If
                        ElseIf row_num = 0 Then
                            ' First row: if the last accepted day was 0, min and max both start at
                            ' 1.
                            If help_array(row_num, col_num) = 0 Then
                                For i = 1 To 2
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i) = 1
                                    help_array(row_num, i) = 1
                                Next
                            End If
                        Else
                            ' Searches upward for the nearest row with min above 0, stopping at
                            ' row 1. If none is found the For loop leaves i at 0, so row 0 is
                            ' checked below. For example, editing row 3 where row 2 has min 0 and
                            ' row 1 has min 4 stops at i = 1.
                            For i = row_num - 1 To 1 Step -1
                                If Val(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1)) > 0 Then
                                    Exit For
                                End If
                            Next

                            ' The row found still has min 0, which can only be row 0, so both
                            ' levels default to 1.
                            If Val(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1)) = 0 Then
                                For i = 1 To 2
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i) = 1
                                    help_array(row_num, i) = 1
                                Next
                            ElseIf Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)) <> help_array(row_num, col_num) Then
                                For j = 1 To 2
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(j) = m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(j)
                                    help_array(row_num, j) = m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(j)
                                Next
                            End If
                        End If
                    Else
                        ' Out of range: the error is set and the cell is restored from help_array.
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If
                Case 1 'min
                    min_value = 1
                    max_value = 30

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        ' A new min above max pulls max up to it. For example, min 20 with max 15
                        ' makes max 20, so min <= max holds.
                        If Val(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2)) Then
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = value
                            help_array(row_num, 2) = value
                        Else
                            ' Records the cell as it stands in the changes table; the final step
                            ' below replaces it with value when value is in range.
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                        End If
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If

                Case 2 'max
                    ' The lower bound is the min currently held in column 1 of the changes table.
                    min_value = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num - 1)  'min value of max is min
                    max_value = 30

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then

                        ' If value is below min, the cell is set to min; the final step below
                        ' still decides what the edited cell ends up holding.
                        If value < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1)) Then
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1))
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                        Else
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                        End If
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If
            End Select

        ElseIf LevelControl = modConsts.LevelControl.CM_SoftMin Then
            Select Case col_num
                Case 0 'days
                    ' Soft-min days are checked against 0..999 with no memory-version test.
                    min_value = 0
                    max_value = 999

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        ' Day 0 clears cold_min, min and max to 0, and Exit Select skips the
                        ' filling logic. The final step still writes the day itself.
                        If value = 0 Then
                            For i = 1 To 3
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i) = 0
                                help_array(row_num, i) = 0
                            Next
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                            Exit Select
                        End If
                        If row_num = 0 Then
                            ' First row: if the last accepted day was 0, all three levels start at
                            ' 1.
                            If help_array(row_num, col_num) = 0 Then
                                For i = 1 To 3
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i) = 1
                                    help_array(row_num, i) = 1
                                Next
                            End If
                        Else
                            ' Same upward search as in the by-day modes, keyed on column 1, which
                            ' holds cold_min here.
                            For i = row_num - 1 To 1 Step -1
                                If Val(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1)) > 0 Then
                                    Exit For
                                End If
                            Next

                            If Val(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1)) = 0 Then
                                For i = 1 To 3
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i) = 1
                                    help_array(row_num, i) = 1
                                Next

                            ElseIf Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1)) = 0 Then
                                For j = 1 To 3
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(j) = m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(j)
                                    help_array(row_num, j) = m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(j)
                                Next
                            End If
                        End If
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If
                Case 1 'cold min
                    min_value = 1
                    max_value = 30

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        ' help_array records the cold_min cell as it stands before the other
                        ' columns are raised.
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)

                        ' A higher cold_min pulls min and max up. For example, cold_min 12 with
                        ' min 8 and max 10 makes both 12, keeping cold_min <= min <= max.
                        If Val(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2)) Then

                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = Val(value)
                            help_array(row_num, 2) = Val(value)
                        End If
                        If Val(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3)) Then

                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = Val(value)
                            help_array(row_num, 3) = Val(value)
                        End If
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If

                Case 2 'MIN
                    ' The lower bound is the cold_min held in column 1.
                    min_value = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num - 1) 'Min value of cold_min
                    max_value = 30

                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        ' A min above max pulls max up to it.
                        If value > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3)) Then
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = value
                            help_array(row_num, 3) = value
                        End If

                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If

                Case 3 'MAX
                    ' The lower bound is the min held in column 2.
                    min_value = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num - 1)   'Min value of max is min
                    max_value = 30
                    If (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
                        If value < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2)) Then

                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2))
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                        Else
                            help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                        End If
                    Else
                        m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    End If
            End Select

        End If

        ' Decides the edited cell using the bounds left by the branch above. If no branch matched,
        ' the bounds stay 0..0. A value in range is written to the cell and to help_array;
        ' otherwise the error is set and the cell is restored. Changes already made to other cells
        ' of the row are kept either way.
        If (Not (DalnoMex.Utilities.CheckMinMaxValue(value, min_value, max_value))) Then
            m_objCheckValidationResult.SetError(min_value, max_value, -9997, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        End If


        Return m_objCheckValidationResult

    End Function

End Class
