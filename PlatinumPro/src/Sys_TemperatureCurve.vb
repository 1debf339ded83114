' Holds a controller's temperature-curve settings in m_structSysTempCurve and moves them between
' that struct, a conversion buffer, an editable two-column grid and the controller. CopyData packs
' or unpacks the struct, and TransmitData sends this table and then every related table, each
' after copying its own data. ConvertDataFromStructureToDataTable and UpdateStruct walk the same
' row layout, chosen by memory version, controller type, heat mode and the radiant and variable
' heater table versions, and SetRowsAndColsNum sizes the grid for it, so these three must change
' together. The heater, cycle heater and THI tables fetched in InitializeTable must exist before
' any grid method runs.
Imports DalnoMex

''' <summary>
''' Overrides the cPlatinumProTable hooks for table command 101: packing its struct, building and
''' reading back its grid, bounding and checking edits, and sending it with its related tables.
''' </summary>
Public Class Sys_TemperatureCurve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Fixed grid row numbers used where one row's limit depends on another row.
    ''' IDX_LOW_DIFF_BELOW_HEAT (14) is the row whose column 1 is the lower bound for the
    ''' proportional DiffBelowHeat row. IDX_LOW_HEAT_DIFF (7) or IDX_LOW_HEAT_DIFF_NEW (8), plus 3
    ''' from memory version 27, is the row that bounds the cycle heater high diff. Reordering the
    ''' grid means checking these numbers too.
    ''' </summary>
    Dim IDX_TEMP_CURVE_OFFSET As Short = 0, IDX_TEMP_REMINDER_DIFF As Short = 1, IDX_TARGET_TEMP_BAND As Short = 2, IDX_HEATER_TEMP_BAND As Short = 3,
        IDX_COOL_DOWN_FACTOR As Short = 4, IDX_COOL_DOWN_FAST_RESPONSE As Short = 5, IDX_MIN_VENT_BELOW_HEAT As Short = 6, IDX_NON_BROOD_AREA_DIFF As Short = 7,
        IDX_LOW_HEAT_DIFF As Short = 7, IDX_LOW_HEAT_DIFF_NEW As Short = 8, IDX_HIGHT_HEAT_DIFF As Short = 9,
        IDX_RAD_LOW_DIFF As Short = 11, IDX_RAD_HIGHT_DIFF As Short = 12, IDX_RAD_IGNIT_TIME As Short = 13, IDX_LOW_DIFF_BELOW_HEAT As Short = 14,
        IDX_HIGHT_DIFF_BELOW_HEAT As Short = 15, IDX_MINIMUM_ON_TIME As Short = 10
    ''' <summary>
    ''' The table's own settings. CopyData maps it to conv_buf and the grid methods read and write
    ''' its fields. It is public, so other code can reach it directly; Reminder exposes one field
    ''' read-only.
    ''' </summary>
    Public m_structSysTempCurve As Sys_TempCurve_Struct
    ''' <summary>
    ''' Related tables whose values share this grid. InitializeTable fills them, and the two
    ''' WriteOnly properties below can replace the radiant and variable heater ones. The grid
    ''' methods dereference them with no null check, so they must be set before those methods run.
    ''' </summary>
    Dim m_objSysRadiantHeaters As Sys_RadiantHeaters, m_objSysVariabletHeaters As Sys_VariabletHeaters, m_objSysFloorHeater As Sys_FloorHeater
    ''' <summary>
    ''' Created only from memory version 11. This matches the memory-version branches above 10 that
    ''' read and write the cycle heater rows.
    ''' </summary>
    Dim m_objSysCycleHeater As Sys_CycleHeaters
    ''' <summary>
    ''' Created only from memory version 29, the same threshold at which the grid gains its three or
    ''' four THI rows.
    ''' </summary>
    Dim m_objSysTHI As Sys_THI
    ''' <summary>
    ''' Sets the table command ID, hides the column header and marks rows 8 and 12 as title rows. In
    ''' the layouts for memory versions 0 to 5, 7 and 8 to 10, these are exactly the rows that
    ''' ConvertDataFromStructureToDataTable fills with an empty string.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 101
        _ShowColumnsHeader = False
        m_listIntTitleRows.AddRange(New Integer() {8, 12})
    End Sub
    ''' <summary>
    ''' Reads the struct's reminder field. VB names are case-insensitive, so reminder and Reminder,
    ''' both used in this class, are the same member.
    ''' </summary>
    Public ReadOnly Property Reminder As Single
        Get
            Return m_structSysTempCurve.reminder
        End Get
    End Property
    ''' <summary>
    ''' Replaces the radiant heater table used for the grid. The untyped value is implicitly
    ''' converted to Sys_RadiantHeaters on assignment, so an object of another type fails at that
    ''' point.
    ''' </summary>
    Public WriteOnly Property RadiantHeatersSetPointTable
        Set(value)
            m_objSysRadiantHeaters = value
        End Set
    End Property
    ''' <summary>
    ''' Works like RadiantHeatersSetPointTable, for the variable heater table. InitializeTable
    ''' assigns this field again, so a value set here before initialization is overwritten.
    ''' </summary>
    Public WriteOnly Property VariabletHeatersSetPointTable
        Set(value)
            m_objSysVariabletHeaters = value
        End Set
    End Property
    ''' <summary>
    ''' Runs the base initialization first, then looks up the related tables by name. The cycle
    ''' heater table is fetched only from memory version 11 and the THI table only from 29. For
    ''' older versions those fields stay Nothing, so only branches guarded by the same thresholds
    ''' may touch them.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objSysRadiantHeaters = CreateObjectReference("Sys_RadiantHeaters", True, True)
        m_objSysVariabletHeaters = CreateObjectReference("Sys_VariabletHeaters", True, False)
        m_objSysFloorHeater = CreateObjectReference("Sys_FloorHeater", True, False)
        If MemoryVersion >= 11 Then
            m_objSysCycleHeater = CreateObjectReference("Sys_CycleHeaters", True, False)
        End If
        If MemoryVersion >= 29 Then
            m_objSysTHI = CreateObjectReference("Sys_THI", True, False)
        End If
    End Sub
    ''' <summary>
    ''' Sends this table first at offset 0, then each object in _RelatedObjects at the caller's
    ''' offset. A failed send of this table, or the first failure or exception in the loop, returns
    ''' False, so later tables are not sent.
    ''' </summary>
    ' The temperature and timer settings screen sends the curve as TransmitData does.
    Public Function TransmitDataForTempTimerSettings(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        Return TransmitData(Primery, offset)
    End Function

    ''' <summary>
    ''' Returns True only when this table and every related table were sent successfully. With an
    ''' empty _RelatedObjects, the result is simply the outcome of this table's own send.
    ''' </summary>
    Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        If MyBase.TransmitData(Primery, 0) Then
            For Each objTable As SolnoLio.cTable In _RelatedObjects
                Try
                    ' Each related table refreshes its buffer from its struct before sending, so
                    ' values written to it by UpdateStruct or UpdateStructFromDataTable reach the
                    ' controller. Without this call, the table would send whatever its buffer last
                    ' held.
                    objTable.CopyData(DalnoMex.DataDirection.from_system_to_array)
                    If Not objTable.TransmitData(Primery, offset) Then
                        Return False
                    End If
                Catch ex As Exception
                    ' Writes the class name, method name, two zeros and the exception message to
                    ' the shared error log; the exception is not rethrown.
                    Utilities.WriteErrorToFile("Sys_TemperatureCurve", "TransmitData", 0, 0, ex.Message)
                    Return False
                End Try
            Next
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Packs or unpacks the struct, depending on data_direction. The same counter i, starting at 1,
    ''' is handed to every ElementConverterA call, so this call order fixes the buffer layout.
    ''' Moving, removing or inserting a field, Dummy included, shifts every field after it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Min_Tun_Fan_On, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Min_Heater, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Temp_Comp_Percent, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Dummy, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Offset, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Reminder, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Target_Hyst, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Heater_Hyst, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Fast_Cool_respond, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Non_Brood_diff, data_direction, i)
    End Sub

    ''' <summary>
    ''' Removes grid rows that don't apply, by field name, and only when the program setup's vent
    ''' mode is Ventilation or Cooling; other vent modes keep every row. The removals cover the
    ''' unused heat mode's rows, the heat mode selector and, in one case, the extra radiant rows.
    ''' Any exception is logged and the result is False; otherwise it is True.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            If m_objProgramSetup.VentMode = DalnoMex.VentMode.Ventilation OrElse m_objProgramSetup.VentMode = DalnoMex.VentMode.Cooling Then

                ' Proportional mode hides the linear low and high output rows. Any other mode
                ' hides the proportional rows and the response time, and on 12CX and LG
                ' controllers also the floor response time.
                If m_enumHeatMode = DalnoMex.VarHeatMode.Proportional Then
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_LowOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_HighOutputTemperatureDiff")
                Else
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffBelowHeat")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffAboveHeat")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_ResponseTime")
                    If m_enumPlatinumType = ControllerConfiguration.ControllerType.platinum12CX Or m_enumPlatinumType = ControllerConfiguration.ControllerType.PlatinumLG Then
                        RemoveRowMDTByFieldName("SysPar_VarHeat_Floor_ResponseTime")
                    End If
                End If
                ' Hides the heat mode row from memory version 11 on, and for versions 8 to 10 only
                ' when the variable heater table is newer than version 2. Example: version 9 with
                ' table version 3 hides it, version 9 with table version 2 keeps it, and version 7
                ' always keeps it. For versions 10 and below, And evaluates every operand, so
                ' Table_Version is read even outside 8 to 10.
                If m_intMemoryVersion > 10 OrElse (m_intMemoryVersion >= 8 And m_intMemoryVersion <= 10 And m_objSysVariabletHeaters.Table_Version > 2) Then RemoveRowMDTByFieldName("SysPar_VarHeat_HeatMode")
                ' With radiant table version 2 and RadLowSet 0, only Rad_Diff_1 stays and rows 2
                ' to 24 are removed. This matches the grid filling, which writes the 23 extra
                ' radiant values only when RadLowSet is 1.
                If m_objSysRadiantHeaters.Table_Version = 2 And m_objSysRadiantHeaters.RadLowSet = 0 Then
                    RemoveRowMDTByFieldName("Rad_Diff_2")
                    RemoveRowMDTByFieldName("Rad_Diff_3")
                    RemoveRowMDTByFieldName("Rad_Diff_4")
                    RemoveRowMDTByFieldName("Rad_Diff_5")
                    RemoveRowMDTByFieldName("Rad_Diff_6")
                    RemoveRowMDTByFieldName("Rad_Diff_7")
                    RemoveRowMDTByFieldName("Rad_Diff_8")
                    RemoveRowMDTByFieldName("Rad_Diff_9")
                    RemoveRowMDTByFieldName("Rad_Diff_10")
                    RemoveRowMDTByFieldName("Rad_Diff_11")
                    RemoveRowMDTByFieldName("Rad_Diff_12")
                    RemoveRowMDTByFieldName("Rad_Diff_13")
                    RemoveRowMDTByFieldName("Rad_Diff_14")
                    RemoveRowMDTByFieldName("Rad_Diff_15")
                    RemoveRowMDTByFieldName("Rad_Diff_16")
                    RemoveRowMDTByFieldName("Rad_Diff_17")
                    RemoveRowMDTByFieldName("Rad_Diff_18")
                    RemoveRowMDTByFieldName("Rad_Diff_19")
                    RemoveRowMDTByFieldName("Rad_Diff_20")
                    RemoveRowMDTByFieldName("Rad_Diff_21")
                    RemoveRowMDTByFieldName("Rad_Diff_22")
                    RemoveRowMDTByFieldName("Rad_Diff_23")
                    RemoveRowMDTByFieldName("Rad_Diff_24")
                End If
            End If
            Return True
        Catch ex As Exception
            ' Logs with the class and method names and reports failure instead of letting the
            ' exception reach the caller.
            Utilities.WriteErrorToFile("Sys_TemperatureCurve", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the grid size that the row-filling code depends on: always two columns (key in 0, value
    ''' in 1) and a row count picked by memory version, controller type, heat mode and heater table
    ''' versions. Example: a 12CX at memory version 30, Linear mode, radiant table version 2 with
    ''' RadLowSet 1 gets 18 base rows, plus 6 * 4 - 1 = 23 radiant rows, plus 3 THI rows, giving 44.
    ''' Those are exactly rows 0 to 43, which ConvertDataFromStructureToDataTable writes for that
    ''' case.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        Select Case m_intMemoryVersion
            ' Memory versions 0 to 7 get 16 rows when the variable heater table is version 1 or
            ' the memory version is 6, and 17 otherwise. The 17th row is where versions 0 to 5 and
            ' 7 put the response time for table version 2.
            Case 0 To 7
                If m_objSysVariabletHeaters.Table_Version = 1 Then
                    m_intTableTotalRows = 16
                ElseIf m_intMemoryVersion = 6 Then
                    m_intTableTotalRows = 16
                Else
                    m_intTableTotalRows = 17
                End If
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerConfiguration.ControllerType.platinum12CX, ControllerConfiguration.ControllerType.PlatinumLG
                        ' Linear and Tds use the two-value layout for the variable and floor
                        ' heaters (18 rows). Other heat modes add a response time row to each of
                        ' them (20 rows).
                        If m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or m_enumHeatMode = DalnoMex.VarHeatMode.Tds Then
                            m_intTableTotalRows = 18
                        Else
                            m_intTableTotalRows = 20
                        End If
                        ' 6 * 4 - 1 is 23: one row each for Rad_Diff_New(1) to Rad_Diff_New(23).
                        ' Rad_Diff_New(0) is already counted in the base rows.
                        If m_objSysRadiantHeaters.Table_Version = 2 AndAlso m_objSysRadiantHeaters.RadLowSet = 1 Then m_intTableTotalRows += 6 * 4 - 1
                        ' Adds the THI settings appended at the end of the grid: 3 rows from
                        ' memory version 29, 4 from version 33.
                        If m_intMemoryVersion >= 29 Then m_intTableTotalRows += If(m_intMemoryVersion >= 33, 4, 3)
                    Case ControllerConfiguration.ControllerType.platinum11, ControllerConfiguration.ControllerType.platinum10
                        ' Platinum 10 and 11 show only the offset and reminder, in rows 0 and 1.
                        m_intTableTotalRows = 2
                    Case Else
                        ' Other controllers get 16 rows for variable heater table version 1 or
                        ' memory version 6. Table version 3 gives 20 in Proportional mode and 19
                        ' otherwise, and any other table version gives 17. Only this last group
                        ' adds the radiant and THI rows.
                        If m_objSysVariabletHeaters.Table_Version = 1 Then
                            m_intTableTotalRows = 16
                        ElseIf m_intMemoryVersion = 6 Then
                            m_intTableTotalRows = 16
                        Else
                            If m_objSysVariabletHeaters.Table_Version = 3 Then
                                If m_enumHeatMode = DalnoMex.VarHeatMode.Proportional Then
                                    m_intTableTotalRows = 20
                                Else
                                    m_intTableTotalRows = 19
                                End If
                            Else
                                m_intTableTotalRows = 17
                            End If
                            ' Adds the same 23 extra radiant rows and THI rows as for 12CX/LG.
                            If m_objSysRadiantHeaters.Table_Version = 2 AndAlso m_objSysRadiantHeaters.RadLowSet = 1 Then m_intTableTotalRows += 6 * 4 - 1
                            If m_intMemoryVersion >= 29 Then m_intTableTotalRows += If(m_intMemoryVersion >= 33, 4, 3)
                        End If
                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Fills column 1 of the grid from the struct and the related tables. Column 0 keys are
    ''' expected to be in place already, except the few rows whose key depends on the mode, which
    ''' are written here too. The layout has four shapes: memory version 6, versions 0 to 5 and 7,
    ''' versions 8 to 10, and all later versions, where a running counter j numbers the rows.
    ''' Afterwards UpdateHelpArray records the shown values, which CheckValidation uses to put back
    ''' a rejected edit.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim i, j As Integer
        ' For memory versions 0 to 7, LowHeat turns Min_Heater 0, 1 or 2 into a language key;
        ' later versions show the number itself. heat_mode_str does the same for the variable
        ' heater HeatMode, and its third entry is the composite string
        ' LangKey_ParametersOnly_3||$LangKey_Linear|| ||$LangKey_Valve. A value past the end of
        ' either list throws ArgumentOutOfRangeException.
        Dim LowHeat As New List(Of String)({"LangKey_NONE", "LangKey_ZONE", "LangKey_Average"}), heat_mode_str As New List(Of String)({"LangKey_Proportional", "LangKey_Linear", String.Format("LangKey_ParametersOnly_3{0}$LangKey_Linear{1} {2}$LangKey_Valve", "||", "||", "||")})
        j = 0
        Select Case m_intMemoryVersion
            ' Memory version 6 has no non-brood row, so everything from row 7 on sits one row
            ' higher than in versions 0 to 5 and 7. Rows 7 and 11 are left empty, and the response
            ' time is always in row 15.
            Case 6
                dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                dg_table.Item(6, 1) = LowHeat(m_structSysTempCurve.Min_Heater)
                dg_table.Item(7, 1) = ""
                dg_table.Item(8, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                dg_table.Item(10, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                dg_table.Item(11, 1) = ""
                dg_table.Item(12, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                dg_table.Item(14, 1) = heat_mode_str(m_objSysVariabletHeaters.HeatMode)
                dg_table.Item(15, 1) = m_objSysVariabletHeaters.ResponseTime
            ' Versions 0 to 5 and 7 add the non-brood diff at row 7 and leave rows 8 and 12 empty.
            ' Row 16, the response time, is written only when the variable heater table is version
            ' 2.
            Case 0 To 5, 7
                dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                dg_table.Item(6, 1) = LowHeat(m_structSysTempCurve.Min_Heater)
                dg_table.Item(7, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                dg_table.Item(8, 1) = ""
                dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                dg_table.Item(10, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                dg_table.Item(11, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                dg_table.Item(12, 1) = ""
                dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                dg_table.Item(15, 1) = heat_mode_str(m_objSysVariabletHeaters.HeatMode)
                If m_objSysVariabletHeaters.Table_Version = 2 Then dg_table.Item(16, 1) = m_objSysVariabletHeaters.ResponseTime
            ' Versions 8 to 10 fill rows 0 to 8 here and let the radiant table write its own rows
            ' into the same grid. Row 12 is then set empty after that call, so it stays blank
            ' whatever the radiant table wrote. Min_Heater is shown as a raw number, not through
            ' LowHeat.
            Case 8 To 10
                dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                dg_table.Item(6, 1) = m_structSysTempCurve.Min_Heater
                dg_table.Item(7, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                dg_table.Item(8, 1) = ""

                m_objSysRadiantHeaters.ConvertDataFromStructureToDataTable(dg_table, SelectedLanguage)
                dg_table.Item(12, 1) = ""
                Select Case m_objSysVariabletHeaters.Table_Version
                    Case 1, 2
                        dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                        dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                        ' Here the heat mode is shown as its number, not through heat_mode_str.
                        ' Table version 2 also writes the response time key into column 0 of row
                        ' 16.
                        dg_table.Item(15, 1) = CType(m_objSysVariabletHeaters.HeatMode, Byte)
                        If m_objSysVariabletHeaters.Table_Version = 2 Then
                            dg_table.Item(16, 0) = "SysPar_VarHeat_ResponseTime"
                            dg_table.Item(16, 1) = m_objSysVariabletHeaters.ResponseTime
                        End If

                    ' For newer variable heater tables, Proportional mode fills rows 13 to 15 with
                    ' the above-heat diff, below-heat diff and response time. Other modes fill
                    ' only rows 13 and 14, with the low and high output diffs.
                    Case Else
                        If m_enumHeatMode = DalnoMex.VarHeatMode.Proportional Then
                            dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.DiffAboveHeat)
                            dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)
                            dg_table.Item(15, 1) = m_objSysVariabletHeaters.ResponseTime
                        Else
                            dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                            dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                        End If

                End Select

            ' Memory version 11 and later. Platinum 10 and 11 get rows 0 and 1 only. Exit Select
            ' leaves the controller-type Select, and UpdateHelpArray still runs.
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerConfiguration.ControllerType.platinum11, ControllerConfiguration.ControllerType.platinum10
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        Exit Select
                    Case Else

                        ' j is advanced after each write, so every optional block below shifts all
                        ' later rows. UpdateStruct must advance its counter through the same
                        ' blocks in the same order.
                        j = 0
                        dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Offset)
                        j += 1
                        dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        j += 1
                        dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                        j += 1
                        dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                        j += 1
                        dg_table.Item(j, 1) = m_structSysTempCurve.Temp_Comp_Percent
                        j += 1
                        dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                        j += 1
                        dg_table.Item(j, 1) = m_structSysTempCurve.Min_Heater
                        j += 1
                        ' 12CX and LG have no non-brood row, so their cycle heater rows start at 7
                        ' instead of 8, and everything after moves up one.
                        If m_enumPlatinumType <> ControllerConfiguration.ControllerType.platinum12CX AndAlso m_enumPlatinumType <> ControllerConfiguration.ControllerType.PlatinumLG Then
                            dg_table.Item(j, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                            j += 1
                        End If
                        dg_table.Item(j, 1) = DiffToView(m_objSysCycleHeater.Low_Diff)
                        j += 1
                        dg_table.Item(j, 1) = DiffToView(m_objSysCycleHeater.High_Diff)
                        j += 1
                        ' j now points at the Min_On_Time row: 9 on 12CX and LG, 10 elsewhere.
                        ' Each radiant branch below increments j before writing.
                        dg_table.Item(j, 1) = m_objSysCycleHeater.Min_On_Time
                        ' Radiant table version 2 shows RadLowSet, ignition time, high diff and
                        ' the first low diff. Only when RadLowSet is 1 does it add 23 more low
                        ' diffs, Rad_Diff_New(1) to (23). On a 12CX that is rows 10 to 13, then
                        ' rows 14 to 36.
                        If m_objSysRadiantHeaters.Table_Version = 2 Then
                            j += 1
                            dg_table.Item(j, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.RadLowSet
                            j += 1
                            dg_table.Item(j, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(0))

                            If m_objSysRadiantHeaters.RadLowSet = 1 Then
                                For i = 1 To 23
                                    j += 1
                                    dg_table.Item(j, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(i))
                                Next
                            End If
                        Else
                            ' Older radiant tables show the low diff, high diff and ignition time
                            ' in three rows, in that order. That order differs from the version 2
                            ' order above.
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                            j += 1
                            dg_table.Item(j, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time

                        End If
                        ' Moves j past the last radiant row so the variable heater rows start on a
                        ' fresh row. The heater branches below write and then increment, leaving j
                        ' on the next free row.
                        j += 1
                        ' Linear and Tds show two output diffs. Other modes show the above-heat
                        ' diff, the below-heat diff and the response time, which is the extra row
                        ' SetRowsAndColsNum counts for non-linear modes.
                        If m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or m_enumHeatMode = DalnoMex.VarHeatMode.Tds Then
                            dg_table.Item(j, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                            j += 1
                        Else
                            dg_table.Item(j, 1) = DiffToView(m_objSysVariabletHeaters.DiffAboveHeat)
                            j += 1
                            dg_table.Item(j, 1) = DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)
                            j += 1
                            dg_table.Item(j, 1) = m_objSysVariabletHeaters.ResponseTime
                            j += 1
                        End If

                        ' Only 12CX and LG have floor heater rows. Their column 0 keys are written
                        ' here because the same two key names label the low and high pair in
                        ' Linear and Tds mode and the above and below-heat pair otherwise;
                        ' proportional mode adds a third, response time row. GetMinMaxValue,
                        ' CheckValidation and UpdateStructFromDataTable all find these rows by
                        ' those keys.
                        If m_enumPlatinumType = ControllerConfiguration.ControllerType.platinum12CX Or m_enumPlatinumType = ControllerConfiguration.ControllerType.PlatinumLG Then

                            If m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or m_enumHeatMode = DalnoMex.VarHeatMode.Tds Then
                                dg_table.Item(j, 0) = "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                                dg_table.Item(j, 1) = DiffToView(m_objSysFloorHeater.LowOutputTemperatureDiff)
                                j += 1
                                dg_table.Item(j, 0) = "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                                dg_table.Item(j, 1) = DiffToView(m_objSysFloorHeater.HighOutputTemperatureDiff)

                            Else
                                dg_table.Item(j, 0) = "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                                dg_table.Item(j, 1) = DiffToView(m_objSysFloorHeater.DiffAboveHeat)
                                j += 1
                                dg_table.Item(j, 0) = "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                                dg_table.Item(j, 1) = DiffToView(m_objSysFloorHeater.DiffBelowHeat)
                                j += 1
                                dg_table.Item(j, 0) = "SysPar_VarFloorHeat_ResponseTime"
                                dg_table.Item(j, 1) = m_objSysFloorHeater.ResponseTime

                            End If
                            ' Leaves j on the first free row, where the THI block starts.
                            j += 1
                        End If
                        ' THI rows go last. From memory version 33 they are the RH set, the target
                        ' offset and separate above- and below-reference offsets (4 rows).
                        ' Versions 29 to 32 have the RH set, the target offset and a single max
                        ' offset (3 rows). The RH set is shown unconverted, and the offsets go
                        ' through DiffToView.
                        If m_intMemoryVersion >= 29 Then
                            If m_intMemoryVersion >= 33 Then
                                dg_table.Item(j, 1) = m_objSysTHI.Thi_RhSet_Ver33
                                j += 1
                                dg_table.Item(j, 1) = DiffToView(m_objSysTHI.Thi_TargetTempOffset_Ver33)
                                j += 1
                                dg_table.Item(j, 1) = DiffToView(m_objSysTHI.MaxTempOffsetAboveRef_Ver33)
                                j += 1
                                dg_table.Item(j, 1) = DiffToView(m_objSysTHI.MaxTempOffsetBelowRef_Ver33)
                            Else
                                dg_table.Item(j, 1) = m_objSysTHI.Thi_RhSet
                                j += 1
                                dg_table.Item(j, 1) = DiffToView(m_objSysTHI.Thi_TargetTempOffset)
                                j += 1
                                dg_table.Item(j, 1) = DiffToView(m_objSysTHI.Max_TempOffset)
                            End If
                        End If
                End Select 'platinum10 vs other
        End Select 'mem ver
        ' Runs after every branch, so help_array mirrors what was just shown, including the blank
        ' rows.
        UpdateHelpArray(dg_table)
    End Sub


    ''' <summary>
    ''' Reads the edited grid back into the struct and related tables by row number, the reverse of
    ''' ConvertDataFromStructureToDataTable. Values shown through DiffToView are stored through
    ''' DiffToTransmit, and counts, times and selectors are cast to their field types. These row
    ''' numbers must match the grid filling and SetRowsAndColsNum, or values land in the wrong
    ''' fields. There is no handler here, so a cast of non-numeric text throws to the caller.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i, j As Integer
        Select Case m_intMemoryVersion
            ' Memory version 6 reads rows 0 to 6, 8 to 10 and 12 to 15, skipping the blank rows 7
            ' and 11.
            Case 6
                m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                m_structSysTempCurve.reminder = DiffToTransmit(dg_table.Item(1, 1))
                m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                m_structSysTempCurve.Temp_Comp_Percent = dg_table.Item(4, 1)
                m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                m_structSysTempCurve.Min_Heater = CType(dg_table.Item(6, 1), Byte)
                m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(8, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(10, 1)
                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(12, 1))
                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                m_objSysVariabletHeaters.VarHeatMode = dg_table.Item(14, 1)
                m_objSysVariabletHeaters.ResponseTime = dg_table.Item(15, 1)
            ' Versions 0 to 5 and 7 skip the blank rows 8 and 12. They read the response time from
            ' row 16 only for variable heater table version 2, the only case in which it was
            ' written.
            Case 0 To 5, 7
                m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                m_structSysTempCurve.reminder = DiffToTransmit(dg_table.Item(1, 1))
                m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                m_structSysTempCurve.Temp_Comp_Percent = CType(dg_table.Item(4, 1), Byte)
                m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                m_structSysTempCurve.Min_Heater = CType(dg_table.Item(6, 1), Byte)
                m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(10, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(11, 1)
                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                m_objSysVariabletHeaters.VarHeatMode = CType(dg_table.Item(15, 1), Byte)
                If m_objSysVariabletHeaters.Table_Version = 2 Then m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(16, 1), Int16)


            ' Versions 8 to 10 branch on controller type. Platinum 10 and 11 read two rows, 12CX
            ' and LG read fixed rows up to 20 including the floor heater, and other controllers
            ' read the variable heater rows according to the table version.
            Case 8 To 10
                Select Case m_enumPlatinumType
                    Case ControllerConfiguration.ControllerType.platinum11, ControllerConfiguration.ControllerType.platinum10
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        Exit Select
                    Case ControllerConfiguration.ControllerType.platinum12CX, ControllerConfiguration.ControllerType.PlatinumLG
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = dg_table.Item(4, 1)
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CType(dg_table.Item(6, 1), Byte)
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(8, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(10, 1)
                        m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(12, 1))
                        m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                        m_objSysVariabletHeaters.VarHeatMode = CType(dg_table.Item(14, 1), Byte)
                        m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(15, 1), Int16)
                        m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(17, 1))
                        m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(18, 1))
                        m_objSysFloorHeater.Mode = CType(dg_table.Item(19, 1), Byte)
                        m_objSysFloorHeater.ResponseTime = CType(dg_table.Item(20, 1), Int16)
                        Exit Select
                    Case Else
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = dg_table.Item(4, 1)
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CType(dg_table.Item(6, 1), Byte)
                        m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(10, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(11, 1)
                        ' Table version 1 reads the low diff, high diff and heat mode from rows 13
                        ' to 15, and version 2 adds the response time from row 16. Newer versions
                        ' read rows 13 to 15 as above-heat diff, below-heat diff and response time
                        ' in Proportional mode, or only rows 13 and 14 as output diffs otherwise.
                        Select Case m_objSysVariabletHeaters.Table_Version
                            Case 1
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                m_objSysVariabletHeaters.VarHeatMode = CType(dg_table.Item(15, 1), Byte)
                            Case 2
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                m_objSysVariabletHeaters.VarHeatMode = CType(dg_table.Item(15, 1), Byte)
                                m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(16, 1), Int16)
                            Case Else
                                If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Proportional Then
                                    m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(13, 1))
                                    m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(14, 1))
                                    m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(15, 1), Int16)
                                Else
                                    m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                    m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                End If
                        End Select
                        Exit Select
                End Select 'platinum 11,10 vs all
            ' Memory version 11 and later, following the counter-based layout of the grid filling.
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerConfiguration.ControllerType.platinum12CX, ControllerConfiguration.ControllerType.PlatinumLG
                        ' On 12CX and LG, i ends at 9 on the Min_On_Time row, because these
                        ' controllers have no non-brood row.
                        i = 0
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_structSysTempCurve.Temp_Comp_Percent = dg_table.Item(i, 1)
                        i += 1
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_structSysTempCurve.Min_Heater = CType(dg_table.Item(i, 1), Byte)
                        i += 1
                        m_objSysCycleHeater.Low_Diff = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_objSysCycleHeater.High_Diff = DiffToTransmit(dg_table.Item(i, 1))
                        i += 1
                        m_objSysCycleHeater.Min_On_Time = CType(dg_table.Item(i, 1), Int32)
                        If m_objSysRadiantHeaters.Table_Version = 2 Then
                            ' Records whether RadLowSet was nonzero before row 10 overwrites it.
                            ' The 23 extra low diffs are read only if it was nonzero and RadLowSet
                            ' now reports 1. So the loop reads only rows that the grid was built
                            ' with.
                            Dim temp_rad_type As Boolean = m_objSysRadiantHeaters.m_structRadiantHeaters.RadLowSet <> 0

                            ' Radiant version 2 rows are fixed at 10 to 13 here. j then continues
                            ' from 13, the Rad_Diff_New(0) row.
                            m_objSysRadiantHeaters.m_structRadiantHeaters.RadLowSet = dg_table.Item(10, 1)
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(11, 1)
                            m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(12, 1))
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(0) = DiffToTransmit(dg_table.Item(13, 1))
                            j = 13
                            If m_objSysRadiantHeaters.RadLowSet = 1 And temp_rad_type = True Then
                                ' Rows 14 to 36 hold Rad_Diff_New(1) to (23), and j ends on 36.
                                For k As Integer = 1 To 23
                                    j += 1
                                    m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(k) = DiffToTransmit(dg_table.Item(j, 1))
                                Next

                            End If
                            ' j is incremented before each read. In Linear or Tds mode, the next
                            ' four rows give the variable heater diffs and then the floor heater
                            ' diffs; other modes read six rows, including both response times.
                            ' Example with the 23 extra rows in Linear mode: rows 37 and 38, then
                            ' 39 and 40.
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Linear Or m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Tds Then
                                j += 1
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(j, 1))

                                j += 1
                                m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(j, 1))
                            Else
                                j += 1
                                m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(j, 1), Int16)

                                j += 1
                                m_objSysFloorHeater.DiffAboveHeat = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysFloorHeater.DiffBelowHeat = DiffToTransmit(dg_table.Item(j, 1))
                                j += 1
                                m_objSysFloorHeater.ResponseTime = CType(dg_table.Item(j, 1), Int16)
                            End If
                            ' Sets i to the row after the last one read (41 in the example above),
                            ' where the THI block starts.
                            i = j + 1
                        Else
                            ' Older radiant tables: i moves from 9 to rows 10 to 12 for the low
                            ' diff, high diff and ignition time, then to 13 for the heater rows.
                            ' Each read here is followed by an increment, so i afterwards already
                            ' sits on the first THI row: 17 in Linear or Tds mode, 19 otherwise.
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(i, 1))
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(i, 1))
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(i, 1)
                            i += 1
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Linear Or m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Tds Then
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                            Else
                                m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(i, 1), Int16)
                                i += 1
                                m_objSysFloorHeater.DiffAboveHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysFloorHeater.DiffBelowHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysFloorHeater.ResponseTime = CType(dg_table.Item(i, 1), Int16)
                                i += 1
                            End If
                        End If

                        ' On 12CX and LG, i already points at the first THI row, so each value is
                        ' read before i advances. The row order matches the THI block in the grid
                        ' filling.
                        If m_intMemoryVersion >= 29 Then
                            If m_intMemoryVersion >= 33 Then
                                m_objSysTHI.Thi_RhSet_Ver33 = CType(dg_table.Item(i, 1), Byte)
                                i += 1
                                m_objSysTHI.Thi_TargetTempOffset_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.MaxTempOffsetAboveRef_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.MaxTempOffsetBelowRef_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                            Else
                                m_objSysTHI.Thi_RhSet = CType(dg_table.Item(i, 1), Byte)
                                i += 1
                                m_objSysTHI.Thi_TargetTempOffset = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.Max_TempOffset = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                            End If
                        End If

                    ' Platinum 10 and 11 read only the offset and reminder.
                    Case ControllerConfiguration.ControllerType.platinum11, ControllerConfiguration.ControllerType.platinum10
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                    ' Other controllers use fixed rows 0 to 10: the non-brood diff at 7 and the
                    ' cycle heater at 8 to 10.
                    Case Else
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = dg_table.Item(4, 1)
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CType(dg_table.Item(6, 1), Byte)
                        m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))
                        m_objSysCycleHeater.Low_Diff = DiffToTransmit(dg_table.Item(8, 1))
                        m_objSysCycleHeater.High_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysCycleHeater.Min_On_Time = CType(dg_table.Item(10, 1), Int32)
                        ' Row 11 is the first radiant row on these controllers. Example for
                        ' radiant version 2 without the extra rows, in Linear mode: RadLowSet 11,
                        ' ignition 12, high diff 13, first low diff 14, output diffs 15 and 16,
                        ' and the THI rows from 17.
                        i = 11
                        If m_objSysRadiantHeaters.Table_Version = 2 Then
                            ' Same check as in the 12CX branch: the 23 extra low diffs, rows 15 to
                            ' 37, are read only when RadLowSet was nonzero before row 11 overwrote
                            ' it and now reports 1.
                            Dim temp_rad_type As Boolean = m_objSysRadiantHeaters.m_structRadiantHeaters.RadLowSet <> 0
                            m_objSysRadiantHeaters.m_structRadiantHeaters.RadLowSet = dg_table.Item(i, 1)
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(i, 1)
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(i, 1))
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(0) = DiffToTransmit(dg_table.Item(i, 1))
                            If m_objSysRadiantHeaters.RadLowSet = 1 And temp_rad_type = True Then
                                For k As Integer = 1 To 23
                                    i += 1
                                    m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff_New(k) = DiffToTransmit(dg_table.Item(i, 1))
                                Next
                            End If
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Linear Or m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Tds Then
                                i += 1
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))

                            Else
                                i += 1
                                m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(i, 1), Int16)

                            End If
                        Else
                            ' Older radiant tables read the low diff, high diff and ignition time
                            ' from rows 11 to 13, then the heater diffs from row 14. The last
                            ' heater read leaves i on that row: 15 in Linear or Tds mode, 16
                            ' otherwise.
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(i, 1))
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(i, 1))
                            i += 1
                            m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = dg_table.Item(i, 1)
                            i += 1
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Linear Or m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Tds Then
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(i, 1))
                            Else
                                m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysVariabletHeaters.ResponseTime = CType(dg_table.Item(i, 1), Int16)
                            End If
                        End If

                        ' Both radiant paths leave i on the last row read, so each THI value is
                        ' preceded by an increment. For example, after row 16 the RH set comes
                        ' from row 17.
                        If m_intMemoryVersion >= 29 Then
                            If m_intMemoryVersion >= 33 Then
                                i += 1
                                m_objSysTHI.Thi_RhSet_Ver33 = CType(dg_table.Item(i, 1), Byte)
                                i += 1
                                m_objSysTHI.Thi_TargetTempOffset_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.MaxTempOffsetAboveRef_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.MaxTempOffsetBelowRef_Ver33 = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                            Else

                                i += 1
                                m_objSysTHI.Thi_RhSet = CType(dg_table.Item(i, 1), Byte)
                                i += 1
                                m_objSysTHI.Thi_TargetTempOffset = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                                m_objSysTHI.Max_TempOffset = DiffToTransmit(dg_table.Item(i, 1))
                                i += 1
                            End If
                        End If

                End Select 'platinum11,10 vs all
        End Select
    End Sub
    ''' <summary>
    ''' Returns the allowed range for a row's value by the key in column 0, taking only the text
    ''' before the first dot. So SysPar_TempCurv_Offset.1 still matches SysPar_TempCurv_Offset. The
    ''' shared result is first reset to 0, 0 and an empty message, which is what unmatched keys get
    ''' back.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Int32, ByVal col_num As Int32, ByVal dt_table As DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Dim key As String

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        key = CStr(dt_table.Rows(row_num)(0)).Split(".")(0)

        Select Case key
            Case "SysPar_TempCurv_Offset"
                m_objNumricMinMaxValue = GetOffsetBoundaries()
            Case "SysPar_TempCurv_Reminder"
                m_objNumricMinMaxValue = GetReminderBoundaries()
            Case "SysPar_TempCurv_Target_Hyst"
                m_objNumricMinMaxValue = GetTargetTempBandBoundaries()
            Case "SysPar_TempCurv_Heater_Hyst"
                m_objNumricMinMaxValue = GetHeaterTempBandBoundaries()
            Case "SysPar_TempCurv_Non_Brood_diff", "SysPar_TimeTemp_NonBroodDiff"
                m_objNumricMinMaxValue = GetNonBroodAreaDiffBoundaries()
            Case "SysPar_VarHeat_LowOutputTemperatureDiff", "SysPar_VarHeat_Linear_LowOutputTemperatureDiff", "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                m_objNumricMinMaxValue = GetSysTemperatureCurveLowHeatDiffBoundaries()
            Case "SysPar_VarHeat_Linear_HighOutputTemperatureDiff"
                ' A high output diff may not go below the current low output diff. Its lower bound
                ' is column 1 of the row keyed SysPar_VarHeat_Linear_LowOutputTemperatureDiff,
                ' found with DataTable.Select, and its upper bound is DiffToView(18). That row
                ' must exist, or indexing the empty Select result throws.
                Dim row As DataRow = dt_table.Select("Key='SysPar_VarHeat_Linear_LowOutputTemperatureDiff'")(0)
                Dim index As Integer = dt_table.Rows.IndexOf(row)
                m_objNumricMinMaxValue.MaxValue = DiffToView(18)
                m_objNumricMinMaxValue.MinValue = dt_table(index)(1)

            Case "SysPar_VarHeat_HighOutputTemperatureDiff"
                Dim row As DataRow = dt_table.Select("Key='SysPar_VarHeat_LowOutputTemperatureDiff'")(0)
                Dim index As Integer = dt_table.Rows.IndexOf(row)
                m_objNumricMinMaxValue.MaxValue = DiffToView(18)
                m_objNumricMinMaxValue.MinValue = dt_table(index)(1)
            ' The floor high row takes its lower bound from the floor low row in Linear or Tds
            ' mode. In other modes it takes it from the row keyed
            ' SysPar_VarHeat_Proportional_DiffAboveHeat.
            Case "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                If m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or m_enumHeatMode = DalnoMex.VarHeatMode.Tds Then
                    Dim row As DataRow = dt_table.Select("Key='SysPar_VarHeat_Floor_LowOutputTemperatureDiff'")(0)
                    Dim index As Integer = dt_table.Rows.IndexOf(row)
                    m_objNumricMinMaxValue.MaxValue = DiffToView(18)
                    m_objNumricMinMaxValue.MinValue = dt_table(index)(1)
                Else
                    Dim row As DataRow = dt_table.Select("Key='SysPar_VarHeat_Proportional_DiffAboveHeat'")(0)
                    Dim index As Integer = dt_table.Rows.IndexOf(row)
                    m_objNumricMinMaxValue.MaxValue = DiffToView(18)
                    m_objNumricMinMaxValue.MinValue = dt_table(index)(1)

                End If

            Case "SysPar_RadHeat_Rad_Diff"
                m_objNumricMinMaxValue = GetRadiantLowDiffBoundaries()
            Case "SysPar_RadHeat_High_Rad_Diff"
                m_objNumricMinMaxValue = GetRadiantHighDiffBoundaries()
            Case "SysPar_VarHeat_Proportional_DiffAboveHeat"
                m_objNumricMinMaxValue = GetLowDiffBelowHeatBoundaries()
            Case "SysPar_VarHeat_Proportional_DiffBelowHeat"
                ' The below-heat diff's lower bound is column 1 of the fixed row
                ' IDX_LOW_DIFF_BELOW_HEAT (14), converted to Single.
                m_objNumricMinMaxValue = GetHighDiffBelowHeatBoundaries(CSng(dt_table.Rows(CInt(IDX_LOW_DIFF_BELOW_HEAT))(1)))
            Case "SysPar_TempCurv_Fast_Cool_respond"
                m_objNumricMinMaxValue = GetCoolDownFastResponseBoundaries()
            Case "SysPar_CycleHeater_Low_Diff"
                m_objNumricMinMaxValue = GetCycleHeaterLowDiffBoundaries()
            Case "SysPar_CycleHeater_High_Diff"
                ' Picks the row holding the cycle heater low diff, whose value becomes this row's
                ' lower bound. From memory version 21 it is IDX_LOW_HEAT_DIFF_NEW (8), except on
                ' 12CX and LG, which use IDX_LOW_HEAT_DIFF (7), as do all versions below 21. From
                ' version 27, 3 is added. Example: version 30 on a 12CX gives 7 + 3 = 10, another
                ' controller gives 8 + 3 = 11, and version 15 gives 7. The value is read from
                ' column col_num of that row.
                Dim HIGHT_HEAT_DIFF As Byte
                If m_intMemoryVersion >= 21 Then
                    If m_enumPlatinumType <> ControllerConfiguration.ControllerType.platinum12CX AndAlso m_enumPlatinumType <> ControllerConfiguration.ControllerType.PlatinumLG Then
                        HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF_NEW
                    Else
                        HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF
                    End If
                Else
                    HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF
                End If
                If m_intMemoryVersion >= 27 Then HIGHT_HEAT_DIFF += 3
                m_objNumricMinMaxValue = GetCycleHeaterHighDiffBoundaries(CSng(dt_table.Rows(HIGHT_HEAT_DIFF)(col_num)))
            ' All 24 radiant low diff rows share one range, the same one as
            ' SysPar_RadHeat_Rad_Diff.
            Case "Rad_Diff_1", "Rad_Diff_2", "Rad_Diff_3", "Rad_Diff_4", "Rad_Diff_5", "Rad_Diff_6", "Rad_Diff_7", "Rad_Diff_8", "Rad_Diff_9", "Rad_Diff_10" _
                , "Rad_Diff_11" _
                , "Rad_Diff_12"
                m_objNumricMinMaxValue = GetRadiantLowDiffBoundaries()
            Case "Rad_Diff_13", "Rad_Diff_14", "Rad_Diff_15", "Rad_Diff_16", "Rad_Diff_17", "Rad_Diff_18", "Rad_Diff_19", "Rad_Diff_20", "Rad_Diff_21", "Rad_Diff_22" _
                , "Rad_Diff_23" _
                , "Rad_Diff_24"
                m_objNumricMinMaxValue = GetRadiantLowDiffBoundaries()

        End Select
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Checks a new cell value against a copy of the table taken before the change and returns that
    ''' copy with the change applied. If CheckDefaultValidation fails, the cell is reset from
    ''' help_array and the copy is returned at once. Otherwise the column 0 key picks a range into
    ''' min_value and max_value, using the same helpers as GetMinMaxValue. A few keys adjust a
    ''' neighbouring row or return early, and the value is then written to both help_array and the
    ''' copy.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim max_value As Object = 0, min_value As Object = 0
        ' Works on a copy so TableDataBeforeChange is left as it was; every change goes into
        ' CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Success
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.Success Then
            ' help_array holds the last accepted value for each cell, set by UpdateHelpArray and
            ' by the accepting paths below, so a failed default check puts that value back.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

            Return m_objCheckValidationResult
        End If

        Dim key As String

        key = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(".")(0)
        Select Case key
            Case "SysPar_TempCurv_Offset"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetOffsetBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_TempCurv_Reminder"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetReminderBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_TempCurv_Target_Hyst"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetTargetTempBandBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_TempCurv_Heater_Hyst"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetHeaterTempBandBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_TempCurv_Non_Brood_diff"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetNonBroodAreaDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            ' Keys with an empty Case body, such as this one, go straight to the final write below
            ' with min_value and max_value left at 0.
            Case "SysPar_TempCurv_Temp_Comp_Percent"
            Case "SysPar_TempCurv_Fast_Cool_respond"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetCoolDownFastResponseBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            ' The min heater key and both response time keys skip any range; the value is stored
            ' and returned immediately.
            Case "SysPar_TempCurv_Min_Heater"
                If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult
            Case "SysPar_CycleHeater_Low_Diff"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetCycleHeaterLowDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            ' Same row choice as in GetMinMaxValue, but the lower bound is read from the copy of
            ' the table made before this change.
            Case "SysPar_CycleHeater_High_Diff"
                Dim HIGHT_HEAT_DIFF As Byte
                If m_intMemoryVersion >= 21 Then

                    If m_enumPlatinumType <> ControllerConfiguration.ControllerType.platinum12CX AndAlso m_enumPlatinumType <> ControllerConfiguration.ControllerType.PlatinumLG Then
                        HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF_NEW
                    Else
                        HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF
                    End If
                Else
                    HIGHT_HEAT_DIFF = IDX_LOW_HEAT_DIFF
                End If
                If m_intMemoryVersion >= 27 Then HIGHT_HEAT_DIFF += 3
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject =
                        GetCycleHeaterHighDiffBoundaries(CSng(m_objCheckValidationResult.CheckValidationChanges.Rows(HIGHT_HEAT_DIFF)(col_num)))
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_RadHeat_Rad_Diff"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetRadiantLowDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_RadHeat_High_Rad_Diff"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetRadiantHighDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "Rad_Diff_1", "Rad_Diff_2", "Rad_Diff_3", "Rad_Diff_4", "Rad_Diff_5", "Rad_Diff_6", "Rad_Diff_7", "Rad_Diff_8", "Rad_Diff_9", "Rad_Diff_10" _
                , "Rad_Diff_11" _
                , "Rad_Diff_12"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetRadiantLowDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "Rad_Diff_13", "Rad_Diff_14", "Rad_Diff_15", "Rad_Diff_16", "Rad_Diff_17", "Rad_Diff_18", "Rad_Diff_19", "Rad_Diff_20", "Rad_Diff_21", "Rad_Diff_22" _
                , "Rad_Diff_23" _
                , "Rad_Diff_24"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetRadiantLowDiffBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_RadHeat_Ignition_Rad_Time"
            ' If the new low output diff exceeds the stored high output diff, the same value is
            ' also written to the next row, so high stays at least as large as low. Example: a new
            ' low of 4.0 against a high of 3.5 sets the next row to 4.0 too. The comparison uses
            ' the variable heater table's value through DiffToView, not the grid cell, and relies
            ' on the high row sitting directly below the low row.
            Case "SysPar_VarHeat_LowOutputTemperatureDiff"
                If System.Convert.ToDecimal(value) > System.Convert.ToDecimal(DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                End If
            Case "SysPar_VarHeat_Linear_LowOutputTemperatureDiff"
                If System.Convert.ToDecimal(value) > System.Convert.ToDecimal(DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                End If
            ' The floor low row follows the same rule, but compares against the variable heater
            ' table's DiffBelowHeat.
            Case "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                If System.Convert.ToDecimal(value) > System.Convert.ToDecimal(DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                End If
            ' The cycle heater minimum on time uses the shared 0 to 999 response time range.
            Case "SysPar_CycleHeater_Min_On_Time"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetResponseTimeBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
            Case "SysPar_VarHeat_Linear_HighOutputTemperatureDiff"
            Case "SysPar_VarHeat_HighOutputTemperatureDiff"

            Case "SysPar_VarHeat_ResponseTime", "SysPar_VarFloorHeat_ResponseTime"
                If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult
            Case "SysPar_VarHeat_Proportional_DiffAboveHeat"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetLowDiffBelowHeatBoundaries()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_VarHeat_Proportional_DiffBelowHeat"
                ' Reads the below-heat lower bound from row 14 of the table as it was before the
                ' change, just as GetMinMaxValue reads it from its own table.
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetHighDiffBelowHeatBoundaries(CSng(TableDataBeforeChange.Rows(CInt(IDX_LOW_DIFF_BELOW_HEAT))(1)))
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            ' The RH set has no range here. The THI offsets take their ranges from
            ' GetTHI_TargetTempOffset and GetTHI_MaxTempOffset.
            Case "SysPar_THI_RH_Set"
            Case "SysPar_THI_TargetTempOffset"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetTHI_TargetTempOffset()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue
            Case "SysPar_THI_MaxTempOffset", "SysPar_THI_MaxTempOffsetAboveRef", "SysPar_THI_MaxTempOffsetBelowRef"
                Dim numricMinMaxValueObject As DalnoMex.NumricMinMaxValueObject = GetTHI_MaxTempOffset()
                min_value = numricMinMaxValueObject.MinValue
                max_value = numricMinMaxValueObject.MaxValue

        End Select
        ' The accepted value becomes the new restore point in help_array and is written into the
        ' returned copy.
        If help_array IsNot Nothing Then help_array(row_num, col_num) = value
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Each range helper builds a new object, so a caller that keeps the result doesn't share it
    ''' with later calls. Temperature differences pass through DiffToView, so the limits are in the
    ''' same form as the grid values. The offset allows -5.5 to 5.5 before conversion.
    ''' </summary>
    Private Function GetOffsetBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(-5.5)
        numricMinMaxValueObject.MaxValue = DiffToView(5.5)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Reminder range: 0 to 55 before DiffToView.
    ''' </summary>
    Private Function GetReminderBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0)
        numricMinMaxValueObject.MaxValue = DiffToView(55)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Target temperature band range: 0.2 to 2 before DiffToView.
    ''' </summary>
    Private Function GetTargetTempBandBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.2)
        numricMinMaxValueObject.MaxValue = DiffToView(2)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Heater temperature band range: 0.2 to 10 before DiffToView.
    ''' </summary>
    Private Function GetHeaterTempBandBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.2)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Cool-down factor range: 0 to 30, used as is without DiffToView.
    ''' </summary>
    Private Function GetCoolDownFactorBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = 0
        numricMinMaxValueObject.MaxValue = 30
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Fast cool-down response range: 0.5 to 10 before DiffToView.
    ''' </summary>
    Private Function GetCoolDownFastResponseBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.5)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Cycle heater low diff range: 0.5 to 18 before DiffToView.
    ''' </summary>
    Private Function GetCycleHeaterLowDiffBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.5)
        numricMinMaxValueObject.MaxValue = DiffToView(18)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' The lower bound is the low diff value as read from the grid, turned into text, and the upper
    ''' bound is DiffToView(18). Example: a low diff of 2.5 gives a range of 2.5 to DiffToView(18),
    ''' so the high diff can't drop below the low diff.
    ''' </summary>
    Private Function GetCycleHeaterHighDiffBoundaries(ByVal LowHeatDiffValue As Single) As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = CType(LowHeatDiffValue, String)
        numricMinMaxValueObject.MaxValue = DiffToView(18)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Non-brood area diff range: -55.5 to 10 before DiffToView.
    ''' </summary>
    Private Function GetNonBroodAreaDiffBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(-55.5)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Low output diff range for the variable and floor heaters: 0.5 to 18, the same as the cycle
    ''' heater low diff.
    ''' </summary>
    Private Function GetSysTemperatureCurveLowHeatDiffBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.5)
        numricMinMaxValueObject.MaxValue = DiffToView(18)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Radiant low diff range, shared by all 24 Rad_Diff rows: -20 to 10 before DiffToView.
    ''' </summary>
    Private Function GetRadiantLowDiffBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(-20)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Radiant high diff range: 0 to 10 before DiffToView.
    ''' </summary>
    Private Function GetRadiantHighDiffBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Response time range: 0 to 999, not converted. It is Shared, so other code can use it without
    ''' an instance.
    ''' </summary>
    Public Shared Function GetResponseTimeBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = 0
        numricMinMaxValueObject.MaxValue = 999
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' THI target temperature offset range: 0 to 0.5 before DiffToView.
    ''' </summary>
    Private Function GetTHI_TargetTempOffset() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.0)
        numricMinMaxValueObject.MaxValue = DiffToView(0.5)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Range for both the single max offset used before version 33 and the above- and
    ''' below-reference offsets from 33: 0.1 to 10 before DiffToView.
    ''' </summary>
    Private Function GetTHI_MaxTempOffset() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.1)
        numricMinMaxValueObject.MaxValue = DiffToView(10)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Radiant ignition time range: 0 to 240, not converted.
    ''' </summary>
    Private Function GetRadiantIgnitionTimeBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = 0
        numricMinMaxValueObject.MaxValue = 240
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Proportional above-heat diff range: 0.5 to 18 before DiffToView.
    ''' </summary>
    Private Function GetLowDiffBelowHeatBoundaries() As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = DiffToView(0.5)
        numricMinMaxValueObject.MaxValue = DiffToView(18)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' The lower bound is the value callers read from row IDX_LOW_DIFF_BELOW_HEAT, turned into
    ''' text, and the upper bound is DiffToView(18), so the below-heat diff can't go under that
    ''' row's value.
    ''' </summary>
    Private Function GetHighDiffBelowHeatBoundaries(ByVal LowDiffBelowHeatValue As Single) As DalnoMex.NumricMinMaxValueObject
        Dim numricMinMaxValueObject As New DalnoMex.NumricMinMaxValueObject()
        numricMinMaxValueObject.MinValue = CType(LowDiffBelowHeatValue, String)
        numricMinMaxValueObject.MaxValue = DiffToView(18)
        Return numricMinMaxValueObject
    End Function
    ''' <summary>
    ''' Hands the struct's reminder to the caller through the ByRef argument, in stored form,
    ''' without the DiffToView conversion the grid applies.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef temp_reminder As Single)
        temp_reminder = m_structSysTempCurve.reminder
    End Sub

    ''' <summary>
    ''' Appends this table's rows to a shared grid by key rather than by fixed position: the offset
    ''' and reminder always, and the rest only in Ventilation mode. Each row is added with AddRow,
    ''' with its key set in column 0 at row_num. Its value goes in column 1 at the index
    ''' Utilities.increase(row_num) gives. row_num is ByRef, so the caller's counter reflects these
    ''' calls.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_TempCurv_Offset"
            .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.Offset)
            .AddRow()
            .Item(row_num, 0) = "SysPar_TempCurv_Reminder"
            .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.reminder)

            If m_objProgramSetup.VentMode = DalnoMex.VentMode.Ventilation Then
                .AddRow()
                .Item(row_num, 0) = "SysPar_TempCurv_Target_Hyst"
                .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                .AddRow()
                .Item(row_num, 0) = "SysPar_TempCurv_Heater_Hyst"
                .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                .AddRow()
                .Item(row_num, 0) = "SysPar_TempCurv_Temp_Comp_Percent"
                .Item(Utilities.increase(row_num), 1) = m_structSysTempCurve.Temp_Comp_Percent
                .AddRow()
                .Item(row_num, 0) = "SysPar_TempCurv_Fast_Cool_respond"
                .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                .AddRow()
                .Item(row_num, 0) = "SysPar_TempCurv_Min_Heater"
                .Item(Utilities.increase(row_num), 1) = m_structSysTempCurve.Min_Heater
                ' Leaves out the non-brood row for memory version 6 and for 12CX and LG, the same
                ' cases whose fixed layouts have no non-brood row. UpdateStructFromDataTable reads
                ' this row under the same condition.
                If m_intMemoryVersion <> 6 And (m_enumPlatinumType <> ControllerConfiguration.ControllerType.platinum12CX AndAlso m_enumPlatinumType <> ControllerConfiguration.ControllerType.PlatinumLG) Then
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_TempCurv_Non_Brood_diff"
                    .Item(Utilities.increase(row_num), 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Reads the settings back from a grid by key name through Utilities.GetValueFromGridByName, so
    ''' row positions don't matter; only keys present in that grid can be found. The offset and
    ''' reminder are always read, and the rest only in Ventilation mode, mirroring
    ''' InsertDataToTableRows.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As DalnoMex.datagridTable)
        With m_structSysTempCurve
            .Offset = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Offset", 0, 0))
            .Reminder = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Reminder", 0, 0))

            If VentMode = DalnoMex.VentMode.Ventilation Then
                .Target_Hyst = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Target_Hyst", 0, 0))
                .Heater_Hyst = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Heater_Hyst", 0, 0))
                .Temp_Comp_Percent = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Temp_Comp_Percent", 0, 0), Byte)
                .Fast_Cool_respond = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Fast_Cool_respond", 0, 0))
                .Min_Heater = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Min_Heater", 0, 0), Byte)

                ' Reads the cycle heater values only from memory version 11, when InitializeTable
                ' has created that table.
                If m_intMemoryVersion >= 11 Then
                    m_objSysCycleHeater.Low_Diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_Low_Diff", 0, 0))
                    m_objSysCycleHeater.High_Diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_High_Diff", 0, 0))
                    m_objSysCycleHeater.Min_On_Time = CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_Min_On_Time", 0, 0), Int32)
                End If

                If m_intMemoryVersion <> 6 And m_enumPlatinumType <> ControllerConfiguration.ControllerType.platinum12CX AndAlso m_enumPlatinumType <> ControllerConfiguration.ControllerType.PlatinumLG Then .Non_Brood_diff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_TempCurv_Non_Brood_diff", 0, 0))
                ' Proportional mode reads the above-heat, below-heat and response time keys; other
                ' modes read the linear low and high keys.
                If m_enumHeatMode = DalnoMex.VarHeatMode.Proportional Then
                    m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Proportional_DiffAboveHeat", 0, 0))
                    m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Proportional_DiffBelowHeat", 0, 0))
                    m_objSysVariabletHeaters.ResponseTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_ResponseTime", 0, 0))

                Else
                    m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Linear_LowOutputTemperatureDiff", 0, 0))
                    m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Linear_HighOutputTemperatureDiff", 0, 0))
                End If
                ' The floor heater rows use the same two keys in every mode, as the grid filling
                ' labels them. In Proportional mode, SysPar_VarHeat_Floor_LowOutputTemperatureDiff
                ' holds the above-heat diff and the High key holds the below-heat diff.
                If m_enumPlatinumType = ControllerConfiguration.ControllerType.platinum12CX Or m_enumPlatinumType = ControllerConfiguration.ControllerType.PlatinumLG Then
                    If m_enumHeatMode = DalnoMex.VarHeatMode.Proportional Then
                        m_objSysFloorHeater.ResponseTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_VarFloorHeat_ResponseTime", 0, 0)
                        m_objSysFloorHeater.DiffAboveHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_LowOutputTemperatureDiff", 0, 0))
                        m_objSysFloorHeater.DiffBelowHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_HighOutputTemperatureDiff", 0, 0))
                    Else
                        m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_LowOutputTemperatureDiff", 0, 0))
                        m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_HighOutputTemperatureDiff", 0, 0))

                    End If
                End If

                ' From memory version 33, the THI values go to the _Ver33 fields, and the max
                ' offset is split into above- and below-reference keys. Versions 29 to 32 use the
                ' single SysPar_THI_MaxTempOffset key.
                If m_intMemoryVersion >= 29 Then
                    If m_intMemoryVersion >= 33 Then
                        m_objSysTHI.Thi_RhSet_Ver33 = Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_RH_Set", 0, 0)
                        m_objSysTHI.Thi_TargetTempOffset_Ver33 = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_TargetTempOffset", 0, 0))
                        m_objSysTHI.MaxTempOffsetAboveRef_Ver33 = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffsetAboveRef", 0, 0))
                        m_objSysTHI.MaxTempOffsetBelowRef_Ver33 = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffsetBelowRef", 0, 0))
                    Else

                        m_objSysTHI.Thi_RhSet = Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_RH_Set", 0, 0)
                        m_objSysTHI.Thi_TargetTempOffset = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_TargetTempOffset", 0, 0))
                        m_objSysTHI.Max_TempOffset = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffset", 0, 0))
                    End If
                End If
            End If
        End With
    End Sub
End Class
