' Keeps a 30-row growth curve (a day plus weights for several curve selectors and two weight slots
' each), moves it between a transfer buffer, the structures and a display grid, and works out a
' current-day value by interpolation. InitializeTable must run first: it resolves the related
' objects and sizes the one-row down grid by scale mode. CopyData fills bird_curve from conv_buf
' or writes it back. ConvertDataFromStructureToDataTable then fills the grid, calls UpdateDownGrid
' for each weight column and appends a current-day row, and UpdateStruct writes edits back. The
' scale mode picks two or three columns and which weight slot is shown.
Imports DalnoMex
Imports SolnoLio
Imports System.Windows.Forms
Public Class BirdCurve
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Bounds 0 to 29 give 30 entries, which matches the 30 rows used throughout the class.
    ''' </summary>
    Dim bird_curve(29) As BirdCurve_Struct

    Dim m_objReferenceWeight As PlatinumPro.ReferenceWeight
    Dim m_objGlobalSetting As Object
    Dim m_objTime As Time
    Dim m_objDay As GrowthDay
    ''' <summary>
    ''' Supplies Offset_BirdCurve, which UpdateDownGrid adds to the interpolated value only when the
    ''' memory version is 22 or higher.
    ''' </summary>
    Dim m_Offset As Sys_BirdCurveNew


    Dim t_date As String
    Dim dd1 As Integer
    Dim arr_tdate(13) As String
    Dim arr_dd1(13) As Integer
    Dim arr_week(13) As Integer
    Dim my_dt As datagridTable
    Sub New()
        m_intTableCommandID = &H2C
        _ShowColumnsHeader = True
        For i = 0 To 29
            bird_curve(i).Initialize()
        Next
        enable_send_to = True
        ' The record size comes from Len of a single structure, so it is the size of one curve row
        ' rather than of all 30.
        m_intRecordSize = Len(bird_curve(0))
        ' The down grid starts with no columns; InitializeTable adds its columns and its single
        ' row.
        m_objDtForDownGrid = New DataTable
        m_intTableTotalRows = 30
    End Sub
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            Dim lTmpProperty As New GridProperties
            lTmpProperty.TotalColumns = m_objDtForDownGrid.Columns.Count
            lTmpProperty.TotalRows = m_objDtForDownGrid.Rows.Count
            ' Only one alignment entry is added, whatever the column count.
            lTmpProperty.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            lTmpProperty.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            lTmpProperty.Data = m_objDtForDownGrid
            Return lTmpProperty
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objReferenceWeight = CreateObjectReference("ReferenceWeight", True, True)
        m_objGlobalSetting = CreateObjectReference("GlobalSetting", True, True)
        m_objTime = CreateObjectReference("Time", True, True)
        m_objDay = CreateObjectReference("GrowthDay", True, True)
        m_Offset = CreateObjectReference("Sys_BirdCurveNew", True, True)

        ' Modes 1 and 2 show day plus two weight columns, and modes 3 and 4 show day plus one. The
        ' same count sets how many down-grid columns are added below.
        Select Case m_enumScaleMode
            Case ScaleMode.Mode1, ScaleMode.Mode2
                m_intTableTotalColumns = 3
            Case ScaleMode.Mode3, ScaleMode.Mode4
                m_intTableTotalColumns = 2
        End Select

        For i As Integer = 0 To m_intTableTotalColumns - 1
            m_objDtForDownGrid.Columns.Add()
        Next
        m_objDtForDownGrid.Rows.Add()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The buffer is read or written in seven blocks of 30 in a fixed order: every Day, then
        ' Weight(0,0), (0,1), (1,0), (1,1), (2,0) and (2,1). That is 210 elements, and the same
        ' bufferIndex is passed through every call. Reordering the blocks changes the buffer
        ' layout.
        Dim bufferIndex As Integer = 1
        Dim bird_curveindex As Integer = 0
        Dim count As Integer = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Day, data_direction, bufferIndex)
            bird_curveindex += 1
            ' The counter is incremented before the test, so it takes the values 1 to 30 and the
            ' block runs exactly 30 times, for indexes 0 to 29.
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(0, 0), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(0, 1), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(1, 0), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(1, 1), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(2, 0), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29
        bird_curveindex = 0
        count = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(bird_curveindex).Weight(2, 1), data_direction, bufferIndex)

            bird_curveindex += 1
            count += 1
        Loop While count <= 29

    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Modes 3 and 4 show only one weight column, so the row for the weight slot they hide
            ' is removed from the MDT.
            Select Case m_enumScaleMode
                Case ScaleMode.Mode3
                    RemoveRowMDTByFieldName("BirdCurve_MaleWeight")
                Case ScaleMode.Mode4
                    RemoveRowMDTByFieldName("BirdCurve_FemaleWeight")
            End Select

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdCurve", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The count is reset to 30 on every call, because the previous call left it at 31 after
        ' appending the current-day row.
        m_intTableTotalRows = 30
        Try
            Dim count As Integer
            Select Case m_enumScaleMode
                Case ScaleMode.Mode1, ScaleMode.Mode2
                    For count = 0 To m_intTableTotalRows - 1
                        dg_table(count, 0) = bird_curve(count).Day
                        ' CurveSelector picks the first index of Weight, and the column picks slot
                        ' 0 or 1. Values are converted to display units here and converted back by
                        ' WeightToTransmit in UpdateStruct.
                        dg_table(count, 1) = Me.WeightToView(bird_curve(count).Weight(m_objGlobalSetting.CurveSelector, 0), False)
                        dg_table(count, 2) = Me.WeightToView(bird_curve(count).Weight(m_objGlobalSetting.CurveSelector, 1), False)
                    Next
                    ' UpdateDownGrid reads the rows just written, so it has to run after the fill
                    ' loop and before the extra row is added.
                    For i As Integer = 1 To 2
                        UpdateDownGrid(i, dg_table.TheDataTable)
                    Next
                    ' Adds row 30 (the 31st row), labelled with the current-day key and holding
                    ' the interpolated values from m_objDtForDownGrid. m_intTableTotalRows becomes
                    ' 31, which PrepareSecondaryMDT relies on.
                    dg_table.AddRow()
                    m_intTableTotalRows += 1
                    dg_table.AddData("LangKey_CurrentDay", m_intTableTotalRows - 1, 0)

                    dg_table.AddData(m_objDtForDownGrid.Rows(0)(1), m_intTableTotalRows - 1, 1)
                    dg_table.AddData(m_objDtForDownGrid.Rows(0)(2), m_intTableTotalRows - 1, 2)
                Case ScaleMode.Mode3
                    For count = 0 To m_intTableTotalRows - 1
                        dg_table(count, 0) = bird_curve(count).Day
                        dg_table(count, 1) = Me.WeightToView(bird_curve(count).Weight(m_objGlobalSetting.CurveSelector, 0), False)
                    Next
                    UpdateDownGrid(1, dg_table.TheDataTable)

                    dg_table.AddRow()
                    m_intTableTotalRows += 1
                    dg_table.AddData("LangKey_CurrentDay", m_intTableTotalRows - 1, 0)
                    dg_table.AddData(m_objDtForDownGrid.Rows(0)(1), m_intTableTotalRows - 1, 1)
                Case ScaleMode.Mode4
                    For count = 0 To m_intTableTotalRows - 1
                        dg_table(count, 0) = bird_curve(count).Day
                        ' Mode 4 shows weight slot 1 in grid column 1, whereas mode 3 shows slot 0
                        ' there.
                        dg_table(count, 1) = Me.WeightToView(bird_curve(count).Weight(m_objGlobalSetting.CurveSelector, 1), False)
                    Next
                    UpdateDownGrid(1, dg_table.TheDataTable)

                    dg_table.AddRow()
                    m_intTableTotalRows += 1
                    dg_table.AddData("LangKey_CurrentDay", m_intTableTotalRows - 1, 0)
                    dg_table.AddData(m_objDtForDownGrid.Rows(0)(1), m_intTableTotalRows - 1, 1)
            End Select
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdCurve", "ConvertDataFromStructureToDataTable", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Try
            Select Case m_enumScaleMode
                Case ScaleMode.Mode1, ScaleMode.Mode2
                    ' Math.Min caps the loop at 30. When the count is 31 after conversion, the
                    ' appended current-day row is therefore never written into the structures.
                    For count = 1 To Math.Min(m_intTableTotalRows, bird_curve.Length)
                        bird_curve(count - 1).Day = dg_table(count - 1, 0)
                        bird_curve(count - 1).Weight(m_objGlobalSetting.CurveSelector, 0) = Me.WeightToTransmit(dg_table(count - 1, 1))
                        bird_curve(count - 1).Weight(m_objGlobalSetting.CurveSelector, 1) = Me.WeightToTransmit(dg_table(count - 1, 2))
                    Next
                Case ScaleMode.Mode3

                    For count = 1 To Math.Min(m_intTableTotalRows, bird_curve.Length)
                        bird_curve(count - 1).Day = dg_table(count - 1, 0)
                        bird_curve(count - 1).Weight(m_objGlobalSetting.CurveSelector, 0) = Me.WeightToTransmit(dg_table(count - 1, 1))
                    Next
                Case ScaleMode.Mode4
                    For count = 1 To Math.Min(m_intTableTotalRows, bird_curve.Length)
                        bird_curve(count - 1).Day = dg_table(count - 1, 0)
                        bird_curve(count - 1).Weight(m_objGlobalSetting.CurveSelector, 1) = Me.WeightToTransmit(dg_table(count - 1, 1))
                    Next
            End Select
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdCurve", "UpdateStruct", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub
    'תחזיר את המפתח  CheckValidationResult
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 0

        ' The result starts as a copy of the table before the edit. A rejected cell is restored in
        ' that copy from help_array, which changes only when a value is accepted.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        Dim defaultRes As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)

        'בדיקת מינימום ומקסימום 
        If defaultRes <> 0 Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        Else
            Select Case col_num

                Case 0
                    ' Column 0 holds the day and may go down to -7 from memory version 24 onward.
                    ' Both weight columns are limited to 0 through 99, and these ranges must match
                    ' GetMinMaxValue.
                    If MemoryVersion >= 24 Then
                        min = -7
                    Else
                        min = 0
                    End If
                    max = 999
                Case 1
                    max = 99
                    min = 0
                Case 2
                    max = 99
                    min = 0

            End Select
            If Utilities.CheckMinMaxValue(value, min, max) Then
                help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            Else
                ' An out-of-range value puts the error code and message key on the result and
                ' restores the previous accepted value into the cell.
                m_objCheckValidationResult.ErrorCode = -9997
                m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If
            Return m_objCheckValidationResult
        End If
    End Function

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Reports the same ranges that CheckValidation enforces, including the version-dependent
        ' minimum of the day column. Any other column number returns 0 and 0.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 0
                m_objNumricMinMaxValue.MaxValue = 999
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If


            Case 1
                m_objNumricMinMaxValue.MaxValue = 99
                m_objNumricMinMaxValue.MinValue = 0
            Case 2
                m_objNumricMinMaxValue.MaxValue = 99
                m_objNumricMinMaxValue.MinValue = 0

        End Select
        Return m_objNumricMinMaxValue
    End Function


    ''' <summary>
    ''' Computes the current-day value for one weight column from the filled grid and writes it into
    ''' row 0 of the down grid. The result has two decimals for metric units and three otherwise,
    ''' and the offset is added when the memory version allows it.
    ''' </summary>
    Private Sub UpdateDownGrid(ByVal col_num As Integer, ByVal TheGridDt As DataTable)
        Dim i As Integer
        Dim fOff As Single
        ' The offset goes through WeightToView because the grid values it is added to are already
        ' in display units.
        If m_intMemoryVersion >= 22 Then
            fOff = Me.WeightToView(m_Offset.Offset_BirdCurve, False)

        Else
            fOff = 0
        End If
        Try
            If Me.WeightUnit = WeightUnits.METRIC Then
                ' If the growth day comes before the first curve day, the first row's weight plus
                ' the offset is used and no interpolation is done.
                If (m_objDay.GrowthDay < TheGridDt.Rows(0)(0)) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(0)(col_num) + fOff)
                    Exit Sub
                End If

                ' Scans back from the last row and stops at the last row whose day is not after
                ' the growth day, assuming the days are in ascending order. Rows(i - 1) is the
                ' lower point and Rows(i) the upper one, with i never going below 1.
                i = 30
                Do While i > 1 And m_objDay.GrowthDay < TheGridDt.Rows(i - 1)(0)
                    i -= 1
                Loop
                m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(i - 1)(col_num) + fOff)
                If i < 30 AndAlso (TheGridDt.Rows(i)(col_num) > 0 And TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0)) Then
                    ' Linear interpolation. For example, with days 7 and 14, weights 0.20 and
                    ' 0.40, growth day 10 and GetTime 0, the value is 0.20 + 0.20 × (10 − 7) / (14
                    ' − 7) = 0.2857, shown as "0.29". GetTime / 1440 is added to the growth day
                    ' before the day difference is taken.
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", m_objDtForDownGrid.Rows(0)(col_num) + ((TheGridDt.Rows(i)(col_num) - TheGridDt.Rows(i - 1)(col_num)) * (m_objDay.GrowthDay + m_objTime.GetTime / 1440 - TheGridDt.Rows(i - 1)(0)) / (TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0))))
                End If

                ' While the formatted value equals 1, the value is replaced with weights taken
                ' from earlier rows, stepping i downward until the value changes or i drops below
                ' 0.
                Do While m_objDtForDownGrid.Rows(0)(col_num) = 1 And i >= 0
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(i)(col_num))
                    i -= 1
                Loop

            Else
                ' This branch handles non-metric units and matches the metric branch, except that
                ' it formats to three decimals.
                If (m_objDay.GrowthDay < TheGridDt.Rows(0)(0)) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(0)(col_num) + fOff)
                    Exit Sub
                End If

                i = 30
                Do While i > 1 And m_objDay.GrowthDay < TheGridDt.Rows(i - 1)(0)
                    i -= 1
                Loop

                m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(i - 1)(col_num) + fOff)
                If i < 30 AndAlso (TheGridDt.Rows(i)(col_num) > 0 And TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0)) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", m_objDtForDownGrid.Rows(0)(col_num) + ((TheGridDt.Rows(i)(col_num) - TheGridDt.Rows(i - 1)(col_num)) * (m_objDay.GrowthDay + m_objTime.GetTime / 1440 - TheGridDt.Rows(i - 1)(0)) / (TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0))))
                End If

                Do While m_objDtForDownGrid.Rows(0)(col_num) = 1 And i >= 0
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(i)(col_num))
                    i -= 1
                Loop
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdCurve", "UpdateDownGrid", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub
    Public Overrides Sub UpdateVariables(ByRef param As Byte)
        ' The byte overload returns the class's own scale mode, while the list overload below adds
        ' the global setting's ScaleMode.
        param = m_enumScaleMode
    End Sub
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_objGlobalSetting.ScaleMode)
    End Sub

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            Me.CleanSecondaryMDTTable()
            ' After conversion the count is 31, so rows 0 to 29 are marked as data and row 30, the
            ' appended current-day row, as totals. This must run after
            ' ConvertDataFromStructureToDataTable has increased the count.
            Me.AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 2, String.Empty, String.Empty, "Data", "", "", "", False)
            Me.AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "Totals", "", "", "", False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
