' Edits a table of day, minimum and maximum level, and cold and warm air-per-weight values, with a
' middle air value added for table versions above 1 on the pump curve. Records are read from
' conv_buf into a list, shown in a grid, checked cell by cell, read back from the grid, and
' written to conv_buf again in the same field order. InitializeTable sets the row count and the
' column indexes that every later step reads, so it has to run first. help_array keeps the last
' accepted value of each cell, and rejected edits are put back from it.
Imports DalnoMex
Imports SolnoLio

Public Class MinMaxLevelWeight  'Version 1
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Version 1 record; its fields go over the wire in the order they are declared here.
    ''' </summary>
    Private Class MinMaxLevelWeight_Struct
        Public min As Byte  'byte - 1
        Public max As Byte  'byte - 1
        Public Day As Short            'short - 2
        Public MinAirPerKgCold As Single    'float - 4
        Public MinAirPerKgWarm As Single    'float - 4
    End Class 'total 12

    ''' <summary>
    ''' The middle value is declared last but is converted between the cold and warm values, in both
    ''' receive and transmit.
    ''' </summary>
    Private Class MinMaxLevelWeight_Struct_Ver2
        Inherits MinMaxLevelWeight_Struct
        Public MinAirMid As Single    'float - 4
    End Class

    ''' <summary>
    ''' While COL_BETWEEN and COL_WARM are both 3, the Select Case blocks below match the COL_WARM
    ''' case first, so the COL_BETWEEN case is taken only after InitializeTable moves warm to column
    ''' 4.
    ''' </summary>
    Dim COL_DAY = 0
    Dim COL_MIN_LEVEL = 1
    Dim COL_COLD = 2
    Dim COL_BETWEEN = 3
    Dim COL_WARM = 3
    Dim COL_MAX_LEVEL = 4
    ''' <summary>
    ''' Ten rows by default; InitializeTable raises this to 30 for memory version 16 or higher.
    ''' </summary>
    Dim NUMBER_OF_TABLE_ROWS As Short = 10
    ''' <summary>
    ''' Holds one version 2 record per row, whatever the table version, so a middle value is always
    ''' present. For version 1 it stays at the Single default of 0.
    ''' </summary>
    Dim m_listObjMinMaxLevel As New List(Of MinMaxLevelWeight_Struct_Ver2)
    Dim set_button
    ''' <summary>
    ''' Declared without a type, so it can hold either record class; member access through it is
    ''' late bound.
    ''' </summary>
    Dim m_objMinMaxLevel

    Sub New()
        m_intTableCommandID = 154
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' A middle column exists only for version 2 and above on the pump curve. Warm then moves
        ' from 3 to 4 and max level from 4 to 5, which matches SetRowsAndColsNum adding a sixth
        ' column.
        If Table_Version > 1 AndAlso m_enumByWeightCurvePoint = CurvePoint.PumpCurve Then
            COL_WARM = 4
            COL_MAX_LEVEL = 5
        End If

        If m_intMemoryVersion >= 16 Then
            NUMBER_OF_TABLE_ROWS = 30
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch on every receive, always NUMBER_OF_TABLE_ROWS records, so
    ''' call InitializeTable before this.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim sizeof_len As Integer
        m_listObjMinMaxLevel.Clear()
        For i = 0 To NUMBER_OF_TABLE_ROWS - 1

            m_objMinMaxLevel = New MinMaxLevelWeight_Struct_Ver2

            ' Version 1 records have no middle value, so a version 1 object is used to measure them.
            If Table_Version = 1 Then m_objMinMaxLevel = New MinMaxLevelWeight_Struct

            ' The record size is measured once, on row 0, and the same sizeof_len goes to every
            ' converter call. Going by the byte counts noted on the fields, a version 1 record
            ' gives 12 + 1 = 13, and version 2 gives 16 + 1 = 17.
            If i = 0 Then sizeof_len = sizeof(m_objMinMaxLevel) + 1
            ' The version 1 object was only needed for the measurement; it is swapped back here so
            ' the list keeps version 2 records.
            If Table_Version = 1 Then m_objMinMaxLevel = New MinMaxLevelWeight_Struct_Ver2

            ' The field order here and in CopyDataForTransmit must stay identical, or values land
            ' in the wrong fields.
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.min, m_enumDataDirection, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.max, m_enumDataDirection, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.Day, m_enumDataDirection, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgCold, m_enumDataDirection, sizeof_len)
            If Table_Version > 1 Then
                Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirMid, m_enumDataDirection, sizeof_len)
            End If
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgWarm, m_enumDataDirection, sizeof_len)

            m_listObjMinMaxLevel.Add(m_objMinMaxLevel)
            Call Utilities.DisposeObject(m_objMinMaxLevel)
        Next
    End Sub

    ''' <summary>
    ''' Writes only as many records as the list holds, so it depends on an earlier receive to have
    ''' filled the list.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim sizeof_len As Integer

        For i = 0 To m_listObjMinMaxLevel.Count - 1

            m_objMinMaxLevel = New MinMaxLevelWeight_Struct_Ver2

            If Table_Version = 1 Then m_objMinMaxLevel = New MinMaxLevelWeight_Struct

            ' The size comes from a fresh object of the version's record class, as in receive. The
            ' list entry then replaces that object for the actual conversion.
            If i = 0 Then sizeof_len = sizeof(m_objMinMaxLevel) + 1

            Call Utilities.DisposeObject(m_objMinMaxLevel)

            m_objMinMaxLevel = m_listObjMinMaxLevel(i)


            Call ElementConverterA(conv_buf, m_objMinMaxLevel.min, DataDirection.Transmit, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.max, DataDirection.Transmit, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.Day, DataDirection.Transmit, sizeof_len)
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgCold, DataDirection.Transmit, sizeof_len)
            If Table_Version > 1 Then
                Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirMid, DataDirection.Transmit, sizeof_len)
            End If
            Call ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgWarm, DataDirection.Transmit, sizeof_len)

        Next
    End Sub

    ''' <summary>
    ''' Five columns are day, min level, cold, warm and max level. The middle column makes six,
    ''' under the same condition InitializeTable uses.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5

        If Table_Version > 1 And m_enumByWeightCurvePoint = CurvePoint.PumpCurve Then
            m_intTableTotalColumns += 1
        End If
        m_intTableTotalRows = NUMBER_OF_TABLE_ROWS
    End Sub


    ''' <summary>
    ''' Cells are added in the order day, min level, cold, middle (if present), warm, max level,
    ''' which is the layout the COL_ indexes assume. Air values pass through AirWeightConvertor in
    ''' the Receive direction with two decimals.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim my_var As Integer = 0

        For i = 0 To m_listObjMinMaxLevel.Count - 1

            my_var = 0
            m_objMinMaxLevel = m_listObjMinMaxLevel(i)

            dg_table.AddData(m_objMinMaxLevel.Day, i, increase(my_var))
            dg_table.AddData(m_objMinMaxLevel.min, i, increase(my_var))
            dg_table.AddData(AirWeightConvertor(m_objMinMaxLevel.MinAirPerKgCold, DataDirection.Receive, "{0:0.00}"), i, increase(my_var))
            If Table_Version > 1 And m_enumByWeightCurvePoint = CurvePoint.PumpCurve Then
                dg_table.AddData(AirWeightConvertor(m_objMinMaxLevel.MinAirMid, DataDirection.Receive, "{0:0.00}"), i, increase(my_var))
            End If
            dg_table.AddData(AirWeightConvertor(m_objMinMaxLevel.MinAirPerKgWarm, DataDirection.Receive, "{0:0.00}"), i, increase(my_var))
            dg_table.AddData(m_objMinMaxLevel.max, i, my_var)
        Next
        ' Called after all rows are written to the grid.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reads every grid row back into the list; air values are converted in the Transmit direction.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i = 0 To m_listObjMinMaxLevel.Count - 1
            m_listObjMinMaxLevel(i).Day = CType(dg_table.Item(i, COL_DAY), Short)
            m_listObjMinMaxLevel(i).min = CType(dg_table.Item(i, COL_MIN_LEVEL), Byte)
            m_listObjMinMaxLevel(i).MinAirPerKgCold = AirWeightConvertor(dg_table.Item(i, COL_COLD), DataDirection.Transmit, "{0:0.00}")
            ' This branch is chosen from m_objProgramSetup.CurvePoint, while the grid layout
            ' follows m_enumByWeightCurvePoint. Both must agree, or warm and max level are read
            ' from the wrong columns.
            If Table_Version > 1 And m_objProgramSetup.CurvePoint = CurvePoint.PumpCurve Then
                ' The literal indexes 4 and 5 here, and 3 and 4 in the other branch, are the warm
                ' and max-level positions that InitializeTable sets for each layout.
                m_listObjMinMaxLevel(i).MinAirPerKgWarm = AirWeightConvertor(dg_table.Item(i, 4, -1), DataDirection.Transmit, "{0:0.00}")
                m_listObjMinMaxLevel(i).MinAirMid = AirWeightConvertor(dg_table.Item(i, COL_BETWEEN), DataDirection.Transmit, "{0:0.00}")
                m_listObjMinMaxLevel(i).max = CType(dg_table.Item(i, 5, -1), Byte)
            Else
                m_listObjMinMaxLevel(i).MinAirPerKgWarm = AirWeightConvertor(dg_table.Item(i, 3, -1), DataDirection.Transmit, "{0:0.00}")
                m_listObjMinMaxLevel(i).max = CType(dg_table.Item(i, 4, -1), Byte)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns the allowed range of a cell for the grid. Columns not listed get 0 to 0 with an
    ''' empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case COL_DAY
                ' Memory version 22 and above lets the day column go down to -7.
                If m_intMemoryVersion >= 22 Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If
                m_objNumricMinMaxValue.MaxValue = 999
            Case COL_MIN_LEVEL
                m_objNumricMinMaxValue.MinValue = 1
                m_objNumricMinMaxValue.MaxValue = 30
            Case COL_COLD
                ' Replaces the shared result object with a new one holding the converted 0.3 to
                ' 99.9 bounds.
                m_objNumricMinMaxValue = GetColdAirPerWeigthBoundaries()

            Case COL_WARM
                ' Warm may not drop below the cell just to its left, which is the middle value on
                ' the pump layout and the cold value otherwise.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num)(COL_WARM - 1)
                m_objNumricMinMaxValue.MaxValue = AirWeightConvertor(99.9F, DataDirection.Receive, "{0:0.0}")


            Case COL_MAX_LEVEL
                ' Max level starts at the row's current min level, so it can never be set below
                ' it.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num)(COL_MIN_LEVEL)
                m_objNumricMinMaxValue.MaxValue = 30

            Case COL_BETWEEN
                ' The middle value must lie between the row's cold and warm values.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num)(COL_COLD)
                m_objNumricMinMaxValue.MaxValue = dt_table.Rows(row_num)(COL_WARM)

        End Select


        Return m_objNumricMinMaxValue
    End Function


    Private Function GetColdAirPerWeigthBoundaries() As NumricMinMaxValueObject
        Dim obj As New NumricMinMaxValueObject
        obj.MinValue = AirWeightConvertor(0.3F, DataDirection.Receive, "{0:0.0}")
        obj.MaxValue = AirWeightConvertor(99.9F, DataDirection.Receive, "{0:0.0}")

        Return obj
    End Function

    ''' <summary>
    ''' Only its upper bound is used; CheckValidation takes warm's lower bound from the cell to its
    ''' left.
    ''' </summary>
    Private Function GetWarmAirPerWeigthBoundaries() As NumricMinMaxValueObject
        Dim obj As New NumricMinMaxValueObject
        obj.MinValue = AirWeightConvertor(0.9F, DataDirection.Receive, "{0:0.0}")
        obj.MaxValue = AirWeightConvertor(99.9F, DataDirection.Receive, "{0:0.0}")
        Return obj
    End Function

    ''' <summary>
    ''' Checks one edited cell against the pending table in CheckValidationChanges. An accepted
    ''' value is written to that table and to help_array; a rejected one records an error and puts
    ''' back the help_array value. Some columns also change other cells in the row.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 0
        Dim ColdBoundariesObject As New NumricMinMaxValueObject

        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        ' If the base check fails, the method returns at once with no cell changed.
        If Not CheckDefaultValidation(value) = CheckValidErrorCodes.NoError Then
            Return m_objCheckValidationResult
        End If

        ' An empty or non-numeric entry restores the saved cell, but the column checks below still
        ' run on the raw value.
        If value.ToString = "" Then m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If
        Select Case col_num
            Case COL_DAY
                If m_intMemoryVersion >= 22 Then
                    min = -7
                Else
                    min = 0
                End If
                max = 999
                If Utilities.CheckMinMaxValue(value, min, max) Then
                    ' Day 0 clears the row: every other column is set to 0, both in the pending
                    ' table and in help_array.
                    If Val(value) = 0 Then
                        For k = 1 To m_intTableTotalColumns - 1
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(k) = 0
                            help_array(row_num, k) = 0
                        Next
                    Else
                        ' A nonzero day on any row but the first copies all other columns from the
                        ' row above. Example: typing day 14 in row 3 gives it row 2's levels and
                        ' air values. On row 0 the other cells are left as they are.
                        If row_num > 0 Then
                            For k = 1 To m_intTableTotalColumns - 1
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(k) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(k)
                                help_array(row_num, k) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(k)
                            Next

                        End If
                    End If
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                Else
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                End If
            Case COL_MIN_LEVEL
                min = 1
                max = 30
                If Utilities.CheckMinMaxValue(value, min, max) Then
                    ' Raising min level above max level pulls max level up with it. Example: with
                    ' max 10, entering min 12 sets both to 12.
                    If Val(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_MAX_LEVEL)) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_MAX_LEVEL) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                        help_array(row_num, COL_MAX_LEVEL) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                    End If
                Else
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                End If
            Case COL_COLD
                ColdBoundariesObject = GetColdAirPerWeigthBoundaries()
                min = ColdBoundariesObject.MinValue
                max = ColdBoundariesObject.MaxValue
                If Not Utilities.CheckMinMaxValue(value, min, max) Then
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Else
                    ' A cold value above the row's warm value also becomes the new warm value, so
                    ' cold never exceeds warm.
                    If CDbl(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_WARM)) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_WARM) = value
                        help_array(row_num, COL_WARM) = value
                    End If
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = value
                End If
            Case COL_WARM
                Dim WarmBoundariesObject = GetWarmAirPerWeigthBoundaries()
                ' The lower bound is read from help_array, not from the pending table. Example:
                ' with cold 1.2, entering warm 1.0 fails and the old warm value returns.
                min = help_array(row_num, col_num - 1)
                max = WarmBoundariesObject.MaxValue
                If Not Utilities.CheckMinMaxValue(value, min, max) Then
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Else

                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = value
                End If
            Case COL_MAX_LEVEL
                ' The bound is the row's min level, so max level below min level is rejected as
                ' out of range.
                min = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_MIN_LEVEL)
                max = 30
                If Utilities.CheckMinMaxValue(value, min, max) Then
                    If CDbl(value) < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_MIN_LEVEL)) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_MIN_LEVEL)
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                    End If
                Else
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                End If
            Case COL_BETWEEN
                ' Both bounds come from the pending row, so a cold or warm change made in the same
                ' session is already taken into account.
                min = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_COLD)
                max = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COL_WARM)
                If Utilities.CheckMinMaxValue(value, min, max) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                Else
                    m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.CustomMessage, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                End If
        End Select

        Return m_objCheckValidationResult
    End Function

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Without a middle column, the field description row for the middle value is removed.
            ' Any exception makes the method return False instead of True.
            If Table_Version <= 1 OrElse m_enumByWeightCurvePoint <> CurvePoint.PumpCurve Then
                RemoveRowMDTByFieldName("MinMaxLevel_bw_MinAirPerKgBetween")
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
