' Holds one controller's natural ventilation settings and its wind and wind-with-rain fan-speed
' settings in a single structure, and moves them between three forms: the controller's byte
' buffer, a grid with a field name and a value per row, and back again. CopyData reads or writes
' the buffer. ConvertDataFromStructureToDataTable and InsertDataToTableRows fill the grid, passing
' every speed through WindSpeedView. UpdateStruct and UpdateStructFromDataTable read each value
' back by its field name and pass speeds through WindSpeedTransmit. PrepareMDT drops all nine rows
' for older memory versions. PrepareSecondaryMDT and GetMinMaxValue set display formats and edit
' limits, and each low/high speed pair limits the other through the partner row's current value.
Imports DalnoMex
Imports System.Xml.XPath
Public Class Sys_NaturalProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The order of declarations here matches the order of the CopyData calls, but only the
    ''' CopyData order sets the buffer layout. The trailing length notes record each field's width
    ''' in that buffer.
    ''' </summary>
    Structure NaturalProgram_Struct
        Dim WindLowSpd As Single                  ' length 2
        Dim WindHighSpd As Single                  ' length 2
        Dim WindRainLowSpd As Single            ' length 2
        Dim WindRainHighSpd As Single            ' length 2
        Dim WindGustDelay As Integer         ' length 2
        Dim MinimumTime As Integer        '   Length 2
        Dim DisableStirFan As Single                ' length 2
        Dim NaturalInTunnel As Byte         ' length 1
        Dim TunnelAsNatural As Byte       ' length 1
    End Structure
    ''' <summary>
    ''' Shared by every method in the class: CopyData fills it from the buffer or writes it out, the
    ''' grid builders read it, and the two UpdateStruct methods overwrite it.
    ''' </summary>
    Public m_structNaturalSet As NaturalProgram_Struct
    ''' <summary>
    ''' Set on each PrepareMDT call. The four boundary helpers read it to choose a step that depends
    ''' on the speed unit instead of the fixed step of 1.
    ''' </summary>
    Public IsWeb As Boolean = False

    Sub New()
        ' 222 identifies this table. Error logs pass it as well, so a log entry can be traced back
        ' to this table.
        m_intTableCommandID = 222
        _ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub
    ''' <summary>
    ''' One method serves both directions, chosen by data_direction. The nine calls run in a fixed
    ''' sequence and share one offset variable, so their order is the buffer layout for both reading
    ''' and writing. Inserting or reordering a call moves every field after it. The offset starts at
    ''' 1, so buffer index 0 is never touched here.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim offset As Integer = 1
        ElementConverterA(conv_buf, m_structNaturalSet.WindLowSpd, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.WindHighSpd, data_direction, offset)

        '  0.5.8 Add Wind And Rain New Fan speed for the following: Levers, Natural Ventilation, Tunnel Ventilation (Not for CPC)
        ElementConverterA(conv_buf, m_structNaturalSet.WindRainLowSpd, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.WindRainHighSpd, data_direction, offset)

        ElementConverterA(conv_buf, m_structNaturalSet.WindGustDelay, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.MinimumTime, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.DisableStirFan, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.NaturalInTunnel, data_direction, offset)
        ElementConverterA(conv_buf, m_structNaturalSet.TunnelAsNatural, data_direction, offset) '0.5.2

    End Sub

    ''' <summary>
    ''' A memory version below 8 removes all nine field rows, except version 6, which keeps them.
    ''' For example, 5 and 7 remove the rows, while 6, 8 and 9 keep them. Any exception is logged
    ''' and False is returned, and rows already removed stay removed.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal _isWeb As Boolean = False) As Boolean
        IsWeb = _isWeb
        Try
            If m_intMemoryVersion <> 6 And m_intMemoryVersion < 8 Then
                RemoveRowMDTByFieldName("SysPar_NaturalEnt_EnableNaturaleTun")
                RemoveRowMDTByFieldName("SysPar_NaturalEnt_WindGustDelayTime")
                RemoveRowMDTByFieldName("SysPar_NaturalEnt_DisableStirFanWSpeed")
                RemoveRowMDTByFieldName("SysPar_NaturalEnt_MinTimeInAnyVentMode")
                RemoveRowMDTByFieldName("SysPar_NaturalEnt_UseTunNaturalCurt")
                RemoveRowMDTByFieldName("SysPar_WindRain_LowWindSpeed")
                RemoveRowMDTByFieldName("SysPar_WindRain_HighWindSpeed")
                RemoveRowMDTByFieldName("SysPar_WindRain_LowWindSpeedRain")
                RemoveRowMDTByFieldName("SysPar_WindRain_HighWindSpeedRain")
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_NaturalProgram", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The secondary table is cleared first, so repeated calls do not pile up rows. Only the five
    ''' speed fields get a format. FPS shows whole numbers ("N0"), and every other unit shows one
    ''' decimal place ("N1"). If the unit changes, this must run again for the new format to apply.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            CleanSecondaryMDTTable()
            If Me.speed_unit = SpeedUnits.FPS Then
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_NaturalEnt_DisableStirFanWSpeed", "N0", False)

                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeed", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeed", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeedRain", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeedRain", "N0", False)

            Else
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_NaturalEnt_DisableStirFanWSpeed", "N1", False)

                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeed", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeed", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeedRain", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeedRain", "N1", False)
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_NaturalProgram", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the field name into column 0 and the value into column 1 for each of the nine fields.
    ''' Each field takes one AddRow and one increase(row_num), which moves row_num on to the next
    ''' field's row. The four speed fields and the stir-fan speed are shown through WindSpeedView,
    ''' and the other fields go in as stored. The field order must match UpdateDataGrid. The combo,
    ''' header and decimal indexes and combo_strings are accepted but not changed here.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        With dg_table
            .AddRow()
            dg_table(row_num, 0) = "SysPar_NaturalEnt_EnableNaturaleTun"

            dg_table(increase(row_num), 1) = m_structNaturalSet.NaturalInTunnel

            .AddRow()

            dg_table(row_num, 0) = "SysPar_NaturalEnt_WindGustDelayTime"

            dg_table(increase(row_num), 1) = m_structNaturalSet.WindGustDelay

            .AddRow()
            dg_table(row_num, 0) = "SysPar_NaturalEnt_DisableStirFanWSpeed"
            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.DisableStirFan)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_NaturalEnt_MinTimeInAnyVentMode"

            dg_table(increase(row_num), 1) = m_structNaturalSet.MinimumTime

            .AddRow()
            dg_table(row_num, 0) = "SysPar_NaturalEnt_UseTunNaturalCurt"

            dg_table(increase(row_num), 1) = m_structNaturalSet.TunnelAsNatural


            .AddRow()
            dg_table(row_num, 0) = "SysPar_WindRain_LowWindSpeed"
            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindLowSpd)


            .AddRow()
            dg_table(row_num, 0) = "SysPar_WindRain_HighWindSpeed"
            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindHighSpd)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_WindRain_LowWindSpeedRain"
            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindRainLowSpd)


            .AddRow()
            dg_table(row_num, 0) = "SysPar_WindRain_HighWindSpeedRain"
            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindRainHighSpd)

        End With

    End Sub

    ''' <summary>
    ''' Five columns in total, of which only the first two (name and value) are shown.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' 0.5.9 add Wind Rain
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' All counters start at 0, so the grid is filled from its first row. After UpdateDataGrid,
    ''' row_num equals the number of rows written and becomes the table's row count. UpdateHelpArray
    ''' runs last so that it sees the filled grid.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim row_num As Integer = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim float_row_index As Integer = 0

        UpdateDataGrid(dg_table, row_num, combo_row_index, header_row_index, float_row_index)
        m_intTableTotalRows = row_num
        Me.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Adds the same nine rows as InsertDataToTableRows, in the same order, but writes only the
    ''' value column and leaves column 0 empty. When a field is added, it must go into both methods
    ''' at the same position.
    ''' </summary>
    Protected Sub UpdateDataGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            .AddRow()


            dg_table(increase(row_num), 1) = m_structNaturalSet.NaturalInTunnel


            .AddRow()


            dg_table(increase(row_num), 1) = m_structNaturalSet.WindGustDelay


            .AddRow()

            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.DisableStirFan)


            .AddRow()


            dg_table(increase(row_num), 1) = m_structNaturalSet.MinimumTime


            .AddRow()


            dg_table(increase(row_num), 1) = m_structNaturalSet.TunnelAsNatural

            .AddRow()

            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindLowSpd)


            .AddRow()

            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindHighSpd)

            .AddRow()

            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindRainLowSpd)


            .AddRow()

            dg_table(increase(row_num), 1) = WindSpeedView(m_structNaturalSet.WindRainHighSpd)

        End With

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' On an exception, fields assigned before the failing line keep their new values and later
        ' fields keep their old ones. The error is logged and AbortTransmit is set.
        Try
            ' Every value is found by field name, not by row position, so the order of the rows
            ' does not matter here. A value outside 0–255 in either byte field (for example 300)
            ' makes Convert.ToByte throw an OverflowException, which leads to the catch below.
            m_structNaturalSet.NaturalInTunnel = Convert.ToByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_EnableNaturaleTun", 0, 0))
            m_structNaturalSet.WindGustDelay = Convert.ToInt32(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_WindGustDelayTime", 0, 0))
            ' Speeds go through WindSpeedTransmit before they are stored, matching the
            ' WindSpeedView conversion used when the grid was filled.
            m_structNaturalSet.DisableStirFan = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_DisableStirFanWSpeed", 0, 0)))
            m_structNaturalSet.MinimumTime = Convert.ToInt32(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_MinTimeInAnyVentMode", 0, 0))
            m_structNaturalSet.TunnelAsNatural = Convert.ToByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_UseTunNaturalCurt", 0, 0)) '0.5.2
            ' 0.5.9 add Wind Rain
            m_structNaturalSet.WindLowSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_LowWindSpeed", 0, 0)))
            m_structNaturalSet.WindHighSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_HighWindSpeed", 0, 0)))
            m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_LowWindSpeedRain", 0, 0)))
            m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_HighWindSpeedRain", 0, 0)))
        Catch ex As Exception
            ' The error is logged with the controller and command IDs, and AbortTransmit tells the
            ' caller not to send the structure.
            Utilities.WriteErrorToFile("SysNaturalProgram", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, )
            AbortTransmit = True
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same name-to-field mapping as UpdateStruct, but has no Try block. A bad value
    ''' throws to the caller, and the fields assigned before it keep their new values.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        m_structNaturalSet.NaturalInTunnel = Convert.ToByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_EnableNaturaleTun", 0, 0))
        m_structNaturalSet.WindGustDelay = Convert.ToInt32(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_WindGustDelayTime", 0, 0))
        m_structNaturalSet.DisableStirFan = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_DisableStirFanWSpeed", 0, 0)))
        m_structNaturalSet.MinimumTime = Convert.ToInt32(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_MinTimeInAnyVentMode", 0, 0))
        m_structNaturalSet.TunnelAsNatural = Convert.ToByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_NaturalEnt_UseTunNaturalCurt", 0, 0)) '0.5.2


        ' 0.5.9 add Wind Rain
        m_structNaturalSet.WindLowSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_LowWindSpeed", 0, 0)))
        m_structNaturalSet.WindHighSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_HighWindSpeed", 0, 0)))
        m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_LowWindSpeedRain", 0, 0)))
        m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(Convert.ToSingle(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_WindRain_HighWindSpeedRain", 0, 0)))


    End Sub

    ''' <summary>
    ''' The shared result is reset to min 0, max 0 and an empty message on every call. Fields not
    ''' listed below therefore return those zero limits. The field name is the part of column 0
    ''' before the first '.', so "SysPar_WindRain_LowWindSpeed.x" matches the low-speed case.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        Dim field_name As String = CStr(dt_table.Rows(row_num)(0)).Split("."c)(0)
        Select Case field_name
            Case "SysPar_NaturalEnt_DisableStirFanWSpeed"
                ' Only the maximum is set, through WindSpeedValidation at 50, so the stir-fan
                ' speed keeps a minimum of 0.
                m_objNumricMinMaxValue.MaxValue = CStr(WindSpeedValidation(50F))
            Case "SysPar_WindRain_LowWindSpeed"
                ' The four wind cases replace the shared result with a new object from their
                ' helper. The reset values above do not carry over for them.
                m_objNumricMinMaxValue = GetLowWindSpeedBoundaries(dt_table, UserUnitSettings)
            Case "SysPar_WindRain_HighWindSpeed"
                m_objNumricMinMaxValue = GetHighWindSpeedBoundaries(dt_table, UserUnitSettings)
            Case "SysPar_WindRain_LowWindSpeedRain"
                m_objNumricMinMaxValue = GetLowWindSpeedWithRainBoundaries(dt_table, UserUnitSettings)
            Case "SysPar_WindRain_HighWindSpeedRain"
                m_objNumricMinMaxValue = GetHighWindSpeedWithRainBoundaries(dt_table, UserUnitSettings)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' The minimum is a small fixed speed passed through WindSpeedByUnit. The maximum sits just
    ''' under the current high-speed row's value, so low always stays below high.
    ''' </summary>
    Private Function GetLowWindSpeedBoundaries(ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = CStr(WindSpeedByUnit(0.00508F))

        Dim column = dt_table.Columns(0).ColumnName
        ' The pattern has no wildcard, so it matches only the exact name and not
        ' "SysPar_WindRain_HighWindSpeedRain".
        Dim filter As String = String.Format("{0} LIKE '{1}'", column, "SysPar_WindRain_HighWindSpeed")
        Dim rows As System.Data.DataRow() = dt_table.Select(filter)
        Dim row As System.Data.DataRow = rows.FirstOrDefault()
        If row Is Nothing Then
            ' The boundary depends on the partner row. If that row is missing, no limit can be
            ' given and the lookup fails with this error.
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_WindRain_HighWindSpeed field in the data table.")
        End If
        Dim value As Single = WindSpeedToUnit(WindSpeedByUnit(CSng(row(1))))
        ' On the desktop path the step is 1, so a high speed of 10 gives a maximum of 9.
        numricMinMaxValueObject.MaxValue = CStr(value - 1F)
        If (IsWeb) Then
            ' UserUnitSettings is late-bound, so SpeedUnit is resolved at run time. Each unit
            ' subtracts its own step, so a high speed of 10 gives 9.6952 for KPH and 9.553 for
            ' FPM. A unit not listed keeps the step of 1 from above.
            Select Case UserUnitSettings.SpeedUnit
                Case SpeedUnits.FPS
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.00508)
                Case SpeedUnits.KPH
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.3048)
                Case SpeedUnits.MPH
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.277777778)
                Case SpeedUnits.MPS
                    numricMinMaxValueObject.MaxValue = CStr(value - 1F)
                Case SpeedUnits.FPM
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.447)
            End Select
        End If

        Return numricMinMaxValueObject
    End Function

    ''' <summary>
    ''' Mirrors GetLowWindSpeedBoundaries. The minimum is taken from the current low-speed row, and
    ''' the maximum is fixed at 50 through WindSpeedByUnit.
    ''' </summary>
    Private Function GetHighWindSpeedBoundaries(ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New NumricMinMaxValueObject()
        Dim column = dt_table.Columns(0).ColumnName
        Dim filter As String = String.Format("{0} LIKE '{1}'", column, "SysPar_WindRain_LowWindSpeed")
        Dim rows As System.Data.DataRow() = dt_table.Select(filter)
        Dim row As System.Data.DataRow = rows.FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_WindRain_LowWindSpeed field in the data table.")
        End If
        Dim value As Single = WindSpeedToUnit(WindSpeedByUnit(CSng(row(1))))
        ' Desktop step of 1: a low speed of 4 gives a minimum of 5.
        numricMinMaxValueObject.MinValue = CStr(value + 1F)
        If (IsWeb) Then
            ' The web step depends on the unit: a low speed of 4 gives 4.00508 for FPS, 4.3048 for
            ' KPH and 5 for MPS. A unit not listed keeps 5.
            Select Case UserUnitSettings.SpeedUnit
                Case SpeedUnits.FPS
                    numricMinMaxValueObject.MinValue = CStr(value + 0.00508)
                Case SpeedUnits.KPH
                    numricMinMaxValueObject.MinValue = CStr(value + 0.3048)
                Case SpeedUnits.MPH
                    numricMinMaxValueObject.MinValue = CStr(value + 0.277777778)
                Case SpeedUnits.MPS
                    numricMinMaxValueObject.MinValue = CStr(value + 1F)
                Case SpeedUnits.FPM
                    numricMinMaxValueObject.MinValue = CStr(value + 0.447)
            End Select
        End If

        ' The fixed maximum goes through WindSpeedByUnit, whereas the stir-fan maximum in
        ' GetMinMaxValue goes through WindSpeedValidation.
        numricMinMaxValueObject.MaxValue = CStr(WindSpeedByUnit(50F))
        Return numricMinMaxValueObject
    End Function


    ''' <summary>
    ''' Same rule as GetLowWindSpeedBoundaries, applied to the with-rain pair. The maximum comes
    ''' from the current "SysPar_WindRain_HighWindSpeedRain" row.
    ''' </summary>
    Private Function GetLowWindSpeedWithRainBoundaries(ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New NumricMinMaxValueObject()

        numricMinMaxValueObject.MinValue = CStr(WindSpeedByUnit(0.00508F))

        Dim column = dt_table.Columns(0).ColumnName
        Dim filter As String = String.Format("{0} LIKE '{1}'", column, "SysPar_WindRain_HighWindSpeedRain")
        Dim rows As System.Data.DataRow() = dt_table.Select(filter)
        Dim row As System.Data.DataRow = rows.FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_WindRain_HighWindSpeedRain field in the data table.")
        End If
        Dim value As Single = WindSpeedToUnit(WindSpeedByUnit(CSng(row(1))))
        ' Desktop step of 1: a with-rain high speed of 12 gives a maximum of 11. The web branch
        ' below replaces this by unit, as in the dry pair.
        numricMinMaxValueObject.MaxValue = CStr(value - 1F)
        If (IsWeb) Then
            Select Case UserUnitSettings.SpeedUnit
                Case SpeedUnits.FPS
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.00508)
                Case SpeedUnits.KPH
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.3048)
                Case SpeedUnits.MPH
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.277777778)
                Case SpeedUnits.MPS
                    numricMinMaxValueObject.MaxValue = CStr(value - 1F)
                Case SpeedUnits.FPM
                    numricMinMaxValueObject.MaxValue = CStr(value - 0.447)

            End Select
        End If
        Return numricMinMaxValueObject
    End Function

    ''' <summary>
    ''' Same rule as GetHighWindSpeedBoundaries, applied to the with-rain pair. The minimum comes
    ''' from the current "SysPar_WindRain_LowWindSpeedRain" row, and the maximum is fixed at 50
    ''' through WindSpeedByUnit.
    ''' </summary>
    Private Function GetHighWindSpeedWithRainBoundaries(ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New NumricMinMaxValueObject()
        Dim column = dt_table.Columns(0).ColumnName
        Dim filter As String = String.Format("{0} LIKE '{1}'", column, "SysPar_WindRain_LowWindSpeedRain")
        Dim rows As System.Data.DataRow() = dt_table.Select(filter)
        Dim row As System.Data.DataRow = rows.FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_WindRain_LowWindSpeedRain field in the data table.")
        End If
        Dim value As Single = WindSpeedToUnit(WindSpeedByUnit(CSng(row(1))))
        ' Desktop step of 1: a with-rain low speed of 3 gives a minimum of 4. The web branch below
        ' applies the per-unit step instead.
        numricMinMaxValueObject.MinValue = CStr(value + 1F)
        If (IsWeb) Then
            Select Case UserUnitSettings.SpeedUnit
                Case SpeedUnits.FPS
                    numricMinMaxValueObject.MinValue = CStr(value + 0.00508)
                Case SpeedUnits.KPH
                    numricMinMaxValueObject.MinValue = CStr(value + 0.3048)
                Case SpeedUnits.MPH
                    numricMinMaxValueObject.MinValue = CStr(value + 0.277777778)
                Case SpeedUnits.MPS
                    numricMinMaxValueObject.MinValue = CStr(value + 1F)
                Case SpeedUnits.FPM
                    numricMinMaxValueObject.MinValue = CStr(value + 0.447)
            End Select
        End If
        numricMinMaxValueObject.MaxValue = CStr(WindSpeedByUnit(50F))
        Return numricMinMaxValueObject
    End Function

    ''' <summary>
    ''' Makes no range check, and ErrorCode is always 0. The new value is written into a copy of the
    ''' table as it was before the change, and into help_array when one exists. The result object is
    ''' a shared member, so each call overwrites the previous result.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = String.Empty
        If help_array IsNot Nothing Then
            ' help_array is updated only when it exists. The grid copy below always receives the
            ' value.
            help_array(row_num, col_num) = value
        End If
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult
    End Function
End Class
