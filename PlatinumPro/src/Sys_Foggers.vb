''' <summary>
''' Holds the fogger settings table in two layouts: a four-field version 1 structure, and a version
''' 2 structure that adds a stage difference, a rotation flag and a padding byte. Table_Version
''' chooses which layout every method uses. CopyData moves the chosen structure to or from conv_buf,
''' InsertDataToTableRows and ConvertDataFromStructureToDataTable fill the grid from it,
''' CheckValidation and GetMinMaxValue bound each edit by its row name, and UpdateStruct and
''' UpdateStructFromDataTable write the grid back. VentMode decides whether only the humidity band
''' row appears or the full set. The minimum-level row must directly precede the maximum-level row,
''' because validating the minimum also edits the next row.
''' </summary>
Public Class Sys_Foggers
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Version 1 layout, read and written only when Table_Version is 1.
    ''' </summary>
    Public m_structFoggers As Sys_Foggers_Struct
    ''' <summary>
    ''' Version 2 layout, used only when Table_Version is 2.
    ''' </summary>
    Public m_structFoggers_New As Sys_Foggers_Struct_Ver2

    ''' <summary>
    ''' Sets the fixed command ID of this table and hides the column header; the table name is left
    ''' empty.
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 107
        _ShowColumnsHeader = False
        Me.m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        ' Any version other than 1 or 2 copies nothing and leaves both structures as they were.
        Select Case Table_Version

            Case 1
                CopyDataVerVer1(data_direction)


            Case 2
                CopyDataVerVer2(data_direction)


        End Select
    End Sub

    Private Sub CopyDataVerVer1(data_direction As DalnoMex.DataDirection)

        ' Every converter call gets conv_buf and the same position ln, starting at 1, so the call
        ' order is the field layout; version 1 puts the two levels before the two hysteresis
        ' values.
        Dim ln As Integer = 1

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers.FoggMinLevel, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers.FoggMaxLevel, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers.Foog_Temp_Hyst, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers.Foog_Hum_Hyst, data_direction, ln)

    End Sub

    Private Sub CopyDataVerVer2(data_direction As DalnoMex.DataDirection)

        ' Version 2 order differs from version 1: both hysteresis values come first, then the
        ' stage difference, the two levels and the rotation flag.
        Dim ln As Integer = 1
        Dim EmptySpace As Byte

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.Foog_Temp_Hyst, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.Foog_Hum_Hyst, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.Fogg_Diff, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.FoggMinLevel, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.FoggMaxLevel, data_direction, ln)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structFoggers_New.EnableRotation, data_direction, ln)
        ' A trailing byte completes the version 2 layout; when reading, its value is dropped with
        ' the local, and when writing, the local's default of zero is sent.
        DalnoMex.Utilities.ElementConverterA(conv_buf, EmptySpace, data_direction, ln)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the field name and column 1 its value; 4 rows for version 1 and 6 for
        ' version 2 match the rows InsertDataToTableRows adds when VentMode is 0.
        m_intTableTotalColumns = 2
        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 4
            Case 2
                m_intTableTotalRows = 6
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)

            Case 2
                UpdateDataGridVer2(dg_table)

        End Select

    End Sub

    ''' <summary>
    ''' Writes values only, by fixed position, so rows 0 to 3 must already hold the temperature
    ''' band, humidity band, minimum and maximum level in that order, as InsertDataToTableRows adds
    ''' them with VentMode 0.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        dg_table(0, 1) = DiffToView(m_structFoggers.Foog_Temp_Hyst)
        dg_table(1, 1) = m_structFoggers.Foog_Hum_Hyst
        dg_table(2, 1) = m_structFoggers.FoggMinLevel
        dg_table(3, 1) = m_structFoggers.FoggMaxLevel

        ' Runs after every value is written, so it sees the finished grid.
        Call UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        ' With VentMode other than 0, only the humidity band is shown, at row 0, so its value
        ' moves from row 1 to row 0.
        If VentMode = 0 Then

            dg_table(0, 0) = "SysPar_Fogs_TempBand"
            dg_table(1, 0) = "SysPar_Fogs_HumBand"
            dg_table(2, 0) = "SysPar_Fogs_MinLvlEnableOper"
            dg_table(3, 0) = "SysPar_Fogs_MaxLvlEnableOper"
            dg_table(4, 0) = "SysPar_Fogs_EnableRotation"
            dg_table(5, 0) = "SysPar_Fogs_Fogg_Diff"

            dg_table(0, 1) = DiffToView(m_structFoggers_New.Foog_Temp_Hyst)
            dg_table(1, 1) = m_structFoggers_New.Foog_Hum_Hyst
            dg_table(2, 1) = m_structFoggers_New.FoggMinLevel
            dg_table(3, 1) = m_structFoggers_New.FoggMaxLevel
            dg_table(4, 1) = m_structFoggers_New.EnableRotation
            ' The stage difference sits last in the grid, although it is third in the buffer
            ' layout.
            dg_table(5, 1) = DiffToView(m_structFoggers_New.Fogg_Diff)

        Else

            dg_table(0, 0) = "SysPar_Fogs_HumBand"
            dg_table(0, 1) = m_structFoggers_New.Foog_Hum_Hyst

        End If

        Call UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table)
            Case 2
                UpdateStructVer2(dg_table)
        End Select

    End Sub

    ''' <summary>
    ''' Reads by fixed position, the same rows UpdateDataGridVer1 writes; CSng and CByte throw on
    ''' text that cannot convert, and CByte also on values outside 0..255.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        m_structFoggers.Foog_Temp_Hyst = DiffToTransmit(CSng(dg_table(0, 1)))
        m_structFoggers.Foog_Hum_Hyst = CSng(dg_table(1, 1))
        m_structFoggers.FoggMinLevel = CByte(dg_table(2, 1))
        m_structFoggers.FoggMaxLevel = CByte(dg_table(3, 1))

    End Sub


    Private Sub UpdateStructVer2(dg_table As DalnoMex.datagridTable)
        ' Row positions must match UpdateDataGridVer2. CByte throws for values
        ' outside 0..255.
        If VentMode = 0 Then
            m_structFoggers_New.Foog_Temp_Hyst = DiffToTransmit(CSng(dg_table(0, 1)))
            m_structFoggers_New.Foog_Hum_Hyst = CSng(dg_table(1, 1))
            m_structFoggers_New.FoggMinLevel = CByte(dg_table(2, 1))
            m_structFoggers_New.FoggMaxLevel = CByte(dg_table(3, 1))
            m_structFoggers_New.EnableRotation = CByte(dg_table(4, 1))
            m_structFoggers_New.Fogg_Diff = DiffToTransmit(CSng(dg_table(5, 1)))
        Else
            ' In the reduced layout, the humidity band is row 0; the other fields keep their
            ' earlier values.
            m_structFoggers_New.Foog_Hum_Hyst = CSng(dg_table(0, 1))
        End If
    End Sub

    ''' <summary>
    ''' Looks up bounds by the row's field name; rows with no case here, such as the humidity band,
    ''' minimum level and rotation flag, return 0 and 0 with an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Keeps the text before the first dot, so a name carrying a suffix after a dot still
        ' matches its case.
        Dim str_temp As String = CStr(dt_table.Rows(row_num)(0)).Split(".")(0)

        Select Case str_temp

            Case "SysPar_Fogs_TempBand"
                m_objNumricMinMaxValue = GetTemperatureBandBoundaries()

            Case "SysPar_Fogs_MaxLvlEnableOper"
                ' dt_table is a DataTable here, so this call resolves to the DataTable overload
                ' below.
                m_objNumricMinMaxValue = GetMaxLevelEnableOperationBoundaries(row_num, dt_table)

            Case "SysPar_Fogs_Fogg_Diff"
                m_objNumricMinMaxValue = GetDiffBetweenFoggersStagesBoundaries()

        End Select

        Return m_objNumricMinMaxValue
    End Function

    Private Function GetTemperatureBandBoundaries() As DalnoMex.NumricMinMaxValueObject

        Dim num_obj As New DalnoMex.NumricMinMaxValueObject

        ' Limits 0.2 and 10 pass through DiffToView, the same call used when the band is
        ' displayed, so the bounds and the shown value are in the same units.
        num_obj.MinValue = DiffToView(0.2)
        num_obj.MaxValue = DiffToView(10)

        Return num_obj

    End Function

    ''' <summary>
    ''' In the GUI, in both V1 and V2, get min max value according to situation.
    ''' </summary>
    Private Function GetMaxLevelEnableOperationBoundaries(ByVal row_num As Integer, ByVal dt_table As DalnoMex.datagridTable) As DalnoMex.NumricMinMaxValueObject

        Dim num_obj As New DalnoMex.NumricMinMaxValueObject
        ' The maximum level may not fall below whatever the minimum-level row holds and may not
        ' exceed 30; with a minimum of 5, the accepted range is 5 to 30. LIKE without wildcards
        ' matches only the exact name.
        Dim clmn As String = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysPar_Fogs_MinLvlEnableOper")

        Dim dr As System.Data.DataRow = dt_table.TheDataTable.Select(clmn).FirstOrDefault
        ' A missing minimum-level row raises an exception instead of yielding a default bound.
        If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Fogs_MinLvlEnableOper field in the data table.")
        num_obj.MinValue = dr(1)
        num_obj.MaxValue = 30

        Return num_obj
    End Function

    ''' <summary>
    ''' In the check validation functions
    ''' </summary>
    Private Function GetMaxLevelEnableOperationBoundaries(ByVal row_num As Integer, ByVal dt_table As System.Data.DataTable) As DalnoMex.NumricMinMaxValueObject

        Dim num_obj As New DalnoMex.NumricMinMaxValueObject
        ' Same rule as the grid overload, but searches a plain DataTable, which is what
        ' CheckValidation and GetMinMaxValue pass.
        Dim clmn As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Fogs_MinLvlEnableOper")

        Dim dr As System.Data.DataRow = dt_table.Select(clmn).FirstOrDefault
        If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Fogs_MinLvlEnableOper field in the data table.")
        ' dr(1) is the value column, taken as it stands without conversion.
        num_obj.MinValue = dr(1)
        num_obj.MaxValue = 30

        Return num_obj
    End Function

    Private Function GetDiffBetweenFoggersStagesBoundaries() As DalnoMex.NumricMinMaxValueObject

        Dim num_obj As New DalnoMex.NumricMinMaxValueObject

        ' The stage difference runs from 0 to 20, shown through DiffToView like the band itself.
        num_obj.MinValue = DiffToView(0)
        num_obj.MaxValue = DiffToView(20)

        Return num_obj

    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult

        Dim min As Object = 0
        Dim max As Object = 0
        ' Works on a copy of the pre-edit table, so the caller's table is untouched; the shared
        ' result object is reset on every call and returns the accepted or restored cell in
        ' CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' When this check passes, the edit is discarded: the cell gets its stored help_array value
        ' back and ErrorCode stays 0.
        If CheckDefaultValidation(value) Then

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

            Return m_objCheckValidationResult
        End If

        Dim str_temp As String = CStr(TableDataBeforeChange.Rows(row_num)(0)).Split(".")(0)

        Select Case str_temp

            Case "SysPar_Fogs_TempBand"
                Dim num_obj As DalnoMex.NumricMinMaxValueObject = GetTemperatureBandBoundaries()
                min = num_obj.MinValue
                max = num_obj.MaxValue

            Case "SysPar_Fogs_HumBand"
                ' The humidity band accepts 1 to 10; 11 fails the range check below and the cell
                ' reverts with the invalid-value code.
                max = 10
                min = 1

            Case "SysPar_Fogs_MinLvlEnableOper"
                ' The minimum level, 1 to 30, is handled fully here because it can also move the
                ' maximum.
                max = 30
                min = 1
                If DalnoMex.Utilities.CheckMinMaxValue(value, min, max) Then

                    ' Relies on the maximum-level row coming right after this one. Example: the
                    ' maximum is 10 and the user enters 12; 12 exceeds 10, so both rows become 12
                    ' and the maximum never stays below the minimum.
                    If Val(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then

                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        If help_array IsNot Nothing Then
                            help_array(row_num, col_num) = value
                        End If

                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                        If help_array IsNot Nothing Then
                            help_array(row_num + 1, col_num) = value
                        End If

                    Else
                        ' A value at or below the current maximum, such as 8 against 10, changes
                        ' only this row.
                        If help_array IsNot Nothing Then
                            help_array(row_num, col_num) = value
                        End If

                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

                    End If

                Else
                    '#8951
                    m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.InvalidValueNoWriteToTransmitLog
                    ' An out-of-range minimum gets the same error code and message key as the
                    ' general path, and the cell is restored from help_array.
                    m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                End If

                Return m_objCheckValidationResult

            Case "SysPar_Fogs_MaxLvlEnableOper"
                ' Passes the pre-edit copy, so the lower bound is the minimum as it stood before
                ' this edit.
                Dim num_obj As DalnoMex.NumricMinMaxValueObject = GetMaxLevelEnableOperationBoundaries(row_num, TableDataBeforeChange)
                min = num_obj.MinValue
                max = num_obj.MaxValue

            Case "SysPar_Fogs_Fogg_Diff"
                Dim num_obj As DalnoMex.NumricMinMaxValueObject = GetDiffBetweenFoggersStagesBoundaries()
                min = num_obj.MinValue
                max = num_obj.MaxValue

            Case "SysPar_Fogs_EnableRotation"

                ' The rotation flag is stored as entered, with no range check.
                If help_array IsNot Nothing Then
                    help_array(row_num, col_num) = value
                End If

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult

        End Select


        ' Shared range check for the band, humidity, maximum level and stage difference cases;
        ' names with no case keep min and max at 0.
        If DalnoMex.Utilities.CheckMinMaxValue(value, min, max) Then

            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

            Return m_objCheckValidationResult
        End If
        '#8951
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.InvalidValueNoWriteToTransmitLog
        m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
        ' Without a help array, the copied cell simply keeps its pre-edit value, and only the
        ' error code marks the rejection.
        If help_array IsNot Nothing Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If
        Return m_objCheckValidationResult

    End Function

    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            ' Tables older than version 2 have no rotation or stage-difference fields, so those
            ' rows are removed; any exception is logged and turns into False.
            If Table_Version < 2 Then
                RemoveRowMDTByFieldName("SysPar_Fogs_EnableRotation")
                RemoveRowMDTByFieldName("SysPar_Fogs_Fogg_Diff")
            End If

            Return True
        Catch ex As Exception
            Call DalnoMex.Utilities.WriteErrorToFile("Sys_Foggers", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try

    End Function

#Region " Sys_Foggers "

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As System.Collections.Generic.List(Of String) = Nothing)

        With dg_table

            Select Case Table_Version

                Case 1
                    If VentMode = 0 Then
                        dg_table.AddRow()
                        ' Each added row gets its name in column 0 and its value in column 1, in
                        ' the order the positional methods expect.
                        .Item(row_num, 0) = "SysPar_Fogs_TempBand"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = DiffToView(m_structFoggers.Foog_Temp_Hyst)
                    End If

                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_Fogs_HumBand"
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers.Foog_Hum_Hyst
                    ' The minimum and maximum rows are added together and adjacent, which
                    ' CheckValidation depends on.
                    If VentMode = 0 Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_MinLvlEnableOper"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers.FoggMinLevel
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_MaxLvlEnableOper"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers.FoggMaxLevel
                    End If

                Case 2

                    If VentMode = 0 Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_TempBand"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = DiffToView(m_structFoggers_New.Foog_Temp_Hyst)
                    End If

                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_Fogs_HumBand"
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers_New.Foog_Hum_Hyst
                    ' With VentMode other than 0, only the humidity band row is added, matching
                    ' the reduced layout in UpdateDataGridVer2.
                    If VentMode = 0 Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_MinLvlEnableOper"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers_New.FoggMinLevel
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_MaxLvlEnableOper"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers_New.FoggMaxLevel
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_EnableRotation"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = m_structFoggers_New.EnableRotation
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_Fogs_Fogg_Diff"
                        .Item(DalnoMex.Utilities.increase(row_num), 1) = DiffToView(m_structFoggers_New.Fogg_Diff)
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Converts data in one datagrid to the structure
    ''' </summary>
    ''' <param name="dg_table">The datagrid that contains the table data</param>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' Looks up each value by row name, so unlike UpdateStruct it does not depend on row order.
        Select Case Table_Version

            Case 1
                With m_structFoggers

                    .Foog_Temp_Hyst = DiffToTransmit(CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_TempBand", 0, 0)))
                    .Foog_Hum_Hyst = CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_HumBand", 0, 0))
                    .FoggMinLevel = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_MinLvlEnableOper", 0, 0))
                    .FoggMaxLevel = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_MaxLvlEnableOper", 0, 0))

                End With
            Case 2

                With m_structFoggers_New

                    .Foog_Temp_Hyst = DiffToTransmit(CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_TempBand", 0, 0)))
                    .Foog_Hum_Hyst = CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_HumBand", 0, 0))
                    .FoggMinLevel = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_MinLvlEnableOper", 0, 0))
                    .FoggMaxLevel = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_MaxLvlEnableOper", 0, 0))
                    ' The casts throw on values that do not convert, and CByte also on anything
                    ' outside 0..255.
                    .EnableRotation = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_EnableRotation", 0, 0))
                    .Fogg_Diff = DiffToTransmit(CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Fogs_Fogg_Diff", 0, 0)))

                End With

        End Select


    End Sub

#End Region

End Class
