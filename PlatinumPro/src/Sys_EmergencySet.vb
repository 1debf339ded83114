' Holds one emergency settings block in m_structEmergency and moves it between a device buffer, a
' two-column grid and edit validation. CopyData packs or unpacks the struct in a fixed field
' order. InsertDataToTableRows builds one row per setting, with its name in column 0 and its value
' in column 1. ConvertDataFromStructureToDataTable and UpdateStruct address those rows by
' position, while UpdateStructFromDataTable looks them up by name. The two diff values pass
' through DiffToView for display and DiffToTransmit for storage, and CheckValidation range-checks
' each edit, falling back to help_array when a value is rejected.
Imports DalnoMex

Public Class Sys_EmergencySet
    Inherits cPlatinumProTable
    ''' <summary>
    ''' The single copy of the settings that every conversion, display and validation method in the
    ''' class reads or writes.
    ''' </summary>
    Public m_structEmergency As Sys_EmergencySet_Struct

    ''' <summary>
    ''' Sets the identifiers this table is known by and hides the column header row.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 113
        _ShowColumnsHeader = False
        m_strTableName = "PB_Menu_S_8_8"
    End Sub
    ''' <summary>
    ''' Low and high diffs are stored in transmit form, so these properties return the same
    ''' converted value the grid shows.
    ''' </summary>
    Public ReadOnly Property LowDiff As Single
        Get
            Return DiffToView(m_structEmergency.Backup_Low_Diff)
        End Get
    End Property

    Public ReadOnly Property HighDiff As Single
        Get
            Return DiffToView(m_structEmergency.Back_High_Diff)
        End Get
    End Property
    ''' <summary>
    ''' The same index variable is passed to every call, so the order of these lines is the buffer
    ''' layout. Dummy is converted like the other fields, so removing or moving it would change
    ''' where the later fields, including both diffs, are read and written.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structEmergency.Fans_Delay, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.Dummy, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.MV_Day_1_On, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.MV_Day_1_Off, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.MV_Day_50_On, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.MV_Day_50_Off, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.Backup_Low_Diff, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structEmergency.Back_High_Diff, data_direction, index)

    End Sub
    ''' <summary>
    ''' Column 0 holds the field name and column 1 the value. Seven rows match the seven settings
    ''' added in InsertDataToTableRows, and Dummy gets no row.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 7
    End Sub
    ''' <summary>
    ''' Rows are addressed by position, so this order must match InsertDataToTableRows: high diff at
    ''' row 0, low diff at row 1, then the four vent times, then fan delay at row 6. UpdateHelpArray
    ''' receives the refreshed grid, and help_array is what CheckValidation restores from.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer
        i = 0
        dg_table.Item(i, 1) = DiffToView(m_structEmergency.Back_High_Diff)
        i += 1
        dg_table.Item(i, 1) = DiffToView(m_structEmergency.Backup_Low_Diff)
        i += 1
        dg_table.Item(i, 1) = m_structEmergency.MV_Day_1_On
        i += 1
        dg_table.Item(i, 1) = m_structEmergency.MV_Day_1_Off
        i += 1
        dg_table.Item(i, 1) = m_structEmergency.MV_Day_50_On
        i += 1
        dg_table.Item(i, 1) = m_structEmergency.MV_Day_50_Off
        i += 1
        dg_table.Item(i, 1) = m_structEmergency.Fans_Delay
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Inverse of ConvertDataFromStructureToDataTable using the same row positions. The diffs go
    ''' back through DiffToTransmit, and AbortTransmit is never set here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        i = 0
        m_structEmergency.Back_High_Diff = DiffToTransmit(dg_table.Item(i, 1))
        i += 1
        m_structEmergency.Backup_Low_Diff = DiffToTransmit(dg_table.Item(i, 1))
        i += 1
        m_structEmergency.MV_Day_1_On = dg_table.Item(i, 1)
        i += 1
        m_structEmergency.MV_Day_1_Off = dg_table.Item(i, 1)
        i += 1
        m_structEmergency.MV_Day_50_On = dg_table.Item(i, 1)
        i += 1
        m_structEmergency.MV_Day_50_Off = dg_table.Item(i, 1)
        i += 1
        m_structEmergency.Fans_Delay = dg_table.Item(i, 1)

    End Sub
    ''' <summary>
    ''' The field name is the column-0 text before the first dot; for example,
    ''' "SysPar_Emergency_DifAboveTgt.x" gives "SysPar_Emergency_DifAboveTgt". Only the two diff
    ''' rows get real limits. Every other row returns 0 and 0 with an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Dim fieldname = dt_table.Rows(row_num)(0).ToString().Split("."c)(0)
        Select Case fieldname
            Case "SysPar_Emergency_DifAboveTgt"
                m_objNumricMinMaxValue = GetDiffAboveTargetForEmergencyBoundaries()
            Case "SysPar_Emergency_DifBelowTgt"
                m_objNumricMinMaxValue = GetDiffBelowTargetForEmergencyBoundaries()
        End Select
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Limits are 0 to 45 in stored form, converted for display, so a diff above target cannot be
    ''' negative.
    ''' </summary>
    Private Function GetDiffAboveTargetForEmergencyBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue = New NumricMinMaxValueObject
        objNumricMinMaxValue.MinValue = DiffToView(0.0F)
        objNumricMinMaxValue.MaxValue = DiffToView(45.0F)
        Return objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Mirror of the above-target limits: -45 to 0, so a diff below target cannot be positive.
    ''' </summary>
    Private Function GetDiffBelowTargetForEmergencyBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue = New NumricMinMaxValueObject
        objNumricMinMaxValue.MinValue = DiffToView(-45.0F)
        objNumricMinMaxValue.MaxValue = DiffToView(0.0F)
        Return objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Works on a copy of the table as it was before the edit, so a rejected cell keeps or regains
    ''' its previous value. A value that fails the default check skips the range check and is
    ''' replaced by the help_array value.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Success
        m_objCheckValidationResult.ErrorMsg = ""
        If (CheckDefaultValidation(value) <> CheckValidErrorCodes.Success) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' Uses the same name extraction as GetMinMaxValue, so both methods apply the same diff
        ' limits to the same rows.
        Dim fieldname = TableDataBeforeChange.Rows(row_num)(0).ToString().Split("."c)(0)
        Select Case fieldname
            Case "SysPar_Emergency_DifAboveTgt"
                Dim obj = GetDiffAboveTargetForEmergencyBoundaries()
                min = obj.MinValue
                max = obj.MaxValue
            Case "SysPar_Emergency_DifBelowTgt"
                Dim obj = GetDiffBelowTargetForEmergencyBoundaries()
                min = obj.MinValue
                max = obj.MaxValue
            ' All four vent on and off times share the range 0 to 999.
            Case "SysPar_Emergency_MinVentOnTimeDayOne", "SysPar_Emergency_MinVentOffTimeDayOne", "SysPar_Emergency_MinVentOnTimeDayTOne", "SysPar_Emergency_MinVentOffTimeDayTOne"
                max = 999
                min = 0
            ' Fan start delay must be from 0 to 250.
            Case "SysPar_Emergency_DelayTimeStartFans"
                max = 250
                min = 0
        End Select

        If (Utilities.CheckMinMaxValue(value, min, max)) Then
            ' Storing an accepted value in help_array makes it the one restored if a later edit of
            ' this cell is rejected.
            If (Not help_array Is Nothing) Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            Return m_objCheckValidationResult
        End If
        ' The message is a language key, not display text. If help_array is missing, the cell
        ' still holds its pre-edit value, because the result table was copied from
        ' TableDataBeforeChange.
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MinMaxErrorValue
        m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
        If (Not help_array Is Nothing) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        Return m_objCheckValidationResult


    End Function

    ''' <summary>
    ''' For FLEX_EX devices all seven emergency rows are removed, which leaves this table with no
    ''' settings shown. Any exception is logged and reported as False.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            If m_enumPlatinumType = DeviceType.FLEX_EX Then
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_DifAboveTgt")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_DifBelowTgt")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_MinVentOnTimeDayOne")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_MinVentOffTimeDayOne")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_MinVentOnTimeDayTOne")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_MinVentOffTimeDayTOne")
                Me.RemoveRowMDTByFieldName("SysPar_Emergency_DelayTimeStartFans")
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_EmergencySet", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Each setting adds a row, writes its name to column 0 and its value to column 1. row_num is
    ''' passed ByRef and moved on through Utilities.increase. The row order set here is the order
    ''' that the positional methods depend on.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As System.Collections.Generic.List(Of String) = Nothing)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_DifAboveTgt"
            .Item(Utilities.increase(row_num), 1) = DiffToView(m_structEmergency.Back_High_Diff)

            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_DifBelowTgt"
            .Item(Utilities.increase(row_num), 1) = DiffToView(m_structEmergency.Backup_Low_Diff)

            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_MinVentOnTimeDayOne"
            .Item(Utilities.increase(row_num), 1) = m_structEmergency.MV_Day_1_On

            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_MinVentOffTimeDayOne"
            .Item(Utilities.increase(row_num), 1) = m_structEmergency.MV_Day_1_Off


            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_MinVentOnTimeDayTOne"
            .Item(Utilities.increase(row_num), 1) = m_structEmergency.MV_Day_50_On

            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_MinVentOffTimeDayTOne"
            .Item(Utilities.increase(row_num), 1) = m_structEmergency.MV_Day_50_Off

            .AddRow()
            .Item(row_num, 0) = "SysPar_Emergency_DelayTimeStartFans"
            .Item(Utilities.increase(row_num), 1) = m_structEmergency.Fans_Delay

        End With
    End Sub
    ''' <summary>
    ''' Finds each value by its column-0 name rather than by position, so the result does not depend
    ''' on row order. The diffs are converted back with DiffToTransmit, like in UpdateStruct.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As DalnoMex.datagridTable)
        m_structEmergency.Back_High_Diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_DifAboveTgt", 0, 0, Nothing))
        m_structEmergency.Backup_Low_Diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_DifBelowTgt", 0, 0, Nothing))
        m_structEmergency.MV_Day_1_On = Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_MinVentOnTimeDayOne", 0, 0, Nothing)
        m_structEmergency.MV_Day_1_Off = Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_MinVentOffTimeDayOne", 0, 0, Nothing)
        m_structEmergency.MV_Day_50_On = Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_MinVentOnTimeDayTOne", 0, 0, Nothing)
        m_structEmergency.MV_Day_50_Off = Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_MinVentOffTimeDayTOne", 0, 0, Nothing)
        m_structEmergency.Fans_Delay = Utilities.GetValueFromGridByName(dg_table, "SysPar_Emergency_DelayTimeStartFans", 0, 0, Nothing)

    End Sub
End Class
