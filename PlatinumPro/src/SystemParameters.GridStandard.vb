' Fills the standard-version system parameter grid, one row per setting, with a name key and a
' displayed value. Rows come either from a sub-object's InsertDataToTableRows or from inline
' AddRow/item pairs. A row counter and three index counters pass by reference through every
' section in turn, so the call order fixes the row order and each section carries on where the
' previous one stopped. The memory version, Platinum type, vent mode and per-table versions decide
' which rows appear and which objects supply them. The final counter becomes the table's total row
' count.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Builds the whole grid from the first row onward. Each section below appends to dg_table and
    ''' advances the shared counters, so moving a call moves its rows and every row after it.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridVerStandard(ByRef dg_table As datagridTable)
        ' All four counters start at zero and are handed ByRef to every section. This method never
        ' changes combo_row_index, header_row_index or Decimal_row_index itself; it only passes
        ' them from one section to the next.
        Dim row_num As Integer = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim Decimal_row_index As Integer = 0

        ' Temperature curve rows come first and humidity rows follow at whatever row_num the curve
        ' section leaves behind.
        m_objSys_Temp_Curve.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        m_objSys_Humidity_STD.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' The CO2 and ammonia treatment sections are added only for memory version 19 and above.
        ' Below 19 the static pressure rows follow humidity directly.
        If m_intMemoryVersion >= 19 Then
            m_objSys_CO2TreatmentStandard.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            m_objSys_AmmoniaTreatmentStandard.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If


        m_objSys_StaticPressure.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Each inline setting follows the same pattern: AddRow, the name key at row_num, then the
        ' value through increase(row_num). The next pair relies on row_num having moved past the
        ' row just written.
        With dg_table
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_TimeTemp_MinTunFanOn"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_Temp_Curve.m_structSysTempCurve.Min_Tun_Fan_On

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_TimeTemp_TunExitDelay"
            ' This value is read from the ventilation levels object, not the temperature curve
            ' object that feeds the rows around it.
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentilationLevels.TunnelExitDelay

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_TimeTemp_NonBroodDiff"
            ' Difference values are shown through DiffToView rather than written raw; the same
            ' applies to the radiant heater difference below.
            .item(increase(row_num), enum_table_columns.eValue) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff)

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_StirFan_DelayTime"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_StirFan.m_structSetStirFan.DelayTime

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_StirFan_OnTime"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_StirFan.m_structSetStirFan.Duration

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_StirFan_OnTemp_Output"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_StirFan.m_structSetStirFan.StopContFlag

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_StirFan_VarStirOutput"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_StirFan.m_structSetStirFan.Output

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_RadHeat_High_Rad_Diff"
            .item(increase(row_num), enum_table_columns.eValue) = DiffToView(m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)

            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_RadHeat_Ignition_Rad_Time"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time


        End With


        ' Cool pad rows start at whatever row_num the last inline radiant heater row left.
        m_objSys_CoolPad.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Curtain and attic rows vary in count and order with memory version and vent mode (see
        ' UpdateCurtainSetInGrid), so every later section shifts with them.
        UpdateCurtainSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' The light section is the only section here that also receives m_strListLight.
        m_objSys_Light.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index, m_strListLight)

        UpdateWaterAndFeedSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' Emergency rows need both conditions: a Platinum type other than Plat_F_Touch and a
        ' controller major version below 6. A Touch unit, or any controller at major version 6 or
        ' higher, gets no emergency rows.
        If m_enumPlatinumType <> ePlatinumType.Plat_F_Touch AndAlso m_objConfigurator.m_objHouseInfo.ControllerVersionMajor < 6 Then
            m_objSys_EmergencySet.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If


        m_objSys_STDFoggers.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)


        ' Two variable speed rows are always added. The first is the MV_Off difference and the
        ' second is a day value.
        With dg_table
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_STDVar_Speed_MV_Off"
            .item(increase(row_num), enum_table_columns.eValue) = DiffToView(m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off)
            .AddRow()
            ' Table_Version 3 and above uses the MV_Day_New field under its own name key; older
            ' tables use MV_Day. AddRow is called once before the branch, so exactly one row is
            ' added either way.
            If m_objSys_STDVar_Speed.Table_Version >= 3 Then
                .item(row_num, enum_table_columns.eName) = "SysPar_STDVar_Speed_MV_Day_New"
                .item(increase(row_num), enum_table_columns.eValue) = m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day_New
            Else
                .item(row_num, enum_table_columns.eName) = "SysPar_STDVar_Speed_MV_Day"
                .item(increase(row_num), enum_table_columns.eValue) = m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day
            End If
        End With


        m_objSysWaterOnDemand.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        m_objSys_Alarm_Setting.InsertDataToTableRows(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)


        ' After the last section, row_num equals the number of rows written, and that becomes
        ' m_intTableTotalRows.
        m_intTableTotalRows = row_num
    End Sub

    ''' <summary>
    ''' Writes a fixed curtain and attic layout into the same shared counters. The layout is two
    ''' curtain rows, the calibration rows, five attic rows, then zone inlet rows for zone types.
    ''' Unlike UpdateCurtainSetInGrid, it does not branch on memory version or vent mode.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainNEWSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstDaySecDayOpen"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Day
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstLvlSecDayOpen"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Level
        End With

        ' The calibration rows go between the curtain rows and the attic rows, so their count
        ' shifts every attic row after them.
        UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        With dg_table
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Att_MinAtticTempOperate"
            ' Attic temperatures go through TempToView with False, and the times go through
            ' FromNumToTime instead of showing the stored numbers.
            .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateToLevel"
            .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.AtticToLevel
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateFromTime"
            .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_AttOperateToTime"
            .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
            .AddRow()
            .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
            .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp, False)
        End With


        ' Xor is true only when exactly one comparison holds, meaning the type is Plat_F_ZC or
        ' Plat_F_PID. These zone types then get the older zone inlet rows appended.
        If m_enumPlatinumType = ePlatinumType.Plat_F_ZC Xor m_enumPlatinumType = ePlatinumType.Plat_F_PID Then
            UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

    End Sub

    ''' <summary>
    ''' Picks one of four curtain and attic layouts by memory version, then appends zone inlet rows
    ''' for zone types. It advances the same ByRef counters as every other section.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        ' Case Else covers version 24 and above, and also any negative value, since no other range
        ' matches one.
        Select Case m_intMemoryVersion
            ' In versions 0–10, rows are always written inline, with no calibration or temperature
            ' sub-sections. For any Platinum type except Plat_F_ZC, that is 11 rows; for ZC it is
            ' 10.
            Case 0 To 10
                With dg_table
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Curts_NumStepsCurtsCalibration"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.CurtainStep
                    ' Only Plat_F_ZC skips the stop-fans-on-curtain-move row, and the remaining
                    ' rows move up by one.
                    If m_enumPlatinumType <> ePlatinumType.Plat_F_ZC Then
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Curts_StopFansCurtMove"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                    End If
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstDaySecDayOpen"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Day
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstLvlSecDayOpen"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Level
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Curts_NumStepsVentCalibration"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Calib
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Curts_VentCalobratePowerUp"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.PowerUpCalib
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MinAtticTempOperate"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateToLevel"
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.AtticToLevel
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateFromTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_AttOperateToTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
                    ' This layout alone reads MaxTempForAttic; the later layouts read AtticMaxTemp
                    ' for the same name key.
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.MaxTempForAttic, False)
                End With
            ' In versions 11–16, the layout depends on vent mode. Curtain_Lvl gives 3 curtain
            ' rows, then calibration, then 5 attic rows in the order min, level, from, to, max.
            ' Any other mode gives no curtain rows and the attic order min, max, from, to, stop
            ' fan. Either way there are 5 attic rows.
            Case 11 To 16
                With dg_table
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Curtain_Lvl Then
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Curts_StopFansCurtMove"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstDaySecDayOpen"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Day
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Curts_FirstLvlSecDayOpen"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Inlet2Level
                    End If

                    ' Calibration rows come after the optional curtain rows and before all attic
                    ' rows in this range.
                    UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MinAtticTempOperate"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
                    ' The second attic slot holds the operate-to-level row in Curtain_Lvl mode and
                    ' the max temperature row otherwise. As a result, the max temperature row
                    ' appears in a different position depending on mode.
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Curtain_Lvl Then
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateToLevel"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.AtticToLevel
                    Else
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
                        .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp, False)
                    End If

                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateFromTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_AttOperateToTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                    ' The fifth attic slot holds max temperature in Curtain_Lvl mode, since it was
                    ' not written earlier. In any other mode it holds the stop fan row instead.
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Curtain_Lvl Then
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
                        .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp, False)
                    Else
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Att_StopFanNew"
                        ' The stop fan is stored in the grid as its position in m_listFans, not as
                        ' the fan value itself.
                        .item(increase(row_num), enum_table_columns.eValue) = m_listFans.IndexOf(m_objSys_VentAndCurtainLevels.AtticStopFanNew)
                    End If

                End With
            ' In versions 17–23, calibration rows come first, then temperature-mode curtain rows
            ' only when VentMode is Temperature. Then come the fixed attic rows min, max, from, to
            ' and stop fan, all read from m_objSys_VentAndCurtainLevels.
            Case 17 To 23
                With dg_table
                    ' This runs in every mode, so calibration rows are present even when the
                    ' temperature rows are skipped.
                    UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Temperature Then
                        UpdateCurtainTempSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    End If

                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MinAtticTempOperate"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp, False)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateFromTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_AttOperateToTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_StopFanNew"
                    .item(increase(row_num), enum_table_columns.eValue) = m_listFans.IndexOf(m_objSys_VentAndCurtainLevels.AtticStopFanNew)
                    ' The ventilation-by row is added only from version 18. Version 17 gets 5
                    ' attic rows and versions 18–23 get 6.
                    If m_intMemoryVersion >= 18 Then
                        .AddRow()
                        .item(row_num, enum_table_columns.eName) = "SysPar_Att_Ventilation_By"
                        .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevels.Temp_Choice
                    End If
                End With
            ' Version 24 and above keeps the same row order and name keys as 18–23. However, every
            ' attic value is read from m_objSys_VentAndCurtainLevelsTableVer7, and the
            ' ventilation-by row is always present.
            Case Else
                With dg_table
                    UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Temperature Then
                        UpdateCurtainTempSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    End If

                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MinAtticTempOperate"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp, False)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_MaxTempDisAttic"
                    .item(increase(row_num), enum_table_columns.eValue) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp, False)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_OperateFromTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_AttOperateToTime"
                    .item(increase(row_num), enum_table_columns.eValue) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_StopFanNew"
                    .item(increase(row_num), enum_table_columns.eValue) = m_listFans.IndexOf(m_objSys_VentAndCurtainLevelsTableVer7.AtticStopFanNew)
                    .AddRow()
                    .item(row_num, enum_table_columns.eName) = "SysPar_Att_Ventilation_By"
                    ' The Ver7 object supplies this value through its TempChoice field, where the
                    ' older object uses Temp_Choice.
                    .item(increase(row_num), enum_table_columns.eValue) = m_objSys_VentAndCurtainLevelsTableVer7.TempChoice

                End With
        End Select

        ' Zone inlet rows are appended after whichever layout ran, but only for Plat_F_PID or
        ' Plat_F_ZC.
        If m_enumPlatinumType = ePlatinumType.Plat_F_PID OrElse m_enumPlatinumType = ePlatinumType.Plat_F_ZC Then
            ' The threshold of 24 matches the Case Else boundary for non-negative versions.
            ' Versions that read attic values from the Ver7 object therefore also get the Ver7
            ' zone inlet rows.
            If m_intMemoryVersion >= 24 Then
                UpdateZoneInletSetInGridVer7(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Else
                UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If
        End If

    End Sub

End Class
