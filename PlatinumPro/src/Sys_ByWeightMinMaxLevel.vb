' Keeps one set of min/max-level-by-weight parameters and moves it between the byte buffer
' conv_buf, an in-memory struct and a two-column grid. Table_Version picks one of three layouts:
' versions 1 and 2 share m_StructMinMaxLevel, with version 2 holding the derived Ver2 instance,
' and every other version uses the separate m_StructMinMaxLevelVer3. InitializeTable must run
' first, because it creates the one struct that every later method reads and writes. Data comes in
' through CopyData, goes to the grid through ConvertDataFromStructureToDataTable or
' InsertDataToTableRows, and comes back through UpdateStruct or UpdateStructFromDataTable. Those
' update paths also set m_enumByWeightCurvePoint, which the version-3 medium-temperature row and
' UpdateVariables depend on.
Imports DalnoMex
Public Class Sys_ByWeightMinMaxLevel
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Used for Table_Version 1 and 2. For version 2 it holds a Sys_ByWeightMinMaxLevel_StructVer2,
    ''' so the version-2 code must CType it down to reach the extra fields. It stays Nothing for any
    ''' other version.
    ''' </summary>
    Private m_StructMinMaxLevel As Sys_ByWeightMinMaxLevel_Struct
    ''' <summary>
    ''' Created only when Table_Version is neither 1 nor 2, and Nothing otherwise. It is never used
    ''' together with m_StructMinMaxLevel.
    ''' </summary>
    Private m_StructMinMaxLevelVer3 As Sys_ByWeightMinMaxLevel_StructVer3
    Protected m_listStrParamsNames As New List(Of String) From {"MinMaxLevelByWeightSetTitle",
                            "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointCold",
                            "MinMaxLevelByWeightSetPointAirChange",
                            "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                            "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime", "MinMaxLevelByLevelsSetTitle"}

    ''' <summary>
    ''' Version-2 names. They add the humidity air-change and air-per-weight entries, which the grid
    ''' code addresses with a "SysPar_" prefix.
    ''' </summary>
    Protected m_listStrParamsNamesVer2 As New List(Of String) From {"MinMaxLevelByWeightSetTitle",
                          "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointCold",
                          "MinMaxLevelByWeightSetPointAirChange",
                          "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                          "MinMaxLevelByWeightAirChangeByHumidity", "MinMaxLevelByWeightAirPerWeight", "MinMaxLevelByLevelsSetTitle"}

    ''' <summary>
    ''' Version-3 names are the version-2 list with MinMaxLevelByWeightSetPointMed between Warm and
    ''' Cold. This matches the row order that InsertDataToTableRows writes for version 3.
    ''' </summary>
    Protected m_listStrParamsNamesVer3 As New List(Of String) From {"MinMaxLevelByWeightSetTitle",
                      "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointMed", "MinMaxLevelByWeightSetPointCold",
                      "MinMaxLevelByWeightSetPointAirChange",
                      "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                      "MinMaxLevelByWeightAirChangeByHumidity", "MinMaxLevelByWeightAirPerWeight", "MinMaxLevelByLevelsSetTitle"}

    ''' <summary>
    ''' Record for Table_Version 1. The declaration order here is not the conversion order, which
    ''' CopyDataVer1 fixes on its own.
    ''' </summary>
    Private Class Sys_ByWeightMinMaxLevel_Struct 'ver.0 
        Public OnTime As UShort
        Public OffTime As UShort
        Public CycleTime As UShort
        Public AirChange As Single
        Public WarmTemperature As Single
        Public ColdTemperature As Single
    End Class
    ''' <summary>
    ''' Adds the version-2 fields by inheritance, so the code shared by versions 1 and 2 can keep
    ''' using base fields through m_StructMinMaxLevel. A CType to this class throws
    ''' InvalidCastException if the field holds a plain base instance.
    ''' </summary>
    Private Class Sys_ByWeightMinMaxLevel_StructVer2 'ver.1
        Inherits Sys_ByWeightMinMaxLevel_Struct
        Public HumCo2Percent As UShort 'uint16
        Public NumOfCurvePoints As Integer 'uint8
    End Class
    ''' <summary>
    ''' Standalone version-3 record that does not derive from the others, so it needs its own field.
    ''' MedTemperature only carries a real value when the curve-point count is 3; in every other
    ''' case the update paths store 0.
    ''' </summary>
    Private Class Sys_ByWeightMinMaxLevel_StructVer3
        Public OnTime As UShort
        Public OffTime As UShort
        Public HumCo2Percent As UShort 'uint16
        Public CycleTime As UShort
        Public AirChange As Single
        Public WarmTemperature As Single
        Public ColdTemperature As Single
        Public MedTemperature As Single 'float //(if Curve point is 3) 
        Public NumOfCurvePoints As Integer 'uint8
    End Class
    ''' <summary>
    ''' Sets only the command ID and the header flag. The structs are not created until
    ''' InitializeTable runs, so calling CopyData or any conversion before then meets a Nothing
    ''' field.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 155
        _ShowColumnsHeader = False
    End Sub
    ''' <summary>
    ''' Runs the base initialization first and then creates exactly one struct for the current
    ''' Table_Version. Any value other than 1 or 2, including 0, gets the version-3 record, and
    ''' every later dispatcher branches the same way.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Table_Version = 1 Then
            m_StructMinMaxLevel = New Sys_ByWeightMinMaxLevel_Struct
        ElseIf Table_Version = 2 Then
            m_StructMinMaxLevel = New Sys_ByWeightMinMaxLevel_StructVer2
        Else
            m_StructMinMaxLevelVer3 = New Sys_ByWeightMinMaxLevel_StructVer3
        End If

    End Sub

    ''' <summary>
    ''' Uses the same three-way split as InitializeTable, so each version only touches the struct
    ''' that was actually created.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer3(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Fields are converted in the order OnTime, OffTime, CycleTime, AirChange, Warm, Cold, which
    ''' is neither the declaration order nor the grid order. All calls share conv_buf, so keep this
    ''' sequence when editing. The same calls both fill the buffer and read it, depending on
    ''' data_direction.
    ''' </summary>
    Sub CopyDataVer1(data_direction As DataDirection)
        Dim nCells As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OnTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OffTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.CycleTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.AirChange, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.WarmTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.ColdTemperature, data_direction, nCells)
    End Sub
    Sub CopyDataVer2(data_direction As DataDirection)
        Dim nCells As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OnTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OffTime, data_direction, nCells)
        ' Structmidle is the same object as m_StructMinMaxLevel, because these are classes. Values
        ' received into HumCo2Percent and NumOfCurvePoints therefore land in the field itself, not
        ' in a copy.
        Dim Structmidle As Sys_ByWeightMinMaxLevel_StructVer2 = m_StructMinMaxLevel
        ' HumCo2Percent sits between OffTime and CycleTime in the version-2 sequence, and
        ' NumOfCurvePoints comes last.
        Utilities.ElementConverterA(conv_buf, Structmidle.HumCo2Percent, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.CycleTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.AirChange, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.WarmTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.ColdTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, Structmidle.NumOfCurvePoints, data_direction, nCells)
    End Sub
    ''' <summary>
    ''' Version-3 sequence: the version-2 order with MedTemperature added after ColdTemperature and
    ''' before NumOfCurvePoints.
    ''' </summary>
    Sub CopyDataVer3(data_direction As DataDirection)
        Dim nCells As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.OnTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.OffTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.HumCo2Percent, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.CycleTime, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.AirChange, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.WarmTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.ColdTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.MedTemperature, data_direction, nCells)
        Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.NumOfCurvePoints, data_direction, nCells)
    End Sub

    ''' <summary>
    ''' Column 0 holds the parameter name and column 1 the value. The row counts 6, 8 and 9 equal
    ''' the number of values each version writes into the grid.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2

        If Table_Version = 1 Then
            m_intTableTotalRows = 6
        ElseIf Table_Version = 2 Then
            m_intTableTotalRows = 8
        Else
            m_intTableTotalRows = 9
        End If

    End Sub

    ''' <summary>
    ''' SelectedLanguage is not passed on; each version writes the same value rows.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        If Table_Version = 1 Then
            ConvertDataFromStructureToDataTableVer1(dg_table)
        ElseIf Table_Version = 2 Then
            ConvertDataFromStructureToDataTableVer2(dg_table)
        Else
            ConvertDataFromStructureToDataTableVer3(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Version-1 rows are 0 Warm, 1 Cold, 2 AirChange, 3 CycleTime, 4 OnTime and 5 OffTime, all in
    ''' column 1. UpdateStructVer1 reads back these exact indices.
    ''' </summary>
    Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
        'Temp
        dg_table(0, 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
        ' Warm goes through DiffToView, while Cold goes through TempToView. The update paths
        ' reverse them with DiffToTransmit and TempToTransmit, so each pair must stay matched.
        dg_table(1, 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, False)
        dg_table(2, 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h
        dg_table(3, 1) = m_StructMinMaxLevel.CycleTime
        dg_table(4, 1) = m_StructMinMaxLevel.OnTime
        dg_table(5, 1) = m_StructMinMaxLevel.OffTime
        UpdateHelpArray(dg_table)
    End Sub
    Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable)
        'Temp
        dg_table(0, 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
        dg_table(1, 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, False)
        dg_table(2, 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h
        dg_table(3, 1) = m_StructMinMaxLevel.CycleTime
        dg_table(4, 1) = m_StructMinMaxLevel.OnTime
        dg_table(5, 1) = m_StructMinMaxLevel.OffTime
        ' The version-2 rows 6 and 7 need the downcast because the field is typed as the base
        ' record.
        dg_table(6, 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent
        dg_table(7, 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Version-3 rows put Med at row 1, which shifts Cold to row 2 and every later field down by
    ''' one compared with version 2.
    ''' </summary>
    Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As datagridTable)

        dg_table(0, 1) = DiffToView(m_StructMinMaxLevelVer3.WarmTemperature)
        ' The Med row shows "---" unless the last stored curve-point count is 3. UpdateStructVer3
        ' never parses row 1 in that case, so the placeholder is never converted with CSng.
        If m_enumByWeightCurvePoint = 3 Then
            dg_table(1, 1) = TempToView(m_StructMinMaxLevelVer3.MedTemperature, False)
        Else
            dg_table(1, 1) = "---"
        End If
        dg_table(2, 1) = TempToView(m_StructMinMaxLevelVer3.ColdTemperature, False)
        dg_table(3, 1) = AirWeightConvertor(m_StructMinMaxLevelVer3.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h
        dg_table(4, 1) = m_StructMinMaxLevelVer3.CycleTime
        dg_table(5, 1) = m_StructMinMaxLevelVer3.OnTime
        dg_table(6, 1) = m_StructMinMaxLevelVer3.OffTime
        dg_table(7, 1) = m_StructMinMaxLevelVer3.HumCo2Percent
        dg_table(8, 1) = m_StructMinMaxLevelVer3.NumOfCurvePoints
        UpdateHelpArray(dg_table)


    End Sub
    ''' <summary>
    ''' Reads the grid by parameter name rather than by row index, so it works whatever order the
    ''' rows are in. Each name is the list entry with a "SysPar_" prefix.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1, 2
                With m_StructMinMaxLevel
                    .WarmTemperature = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointWarm", 0, 0, Nothing))
                    .ColdTemperature = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointCold", 0, 0, Nothing))
                    .AirChange = AirWeightConvertor(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointAirChange", 0, 0, Nothing)), DataDirection.Transmit, "{0:0.00}")
                    ' CShort accepts at most 32767, and a larger grid value throws
                    ' OverflowException before the result is narrowed into the UShort field.
                    .CycleTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointCycleTime", 0, 0, Nothing))
                    .OnTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointOnTime", 0, 0, Nothing))
                    .OffTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointOffTime", 0, 0, Nothing))

                    ' Inside Case 1, 2 this is true only for version 2, the one whose record has
                    ' the extra fields.
                    If Table_Version >= 2 Then
                        With CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2)
                            .HumCo2Percent = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightAirChangeByHumidity", 0, 0, Nothing))
                            .NumOfCurvePoints = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightAirPerWeight", 0, 0, Nothing))
                            ' The curve-point enum follows the count just read, so the next
                            ' display of a version-3 Med row would use it.
                            m_enumByWeightCurvePoint = CType(CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints, CurvePoint)
                        End With
                    End If

                End With
            ' Every version other than 1 and 2 uses the version-3 record, matching
            ' InitializeTable.
            Case Else
                With m_StructMinMaxLevelVer3
                    .WarmTemperature = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointWarm", 0, 0, Nothing))
                    ' The check uses the curve-point value from before this call, because the new
                    ' count is only stored at the end of the block. For example, if the count
                    ' moves from 2 to 3 in this edit, Med is still set to 0.
                    If m_enumByWeightCurvePoint = 3 Then
                        .MedTemperature = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointMed", 0, 0, Nothing))
                    Else
                        m_StructMinMaxLevelVer3.MedTemperature = 0
                    End If
                    .ColdTemperature = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointCold", 0, 0, Nothing))
                    .AirChange = AirWeightConvertor(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointAirChange", 0, 0, Nothing)), DataDirection.Transmit, "{0:0.00}")
                    .CycleTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointCycleTime", 0, 0, Nothing))
                    .OnTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointOnTime", 0, 0, Nothing))
                    .OffTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightSetPointOffTime", 0, 0, Nothing))
                    .HumCo2Percent = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightAirChangeByHumidity", 0, 0, Nothing))
                    .NumOfCurvePoints = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_MinMaxLevelByWeightAirPerWeight", 0, 0, Nothing))
                    m_enumByWeightCurvePoint = CType(m_StructMinMaxLevelVer3.NumOfCurvePoints, CurvePoint)
                End With
        End Select
    End Sub

    ''' <summary>
    ''' Appends one grid row per value and advances the caller's ByRef row_num past them. The
    ''' version-1 and 2 branches fill only column 1, while the version-3 branch also writes each
    ''' row's parameter name into column 0, and GetMinMaxValue uses that name to pick a range.
    ''' </summary>
    Public Shadows Overridable Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        Dim i As Short
        If Table_Version = 1 Then
            With dg_table
                dg_table.AddRow()
                ' The Short i carries the counter through Utilities.increase, and row_num = i
                ' copies it back so the caller sees the new position.
                i = row_num
                .Item(Utilities.increase(i), 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, False)
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.CycleTime
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.OnTime
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.OffTime
                row_num = i

            End With
        ElseIf Table_Version = 2 Then 'ver 2
            ' Same six rows as version 1, followed by HumCo2Percent and NumOfCurvePoints.
            With dg_table
                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, False)
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.CycleTime
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.OnTime
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = m_StructMinMaxLevel.OffTime
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent
                row_num = i

                dg_table.AddRow()
                i = row_num
                .Item(Utilities.increase(i), 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints
                row_num = i


            End With
        Else 'ver.3
            ' Here row_num is passed to Utilities.increase directly, with no Short copy. Each
            ' row's name goes into column 0 before the value is written.
            With dg_table

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointWarm"
                .Item(Utilities.increase(row_num), 1) = DiffToView(m_StructMinMaxLevelVer3.WarmTemperature)

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointMed"
                ' The Med row and its name are always added, so the row count stays 9; only the
                ' value becomes "---" when the curve-point count is not 3.
                If m_enumByWeightCurvePoint = 3 Then
                    .Item(Utilities.increase(row_num), 1) = TempToView(m_StructMinMaxLevelVer3.MedTemperature, False)
                Else
                    .Item(Utilities.increase(row_num), 1) = "---"
                End If

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointCold"
                .Item(Utilities.increase(row_num), 1) = TempToView(m_StructMinMaxLevelVer3.ColdTemperature, False)

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointAirChange"
                .Item(Utilities.increase(row_num), 1) = AirWeightConvertor(m_StructMinMaxLevelVer3.AirChange, DataDirection.Receive, "{0:0.00}") 'print and View new:calc=(ml/sec)*(3600 sec /1000 Liter Per Hour)*Sp.Weight[Kg/Liter])=Kg/h

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointCycleTime"
                .Item(Utilities.increase(row_num), 1) = m_StructMinMaxLevelVer3.CycleTime

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointOnTime"
                .Item(Utilities.increase(row_num), 1) = m_StructMinMaxLevelVer3.OnTime

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightSetPointOffTime"
                .Item(Utilities.increase(row_num), 1) = m_StructMinMaxLevelVer3.OffTime

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightAirChangeByHumidity"
                .Item(Utilities.increase(row_num), 1) = m_StructMinMaxLevelVer3.HumCo2Percent

                .AddRow()
                .Item(row_num, 0) = "SysPar_MinMaxLevelByWeightAirPerWeight"
                .Item(Utilities.increase(row_num), 1) = m_StructMinMaxLevelVer3.NumOfCurvePoints

            End With

        End If
    End Sub

    ''' <summary>
    ''' All three versions are called with AbortTransmit False; the caller's AbortTransmit argument
    ''' is not forwarded.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, False)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, False)
        Else
            UpdateStructVer3(dg_table, False)
        End If
    End Sub
    ''' <summary>
    ''' Reads back the row indices that ConvertDataFromStructureToDataTableVer1 wrote. CSng fails on
    ''' text that is not numeric, and CUShort throws OverflowException outside 0 to 65535.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(CSng(dg_table(0, 1)))
        m_StructMinMaxLevel.ColdTemperature = TempToTransmit(CSng(dg_table(1, 1)))
        m_StructMinMaxLevel.AirChange = AirWeightConvertor(CSng(dg_table(2, 1)), DataDirection.Transmit, "{0:0.00}")
        m_StructMinMaxLevel.CycleTime = CUShort(dg_table(3, 1))
        m_StructMinMaxLevel.OnTime = CUShort(dg_table(4, 1))
        m_StructMinMaxLevel.OffTime = CUShort(dg_table(5, 1))
    End Sub
    Public Sub UpdateStructVer2(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(CSng(dg_table(0, 1)))
        m_StructMinMaxLevel.ColdTemperature = TempToTransmit(CSng(dg_table(1, 1)))
        m_StructMinMaxLevel.AirChange = AirWeightConvertor(CSng(dg_table(2, 1)), DataDirection.Transmit, "{0:0.00}")
        m_StructMinMaxLevel.CycleTime = CUShort(dg_table(3, 1))
        m_StructMinMaxLevel.OnTime = CUShort(dg_table(4, 1))
        m_StructMinMaxLevel.OffTime = CUShort(dg_table(5, 1))
        ' Rows 6 and 7 go into the Ver2 fields through a downcast of the shared field. The
        ' curve-point enum is then taken from the stored count.
        CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent = CUShort(dg_table(6, 1))
        CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints = CInt(dg_table(7, 1))
        m_enumByWeightCurvePoint = CType(CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints, CurvePoint)
    End Sub

    ''' <summary>
    ''' Uses the version-3 row indices, where Med is row 1 and the remaining fields shift down by
    ''' one compared with version 2.
    ''' </summary>
    Public Sub UpdateStructVer3(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_StructMinMaxLevelVer3.WarmTemperature = DiffToTransmit(CSng(dg_table(0, 1)))
        ' This decision uses the enum from before this call, because row 8's new count is only
        ' stored at the end.
        If m_enumByWeightCurvePoint = 3 Then
            m_StructMinMaxLevelVer3.MedTemperature = TempToTransmit(CSng(dg_table(1, 1)))
        Else
            m_StructMinMaxLevelVer3.MedTemperature = 0
        End If
        m_StructMinMaxLevelVer3.ColdTemperature = TempToTransmit(CSng(dg_table(2, 1)))
        m_StructMinMaxLevelVer3.AirChange = AirWeightConvertor(CSng(dg_table(3, 1)), DataDirection.Transmit, "{0:0.00}")
        m_StructMinMaxLevelVer3.CycleTime = CUShort(dg_table(4, 1))
        m_StructMinMaxLevelVer3.OnTime = CUShort(dg_table(5, 1))
        m_StructMinMaxLevelVer3.OffTime = CUShort(dg_table(6, 1))
        m_StructMinMaxLevelVer3.HumCo2Percent = CUShort(dg_table(7, 1))
        m_StructMinMaxLevelVer3.NumOfCurvePoints = CInt(dg_table(8, 1))
        m_enumByWeightCurvePoint = CType(m_StructMinMaxLevelVer3.NumOfCurvePoints, CurvePoint)
    End Sub

    ''' <summary>
    ''' Picks limits by the parameter name in column 0 of the row, taking the text before the first
    ''' period. For example, "SysPar_MinMaxLevelByWeightSetPointCold.x" becomes
    ''' "SysPar_MinMaxLevelByWeightSetPointCold". Rows not listed, such as OnTime, OffTime,
    ''' HumCo2Percent and the curve-point count, get the reset result of 0, 0 and an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' The reset comes first because a name with no matching Case returns
        ' m_objNumricMinMaxValue unchanged. When a name does match, the field is replaced by a new
        ' object.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Dim splitarr As String = CStr(dt_table.Rows(row_num)(0)).Split("."c)(0)
        Select Case splitarr
            Case "SysPar_MinMaxLevelByWeightSetPointWarm"
                m_objNumricMinMaxValue = GetWarmTemp()
            Case "SysPar_MinMaxLevelByWeightSetPointMed"
                m_objNumricMinMaxValue = GetMedTemp(col_num, dt_table)
            Case "SysPar_MinMaxLevelByWeightSetPointCold"
                m_objNumricMinMaxValue = GetColdTemp()
            Case "SysPar_MinMaxLevelByWeightSetPointAirChange"
                m_objNumricMinMaxValue = GetAirChange()
            Case "SysPar_MinMaxLevelByWeightSetPointCycleTime"
                m_objNumricMinMaxValue = GetFanCycleTime(col_num, dt_table)
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Warm limits are -20 to 50 in stored units, passed through DiffToView so they are in the same
    ''' units the grid shows.
    ''' </summary>
    Private Function GetWarmTemp() As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = DiffToView(-20.0F)
        obj.MaxValue = DiffToView(50.0F)
        Return obj
    End Function

    ''' <summary>
    ''' Cold uses the same -20 to 50 range but converts it with TempToView, the same conversion used
    ''' for the Cold cell.
    ''' </summary>
    Private Function GetColdTemp() As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = TempToView(-20.0F, False)
        obj.MaxValue = TempToView(50.0F, False)
        Return obj
    End Function

    ''' <summary>
    ''' Med must lie between the current value in row 2 (the Cold row in the version-3 layout) and
    ''' 25.6 in stored units. Row 2 is already in display units, so it is not converted again.
    ''' </summary>
    Private Function GetMedTemp(col_num As Integer, dt_table As DataTable) As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = dt_table.Rows(2)(col_num)
        obj.MaxValue = TempToView(25.6F, False)
        Return obj
    End Function

    ''' <summary>
    ''' The limits of 0.1 and 20 are stored air-change values, converted for display in the same way
    ''' as the AirChange cell.
    ''' </summary>
    Private Function GetAirChange() As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = AirWeightConvertor(0.1F, DataDirection.Receive, "{0:0.00}")
        obj.MaxValue = AirWeightConvertor(20.0F, DataDirection.Receive, "{0:0.00}")
        Return obj
    End Function

    ''' <summary>
    ''' The minimum cycle time is the sum of rows 5 and 6, which are OnTime and OffTime in the
    ''' version-3 layout. For example, OnTime 30 and OffTime 60 give a minimum of 90, and the
    ''' maximum is always 9999.
    ''' </summary>
    Private Function GetFanCycleTime(col_num As Integer, dt_table As DataTable) As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = CInt(dt_table.Rows(5)(col_num)) + Int(dt_table.Rows(6)(col_num))
        obj.MaxValue = 9999
        Return obj
    End Function

    ''' <summary>
    ''' Overload for a datagridTable that sums rows 4 and 5, which hold OnTime and OffTime in the
    ''' version-1 and 2 layouts.
    ''' </summary>
    Private Function GetFanCycleTime(col_num As Integer, dt_table As datagridTable) As NumricMinMaxValueObject
        Dim obj = New NumricMinMaxValueObject
        obj.MinValue = CInt(dt_table(4, col_num)) + Int(dt_table(5, col_num))
        obj.MaxValue = 9999
        Return obj
    End Function

    ''' <summary>
    ''' Accepts every value: the result carries no_error, an empty message, and a copy of the
    ''' earlier table with the value placed at row_num and col_num. TableDataBeforeChange itself is
    ''' not modified.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim intVal1 As Integer = 0
        Dim intVal2 As Integer = 0
        Dim objNumricMinMaxValue = New NumricMinMaxValueObject ' NumricMinMaxValueObject
        Dim strCurrentParamName As String = ""

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.no_error
        m_objCheckValidationResult.ErrorMsg = ""
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Version 1 adds nothing. Version 2 and later publish the curve-point enum, as last set by an
    ''' update path.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        If Table_Version >= 2 Then
            VariablesList.Add(m_enumByWeightCurvePoint)
        End If

    End Sub

End Class
