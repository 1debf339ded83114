' Fills a parameters grid with key/value rows for curtain calibration, curtain steps, zone inlets
' and water and feed, and reads the edited grid back into the table objects before transmission.
' Each grid filler appends a row, writes a string key in column 0 and the value in column 1, and
' advances the shared ByRef row counter so that sections stack one after another. Which rows and
' which table objects take part depends on m_intMemoryVersion, m_enumPlatinumType and the vent
' mode. UpdateStruct clears the failure flag, dispatches to the precision or standard read-back,
' and turns a failed read into AbortTransmit.
Imports DevicesGroupsManager
Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Table Structures"

#End Region

    ''' <summary>
    ''' Appends six rows from the curtain calibration table. row_num is ByRef, so the caller
    ''' continues from wherever this method leaves it.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainCalibrationSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            ' Every row follows the same steps: AddRow, key in column 0 at row_num, value in
            ' column 1 through increase(row_num). Each AddRow is paired with exactly one increase
            ' call, so row_num stays in step with the rows added.
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_FromTime"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysCurtainCalibration.From_Time)
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_ToTime"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysCurtainCalibration.To_Time)
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_NumStepsVentCalibration"
            ' The {0:0} format drops decimals by rounding to a whole number, so a stored 12.6
            ' appears as 13.
            .Item(DalnoMex.Utilities.increase(row_num), 1) = String.Format("{0:0}", m_objSysCurtainCalibration.Curtain_Step)
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_VentCalobratePowerUp"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSysCurtainCalibration.Power_Up_Calib
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_Prox2_Edge"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = String.Format("{0:0}", m_objSysCurtainCalibration.Prox2_Edge)
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curts_Close_Below_Out_Temp"
            ' Only this row goes through TempToView. The other rows are written as stored, as
            ' whole-number text, or through FromNumToTime.
            .Item(DalnoMex.Utilities.increase(row_num), 1) = TempToView(m_objSysCurtainCalibration.Close_Below_Out_Temp, True)
        End With
    End Sub

    ''' <summary>
    ''' Appends three rows from m_objSys_STD_Curtain, written with no conversion or formatting.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainTempSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curtain_MinPosition"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_STD_Curtain.MinPosition
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curtain_StepsDelay"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_STD_Curtain.StepsDelay
            .AddRow()
            .Item(row_num, 0) = "SysPar_Curtain_StepSizePercent"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_STD_Curtain.StepSizePercent
        End With
    End Sub

    ''' <summary>
    ''' Appends five zone inlet rows from m_objSys_VentAndCurtainLevels, plus at most one more
    ''' chosen by memory version. Versions 1 to 10 add NumStepsToCalib under the
    ''' SysPar_ZoneInlet_Max key, version 24 adds AbsMinPosition, and every other version adds
    ''' nothing. For example, version 24 yields six rows and version 15 yields five.
    ''' </summary>
    Protected Overridable Sub UpdateZoneInletSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        ' IsByPosition is cast to ZoneInletOperationMode, so the grid cell holds the enum value
        ' rather than the raw stored number.
        Dim ByPositionFlag As DalnoMex.ZoneInletOperationMode = CType(m_objSys_VentAndCurtainLevels.m_structZoneInletSet.IsByPosition, DalnoMex.ZoneInletOperationMode)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_ZoneInlet_OperationMode"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = ByPositionFlag
            .AddRow()
            .Item(row_num, 0) = "SysPar_ZoneInlet_Compensation"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevels.m_structZoneInletSet.Compensation
            .AddRow()
            .Item(row_num, 0) = "SysPar_ZoneInlet_CompensationDelay"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevels.m_structZoneInletSet.CompensationDelay
            .AddRow()
            .Item(row_num, 0) = "SysPar_ZoneInlet_MaxCompnsationOpening"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevels.m_structZoneInletSet.MaxCompnsationOpening
            .AddRow()
            .Item(row_num, 0) = "SysPar_ZoneInlet_Hysteresis"
            ' Hysteresis passes through DiffToView rather than TempToView.
            .Item(DalnoMex.Utilities.increase(row_num), 1) = DiffToView(m_objSys_VentAndCurtainLevels.m_structZoneInletSet.Hysteresis)
            Select Case m_intMemoryVersion
                Case 1 To 10
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_ZoneInlet_Max"
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevels.m_structZoneInletSet.NumStepsToCalib
                Case 24
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_ZoneInlet_AbsMinPosition"
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevels.m_structZoneInletSet.AbsMinPosition
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Layout for the Ver7 vent and curtain table. It writes seven fixed rows with SysParVer7_ keys
    ''' and has no memory-version branch. It always includes AbsMinPosition and MotorDelay.
    ''' UpdateZoneInletSetInGrid writes AbsMinPosition only at version 24 and never writes
    ''' MotorDelay.
    ''' </summary>
    Protected Overridable Sub UpdateZoneInletSetInGridVer7(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        Dim ByPositionFlag As DalnoMex.ZoneInletOperationMode = CType(m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.IsByPosition, DalnoMex.ZoneInletOperationMode)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_OperationMode"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = ByPositionFlag
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_Compensation"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.Compensation
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_CompensationDelay"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.CompensationDelay
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_MaxCompnsationOpening"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.MaxCompnsationOpening
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_Hysteresis"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = DiffToView(m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.Hysteresis)
            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_AbsMinPosition"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.AbsMinPosition

            .AddRow()
            .Item(row_num, 0) = "SysParVer7_ZoneInlet_MotorDelay"
            .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.MotorDelay

        End With

    End Sub

    ''' <summary>
    ''' Writes the water and feed section, then one row per silo, then an active silo row. The water
    ''' and feed rows come from one of three table objects, chosen by controller type and memory
    ''' version. UpdateStructPrecision makes the same choice, so the object that wrote these rows is
    ''' the one that reads them back.
    ''' </summary>
    Protected Overridable Sub UpdateWaterAndFeedSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        Dim intCounter As Integer

        Select Case m_enumPlatinumType

            ' These four controller types use the Bre table, and from memory version 23 on they
            ' use its MemVer23 variant. All other types use m_objSys_WaterAndFeed.
            Case DalnoMex.ControllerType.Platinum92_No_12S_Hatz, DalnoMex.ControllerType.Breeder3S_No_12S_3HatzExt, DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Breeder3S_Pelvoza_Ph3_3HatzExt
                If m_intMemoryVersion >= 23 Then
                    ' The index arguments are passed on unchanged, so the table object can record
                    ' combo, header and decimal rows against the same running row counter.
                    m_objSys_WaterAndFeed_Bre_MemVer23.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                Else
                    m_objSys_WaterAndFeed_Bre.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                End If
            Case Else
                m_objSys_WaterAndFeed.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        With dg_table

            ' Before memory version 5, silo values come from the zero-based
            ' m_snlArrayFeedInventory, and the active silo is shown as the text in
            ' m_strListActiveFeeder at index ActiveFeedBin. From version 5 on, values go through
            ' WeightToViewNoFormat, and the active silo is shown as the raw ActiveFeedBin number.
            If m_intMemoryVersion < 5 Then
                For intCounter = 0 To m_intNumberOfSilos - 1
                    .AddRow()
                    ' Keys are numbered from 1. With three silos this writes SiloTemplate1 to
                    ' SiloTemplate3 and then the active silo row, four rows in all. With zero
                    ' silos the loop is skipped and only the active silo row is added.
                    .Item(row_num, 0) = "Sys_NewFeedInventory_SiloTemplate" & (intCounter + 1).ToString
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = String.Format("{0:0}", m_snlArrayFeedInventory(intCounter))
                Next
                .AddRow()
                .Item(row_num, 0) = "Sys_NewFeedInventory_Active_Silo"
                .Item(DalnoMex.Utilities.increase(row_num), 1) = m_strListActiveFeeder(m_objActiveSilo.ActiveFeedBin)
            Else
                For intCounter = 0 To m_intNumberOfSilos - 1
                    .AddRow()
                    .Item(row_num, 0) = "Sys_NewFeedInventory_SiloTemplate" & (intCounter + 1).ToString
                    ' The loop counts from 0, but m_objFeedQuantity is read at intCounter + 1, so
                    ' the first silo row reads element 1.
                    .Item(DalnoMex.Utilities.increase(row_num), 1) = String.Format("{0:0}", WeightToViewNoFormat(m_objFeedQuantity(intCounter + 1)))
                Next
                .AddRow()
                .Item(row_num, 0) = "Sys_NewFeedInventory_Active_Silo"
                .Item(DalnoMex.Utilities.increase(row_num), 1) = m_objActiveSilo.ActiveFeedBin

            End If

        End With

    End Sub

    ' Set by UpdateStructPrecision or UpdateStructStandard when a table cannot be read back from the
    ' grid.
    Private m_blnReadBackFailed As Boolean = False

    ''' <summary>
    ''' Reads the edited grid back into the table objects. The flag is cleared first so that a
    ''' failure left over from an earlier call cannot abort this one. Memory versions 0 to 7 always
    ''' read back, choosing precision or standard by vent mode. Later versions do the same, except
    ''' for Peripheral_Setting_Platinum128, whose empty case reads nothing and leaves the flag
    ''' False.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_blnReadBackFailed = False
        Select Case m_intMemoryVersion
            Case 0 To 7
                If m_enumVentMode = DalnoMex.VentMode.Precision Then
                    UpdateStructPrecision(dg_table)
                Else
                    UpdateStructStandard(dg_table)
                End If
            Case Else

                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Peripheral_Setting_Platinum128
                    Case Else

                        If m_enumVentMode = DalnoMex.VentMode.Precision Then
                            UpdateStructPrecision(dg_table)
                        Else
                            UpdateStructStandard(dg_table)
                        End If
                End Select

        End Select

        ' AbortTransmit is only ever set to True here and never reset. A caller that passes True
        ' therefore keeps True even when the read-back succeeds.
        If m_blnReadBackFailed Then
            AbortTransmit = True
        End If

    End Sub

    ''' <summary>
    ''' Reads each sub-table from the grid in a fixed order. Gates on memory version, controller
    ''' type and program setup decide which tables are read for this configuration.
    ''' </summary>
    Protected Overridable Sub UpdateStructPrecision(ByRef dg_table As DalnoMex.datagridTable)

        Try

            m_objSys_Temp_Curve.UpdateStructFromDataTable(dg_table)

            ' The THI table is read only from memory version 29. The cycle heater table is read
            ' from version 11.
            If m_intMemoryVersion >= 29 Then
                m_objSysTHI.UpdateStructFromDataTable(dg_table)
            End If
            If m_intMemoryVersion >= 11 Then
                m_objSysCycleHeater.UpdateStructFromDataTable(dg_table)
            End If
            ' The floor heater table is read only for these two types. Water on demand, further
            ' down, is read only for the other types, so the two are never read in the same call.
            If m_enumPlatinumType = DalnoMex.ControllerType.Platinum92_No_Hatz Or m_enumPlatinumType = DalnoMex.ControllerType.Peripheral_Setting_Platinum128 Then
                m_objSysFloorHeater.UpdateStructFromDataTable(dg_table)
            End If

            m_objSys_RadiantHeaters.UpdateStructFromDataTable(dg_table)
            m_objSys_VariabletHeaters.UpdateStructFromDataTable(dg_table)
            m_objSys_Humidity.UpdateStructFromDataTable(dg_table)

            m_objSys_CO2.UpdateStructFromDataTable(dg_table)
            ' Ammonia treatment is read only from memory version 18.
            If m_intMemoryVersion >= 18 Then
                m_objSys_AmmoniaTreatment.UpdateStructFromDataTable(dg_table)
            End If
            m_objSys_StaticPressure.UpdateStructFromDataTable(dg_table)

            ' Only one min/max level table is read, chosen by LevelControl. Any other LevelControl
            ' value reads neither table.
            Select Case m_objProgramSetup.LevelControl
                Case DalnoMex.LevelControl.by_weight
                    m_objSys_WeightMinMaxLevel.UpdateStructFromDataTable(dg_table)
                Case DalnoMex.LevelControl.by_Soft
                    m_objSys_SoftMinMaxLevel.UpdateStructFromDataTable(dg_table)
            End Select

            m_objSys_VentilationLevels.UpdateStructFromDataTable(dg_table)

            ' The combined vent and curtain levels table is read only up to memory version 23, the
            ' same bound the grid uses for its zone inlet rows.
            If m_intMemoryVersion <= 23 Then
                m_objSys_VentAndCurtainLevels.UpdateStructFromDataTable(dg_table)
            End If

            UpdateCurtainsStruct(dg_table)
            ' Zone inlet settings are read back only for these two Pelvoza New_Cool types.
            If m_enumPlatinumType = DalnoMex.ControllerType.Platinum92_Pelvoza_Ph3_New_Cool Or m_enumPlatinumType = DalnoMex.ControllerType.Platinum10_Pelvoza_New_Cool Then
                UpdateZoneInletStruct(dg_table)
            End If
            If m_intMemoryVersion >= 11 Then
                ' Curtain calibration is read only from memory version 11.
                m_objSysCurtainCalibration.UpdateStructFromDataTable(dg_table)
            End If
            m_objSys_CoolPad.UpdateStructFromDataTable(dg_table)
            m_objSys_Foggers.UpdateStructFromDataTable(dg_table)

            ' Version 6 skips the light table. Every other version reads it.
            If m_intMemoryVersion <> 6 Then
                m_objSys_Light.UpdateStructFromDataTable(dg_table)
            End If

            Select Case m_enumPlatinumType

                ' Same four types and the same version-23 split as UpdateWaterAndFeedSetInGrid.
                Case DalnoMex.ControllerType.Breeder3S_Pelvoza_Ph3_3HatzExt, DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum92_No_12S_Hatz, _
                     DalnoMex.ControllerType.Breeder3S_No_12S_3HatzExt
                    If m_intMemoryVersion >= 23 Then
                        m_objSys_WaterAndFeed_Bre_MemVer23.UpdateStructFromDataTable(dg_table)
                    Else
                        m_objSys_WaterAndFeed_Bre.UpdateStructFromDataTable(dg_table)
                    End If

                Case Else
                    m_objSys_WaterAndFeed.UpdateStructFromDataTable(dg_table)

            End Select

            ' Feed quantities and the active silo are read back for every memory version and
            ' controller type. This differs from the grid side, which switches sources at version
            ' 5 when writing the silo rows.
            m_objFeedQuantity.UpdateStructFromDataTable(dg_table)
            m_objActiveSilo.UpdateStructFromDataTable(dg_table)

            ' Emergency settings are skipped for Platinum92_Pelvoza_Ph3, and also whenever the
            ' house info reports controller major version 6, whatever the type.
            If m_enumPlatinumType <> DalnoMex.ControllerType.Platinum92_Pelvoza_Ph3 AndAlso Me.m_objConfigurator.m_objHouseInfo.ControllerVersionMajor <> 6 Then
                m_objSys_EmergencySet.UpdateStructFromDataTable(dg_table)
            End If

            ' The natural program table is read at version 6 and from version 8 on, so versions 0
            ' to 5 and version 7 skip it.
            If m_intMemoryVersion = 6 Or m_intMemoryVersion >= 8 Then
                m_objSys_NaturalProgram.UpdateStructFromDataTable(dg_table)
            End If

            m_objSys_Alarm_Setting.UpdateStructFromDataTable(dg_table)
            If m_intMemoryVersion >= 11 Then
                m_objSysCycleHeater.UpdateStructFromDataTable(dg_table)
                ' Water on demand needs memory version 11 or later and a type outside the floor
                ' heater pair.
                If m_enumPlatinumType <> DalnoMex.ControllerType.Platinum92_No_Hatz And m_enumPlatinumType <> DalnoMex.ControllerType.Peripheral_Setting_Platinum128 Then
                    m_objSysWaterOnDemand.UpdateStructFromDataTable(dg_table)
                End If
            End If


        Catch ex As Exception
            ' Errors are logged here and never rethrown; UpdateStruct reports the failure through
            ' AbortTransmit.
            ' Tables read before the failing one keep their new values, and the tables after it
            ' are not read at all.
            DalnoMex.Utilities.WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString())
            m_blnReadBackFailed = True
        End Try

    End Sub

End Class
