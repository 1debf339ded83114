' Validates one edited cell of the system parameters table and sends it to the sub-table that owns
' that parameter. CheckValidation first runs a default check on the raw text. It then reads the
' parameter key from column 0 of the edited row and passes the same four arguments to the matching
' sub-table's CheckValidation. For some keys, the memory version or the Platinum type decides
' which sub-table is used. The shared m_objCheckValidationResult field is reset on every call and
' then replaced by the sub-table's result, so each call's outcome is read from the returned
' object.
Imports DalnoMex
Imports SolnoLio
Imports DevicesGroupsManager
Imports ControllerConfiguration
Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' value is the new cell text, and row_num and col_num index the edited cell.
    ''' TableDataBeforeChange is the table as it stood before the edit, and the sub-tables receive
    ''' it unchanged.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        ' Edits are written to this copy, so TableDataBeforeChange itself is not modified by this
        ' method's own assignments.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        'check valid if type of the cell vlaue
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""
        ' A nonzero code from the default check stops validation before any sub-table is
        ' consulted. The cell in the copy is set back to the value kept in help_array at the same
        ' row and column.
        If CheckDefaultValidation(value) <> 0 Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The key is the text of column 0 up to its first dot, so a cell reading
        ' "SysPar_Light_SpikeCycle.2" selects the light case below. Text without a dot is used
        ' whole. Column 0 must hold a value that CStr can convert.
        Select Case CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split(".")(0)
            Case "SysPar_SP_HighInTemp", "SysPar_SP_LowInTemp", "SysPar_SP_LowSPAlarmMinV", "SysPar_SP_LowSPAlarmTun", "SysPar_SP_AtticAdvOpenTime", "SysPar_SP_CurtPosEmergency", "SysPar_SP_MinVentUse", "SysPar_SP_SecondPressureFan", "SysPar_SP_SPressureTunnel", "SysPar_SP_WindGustTime", "SysPar_SP_TransitionalTunnel", "SysPar_SP_EmergencySPressureDelay", "SysPar_SP_TimeToProduceSPressure"
                ' Each delegating branch replaces the whole result field with the object the
                ' sub-table returns, including its changes table and error fields.
                m_objCheckValidationResult = m_objSys_StaticPressure.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_TempCurv_Offset", "SysPar_TempCurv_Reminder", "SysPar_TempCurv_Target_Hyst", "SysPar_TempCurv_Heater_Hyst", "SysPar_TempCurv_Temp_Comp_Percent", "SysPar_TempCurv_Fast_Cool_respond", "SysPar_TempCurv_Non_Brood_diff", "SysPar_CycleHeater_High_Diff", "SysPar_CycleHeater_Low_Diff", "SysPar_RadHeat_Rad_Diff", "SysPar_RadHeat_High_Rad_Diff", "SysPar_RadHeat_Ignition_Rad_Time", "SysPar_VarHeat_LowOutputTemperatureDiff", "SysPar_VarHeat_HighOutputTemperatureDiff", "SysPar_VarHeat_Linear_LowOutputTemperatureDiff", "SysPar_VarHeat_Linear_HighOutputTemperatureDiff", "SysPar_VarHeat_Proportional_DiffAboveHeat", "SysPar_VarHeat_Proportional_DiffBelowHeat", "SysPar_VarHeat_ResponseTime", "SysPar_CycleHeater_Min_On_Time", "SysPar_TempCurv_Min_Heater"
                m_objCheckValidationResult = m_objSys_Temp_Curve.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_VentLvls_TunExitDifBelowTun", "SysPar_VentLvls_TunExitOutDifFromTun", "SysPar_VentLvls_WindChillLimit", "SysPar_VentLvls_RHEffect", "SysPar_VentLvls_MaxLvlVent", "SysPar_VentLvls_FirstTunLvl", "SysPar_VentLvls_MaxFansSwTun", "SysPar_VentLvls_IncLvlDelayTime", "SysPar_VentLvls_DecLvlDelayTime", "SysPar_VentLvls_FanCycleTime", "SysPar_VentLvls_TunExitDelay", "SysPar_VentLvls_EnableWindChill"
                m_objCheckValidationResult = m_objSys_VentilationLevels.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_Hum_TreatmentDeviceNum", "SysPar_Hum_Treatment"
                m_objCheckValidationResult = m_objSys_Humidity.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_AmmoniaTreatment_Treatment", "SysPar_AmmoniaTreatment_TreatmentDeviceNum"
                m_objCheckValidationResult = m_objSys_AmmoniaTreatment.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' The ammonia Delay and Cycle_MinOffTime keys go to the standard ammonia table, while
            ' the Treatment keys above go to m_objSys_AmmoniaTreatment.
            Case "SysPar_AmmoniaTreatment_Delay", "SysPar_AmmoniaTreatment_Cycle_MinOffTime"
                m_objCheckValidationResult = m_objSys_AmmoniaTreatmentStandard.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' The CO2 treatment timing keys are handled by the standard CO2 table. The CO2 keys in
            ' the cases after this one go to m_objSys_CO2.
            Case "SysPar_CO2Treatment_Delay", "SysPar_CO2Treatment_Cycle_MinOffTime", "SysPar_CO2Treatment_BelowHeat"
                m_objCheckValidationResult = m_objSys_CO2TreatmentStandard.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_FeedScaleProgram_Time", "SysPar_FeedScaleProgram_MaxPortionWeight", "SysPar_FeedScaleProgram_MaxAugerTime", "SysPar_FeedScaleProgram_NotEmptyTime", "SysPar_FeedScaleProgram_StopDiff1Weight", "SysPar_FeedScaleProgram_StopDiff2Weight", "SysPar_FeedScaleProgram_StopDiff3Weight", "SysPar_FeedScaleProgram_StopDiff4Weight", "SysPar_FeedScaleProgram_Optimizer", "SysPar_FeedScaleProgram_ValveCloseTime", "SysPar_FeedScaleProgram_FeedTare"
                m_objCheckValidationResult = m_objSys_FeedScaleProgram.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_CO2_BelowHeat", "SysPar_CO2_Treatment", "SysPar_CO2_TreatmentDeviceNum"
                m_objCheckValidationResult = m_objSys_CO2.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_MinMaxLevelByWeightSetPointWarm", "SysPar_MinMaxLevelByWeightSetPointCold", "SysPar_MinMaxLevelByWeightSetPointAirChange", "SysPar_MinMaxLevelByWeightSetPointCycleTime", "SysPar_MinMaxLevelByWeightSetPointOnTime", "SysPar_MinMaxLevelByWeightSetPointOffTime", "SysPar_MinMaxLevelByWeightAirChangeByHumidity", "SysPar_MinMaxLevelByWeightAirPerWeight", "SysPar_MinMaxLevelByWeightSetPointMed"
                m_objCheckValidationResult = m_objSys_WeightMinMaxLevel.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "Sys_SoftMin_DiffBelowHeat", "Sys_SoftMin_TempChoice"
                ' The soft min/max table is called through its cTable type rather than through its
                ' declared field type.
                m_objCheckValidationResult = CType(m_objSys_SoftMinMaxLevel, cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_Curts_FromTime", "SysPar_Curts_ToTime", "SysPar_Curts_NumStepsVentCalibration", "SysPar_Curts_VentCalobratePowerUp", "SysPar_Curts_Prox2_Edge", "SysPar_Curts_Close_Below_Out_Temp"
                m_objCheckValidationResult = m_objSysCurtainCalibration.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' This list holds both SysPar_ and SysParVer7_ names, and the name does not decide the
            ' target. Only the memory version does, so a SysPar_ key on memory version 24 still
            ' goes to the Ver7 table.
            Case "SysPar_Curts_NumStepsCurtsCalibration", "SysPar_Curts_StopFansCurtMove", "SysPar_Curts_FirstDaySecDayOpen", "SysPar_Curts_FirstLvlSecDayOpen", "SysPar_Att_MinAtticTempOperate", "SysPar_Att_OperateToLevel", "SysPar_Att_OperateFromTime", "SysPar_AttOperateToTime", "SysPar_Att_MaxTempDisAttic", "SysPar_ZoneInlet_Temperature", "SysPar_ZoneInlet_Operation", "SysPar_ZoneInlet_Compensation", "SysPar_ZoneInlet_Delay", "SysPar_ZoneInlet_Max", "SysPar_ZoneInlet_AbsMinPosition", "SysPar_ZoneInlet_MotorDelay", "SysParVer7_Curts_NumStepsCurtsCalibratio", "SysParVer7_Curts_StopFansCurtMove", "SysParVer7_Curts_FirstDaySecDayOpen", "SysParVer7_Curts_FirstLvlSecDayOpen", "SysParVer7_Att_MinAtticTempOperate", "SysParVer7_Curts_VentCalobratePowerUp", "SysParVer7_Att_OperateToLevel", "SysParVer7_Att_OperateFromTime", "SysParVer7_AttOperateToTime", "SysParVer7_Att_MaxTempDisAttic", "SysParVer7_ZoneInlet_OperationMode", "SysParVer7_ZoneInlet_Compensation", "SysParVer7_ZoneInlet_AbsMinPosition", "SysParVer7_ZoneInlet_MotorDelay"
                ' Versions 24 and above use the Ver7 vent and curtain table; for example, version
                ' 23 falls to the older m_objSys_VentAndCurtainLevels.
                If m_intMemoryVersion >= 24 Then
                    m_objCheckValidationResult = m_objSys_VentAndCurtainLevelsTableVer7.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                Else
                    m_objCheckValidationResult = m_objSys_VentAndCurtainLevels.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                End If
            Case "SysPar_CoolPad_TempBand", "SysPar_CoolPad_HumBand", "SysPar_CoolPad_CoolPadFlashDur", "SysPar_CoolPad_MinLvlEnableOper", "SysPar_CoolPad_MinLvlEnableOper1", "SysPar_CoolPad_MinLvlEnableOper2", "SysPar_CoolPad_MinLvlEnableOper3", "SysPar_CoolPad_MinLvlEnableOper4", "SysPar_CoolPad_MinLvlEnableOper5", "SysPar_CoolPad_MinLvlEnableOper6", "SysPar_CoolPad_DifBetCoolPadsStage", "SysPar_CoolPad_FlushCoolPadAt", "SysPar_CoolPadRamping_TempRange", "SysPar_CoolPadRamping_FromTime", "SysPar_CoolPadRamping_TillTime", "SysPar_CoolPadRamping_HumidityStop", "SysPar_CoolPadRamping_HumBand"
                m_objCheckValidationResult = m_objSys_CoolPad.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_Fogs_TempBand", "SysPar_Fogs_MinLvlEnableOper", "SysPar_Fogs_MaxLvlEnableOper", "SysPar_Fogs_EnableRotation", "SysPar_Fogs_Fogg_Diff"
                m_objCheckValidationResult = m_objSys_Foggers.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_Light_SunriseTime", "SysPar_Light_SunsetTime", "SysPar_Light_AllowSpikingDay", "SysPar_Light_SpikeCycle", "SysPar_Light_SpikeDur", "SysPar_Light_SpikeIncAmount", "SysPar_Light_SigLight", "SysPar_Light_SigBeforeFeed", "SysPar_Light_SigDuringFeed", "SysPar_Light_SensorActive"
                m_objCheckValidationResult = m_objSys_Light.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "Sys_NewFeedInventory_SiloTemplate_1", "Sys_NewFeedInventory_SiloTemplate_2", "Sys_NewFeedInventory_SiloTemplate_3", "Sys_NewFeedInventory_SiloTemplate_4", "Sys_NewFeedInventory_SiloTemplate_5", "Sys_NewFeedInventory_SiloTemplate_6", "Sys_NewFeedInventory_SiloTemplate_7", "Sys_NewFeedInventory_SiloTemplate_8", "Sys_NewFeedInventory_Active_Silo"
                m_objCheckValidationResult = m_objFeedQuantity.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_WaterFeed_DayCycle", "SysPar_WaterFeed_Quantity"
                ' The four Breedicor types listed here use the Breedicor water and feed tables.
                ' Every other Platinum type uses m_objSys_WaterAndFeed, whatever its memory
                ' version.
                If (m_enumPlatinumType = Me.PlatinumType.BreedicorEnviILC Or m_enumPlatinumType = Me.PlatinumType.BreedicorEnviILCNMF Or m_enumPlatinumType = Me.PlatinumType.BreedicorPelleraPacific Or m_enumPlatinumType = Me.PlatinumType.Breedicor) Then
                    ' For the Breedicor types, memory version 23 and above selects the MemVer23
                    ' table, and lower versions select m_objSys_WaterAndFeed_Bre.
                    If m_intMemoryVersion >= 23 Then
                        ' IsOtherTableSource is set to 255 right before validation, so the flag is
                        ' in place when this table runs its check for these two keys.
                        m_objSys_WaterAndFeed_Bre_MemVer23.IsOtherTableSource = 255
                        m_objCheckValidationResult = m_objSys_WaterAndFeed_Bre_MemVer23.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                    Else
                        ' This older Breedicor table gets no IsOtherTableSource assignment on this
                        ' path.
                        m_objCheckValidationResult = CType(m_objSys_WaterAndFeed_Bre, cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                    End If
                Else
                    ' The non-Breedicor table gets the same 255 flag before its check, just as the
                    ' MemVer23 table does above.
                    m_objSys_WaterAndFeed.IsOtherTableSource = 255
                    m_objCheckValidationResult = m_objSys_WaterAndFeed.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                End If
            Case "SysPar_Emergency_DifAboveTgt", "SysPar_Emergency_DifBelowTgt", "SysPar_Emergency_MinVentOnTimeDayOne", "SysPar_Emergency_MinVentOffTimeDayOne", "SysPar_Emergency_MinVentOnTimeDayTOne", "SysPar_Emergency_MinVentOffTimeDayTOne", "SysPar_Emergency_DelayTimeStartFans"
                m_objCheckValidationResult = m_objSys_EmergencySet.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_NaturalEnt_WindGustDelayTime", "SysPar_NaturalEnt_DisableStirFanWSpeed", "SysPar_NaturalEnt_MinTimeInAnyVentMode", "SysPar_WindRain_LowWindSpeed", "SysPar_WindRain_HighWindSpeed", "SysPar_WindRain_LowWindSpeedRain", "SysPar_WindRain_HighWindSpeedRain", "SysPar_NaturalEnt_EnableNaturaleTun", "SysPar_NaturalEnt_UseTunNaturalCurt"
                m_objCheckValidationResult = m_objSys_NaturalProgram.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_WaterOnDemand_FlushPressure", "SysPar_WaterOnDemand_DeviceId"
                m_objCheckValidationResult = m_objSysWaterOnDemand.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            Case "SysPar_Alarm_AdvAlarm"
                m_objCheckValidationResult = m_objSys_Alarm_Setting.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' These CO2 keys go to the same m_objSys_CO2 table as the CO2 case above. Since only
            ' the first matching Case runs, no key here can also appear in that earlier list.
            Case "SysPar_CO2_TreatmentByHeater", "SysPar_CO2_OutsideTemp", "SysPar_CO2_DiffToStop"
                m_objCheckValidationResult = m_objSys_CO2.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' The WaterAndFeed_ keys pick a Breedicor table by memory version alone, with no
            ' Platinum type test. Unlike the SysPar_WaterFeed_ branch, no IsOtherTableSource value
            ' is set here, so the flag keeps whatever value it last held.
            Case "WaterAndFeed_TargetFrom", "WaterAndFeed_TargetTo", "WaterAndFeed_TargetOffset", "WaterAndFeed_Line_1_Down", "WaterAndFeed_Line_1_Up", "WaterAndFeed_Line_2_Down", "WaterAndFeed_Line_2_Up", "WaterAndFeed_Water_Cycle_On", "WaterAndFeed_Water_Cycle_Off", "WaterAndFeed_Feeder_Cycle_On", "WaterAndFeed_Feeder_Cycle_Off", "WaterAndFeed_Auger_Cycle_On", "WaterAndFeed_Auger_Cycle_Off"
                If m_intMemoryVersion >= 23 Then
                    m_objCheckValidationResult = m_objSys_WaterAndFeed_Bre_MemVer23.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                Else
                    m_objCheckValidationResult = CType(m_objSys_WaterAndFeed_Bre, cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
                End If
            Case "SysPar_THI_RH_Set", "SysPar_THI_TargetTempOffset", "SysPar_THI_MaxTempOffset"
                ' The THI table is also called through its cTable type.
                m_objCheckValidationResult = CType(m_objSysTHI, cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
            ' A key that matches no case is accepted without further checks. The new value is
            ' written into the copy, and the error code stays at the 0 set above.
            Case Else
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        End Select

        ' For delegated keys this is the sub-table's result. For unmatched keys it is the result
        ' reset above, holding the copied table with the new value.
        Return m_objCheckValidationResult
    End Function
End Class
