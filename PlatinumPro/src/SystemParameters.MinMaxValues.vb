' Computes the allowed minimum and maximum for one cell of a system-parameters table, with a
' message. It reads the parameter key from the chosen row and hands the request to a per-feature
' helper object. Some keys pick their helper by memory version (23 or 24 and above) or by
' controller type, so m_intMemoryVersion and m_enumPlatinumType must be set before calling.
' Results and validation status are kept in the fields m_objNumricMinMaxValue and
' m_objCheckValidationResult. Keys that match no case return the zeroed limits set at the start of
' the call.
Imports System.Timers
Imports System.Math

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Overrides the base-table hook for this table. row_num selects the row whose first column
    ''' holds the parameter key. col_num, dt_table and UserUnitSettings are passed unchanged to
    ''' whichever helper handles the key. The caller receives whatever object ends up in
    ''' m_objNumricMinMaxValue: a helper's result, or the zeroed defaults when no case matches.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        ' Clears the limits before routing, so an unmatched key yields MinValue 0, MaxValue 0 and
        ' an empty Message. These writes go to whatever object the field currently holds. After an
        ' earlier call, that is the object a helper returned.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Dim objMemoryByteResolution = 0
        Dim objDisplayByteResolution = 0
        ' Stores a copy of the incoming table on the validation result. The key on the next step
        ' is read from this copy, not from dt_table itself.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy

        ' Marks the validation status as good for this call, so a code or message left from an
        ' earlier call does not carry over.
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.GoodValue
        m_objCheckValidationResult.ErrorMsg = ""

        ' The key is the text before the first dot in column 0. For example,
        ' "SysPar_CO2_OutsideTemp.Value" becomes "SysPar_CO2_OutsideTemp", and a value with no dot
        ' is used whole. A row_num outside the table, or a null cell that cannot convert to
        ' String, raises an exception here.
        Dim objRowString As String = CType(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0), String).Split(".")(0)
        ' Each case passes the same four arguments to one helper, and that helper's return value
        ' becomes the result. Adding a parameter means putting its key, without any dotted suffix,
        ' in the right case list.
        Select Case objRowString

            Case "SysPar_SP_HighInTemp", "SysPar_SP_LowInTemp", "SysPar_SP_LowSPAlarmMinV", "SysPar_SP_LowSPAlarmTun", "SysPar_SP_AtticAdvOpenTime", "SysPar_SP_CurtPosEmergency", "SysPar_SP_SecondPressureFan", "SysPar_SP_WindGustTime", "SysPar_SP_EmergencySPressureDelay", "SysPar_SP_TimeToProduceSPressure", "SysPar_SP_STD_TRStartFan"
                m_objNumricMinMaxValue = m_objSys_StaticPressure.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_CO2_TreatmentByHeater", "SysPar_CO2_OutsideTemp", "SysPar_CO2_DiffToStop"
                m_objNumricMinMaxValue = m_objSys_CO2.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' Temperature-curve keys and the heater and radiant-diff keys in the next three cases
            ' all route to the same m_objSys_Temp_Curve helper.
            Case "SysPar_TempCurv_Offset", "SysPar_TempCurv_Reminder", "SysPar_TempCurv_Target_Hyst", "SysPar_TempCurv_Heater_Hyst", "SysPar_TempCurv_Temp_Comp_Percent", "SysPar_TempCurv_Fast_Cool_respond", "SysPar_TempCurv_Non_Brood_diff", "SysPar_TimeTemp_NonBroodDiff"
                m_objNumricMinMaxValue = m_objSys_Temp_Curve.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_CycleHeater_High_Diff", "SysPar_CycleHeater_Low_Diff", "SysPar_RadHeat_Rad_Diff", "SysPar_RadHeat_High_Rad_Diff", "SysPar_RadHeat_Ignition_Rad_Time", "SysPar_VarHeat_LowOutputTemperatureDiff", "SysPar_VarHeat_HighOutputTemperatureDiff", "SysPar_VarHeat_Linear_LowOutputTemperatureDiff", "SysPar_VarHeat_Linear_HighOutputTemperatureDiff", "SysPar_VarHeat_Proportional_DiffAboveHeat", "SysPar_VarHeat_Proportional_DiffBelowHeat", "SysPar_VarHeat_Floor_LowOutputTemperatureDiff", "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                m_objNumricMinMaxValue = m_objSys_Temp_Curve.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' The radiant-diff keys Rad_Diff_1 to Rad_Diff_24 are split across two Case lines.
            ' Both go to the temperature-curve helper, so they behave as one group.
            Case "Rad_Diff_1", "Rad_Diff_2", "Rad_Diff_3", "Rad_Diff_4", "Rad_Diff_5", "Rad_Diff_6", "Rad_Diff_7", "Rad_Diff_8", "Rad_Diff_9", "Rad_Diff_10", "Rad_Diff_11", "Rad_Diff_12"
                m_objNumricMinMaxValue = m_objSys_Temp_Curve.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
            Case "Rad_Diff_13", "Rad_Diff_14", "Rad_Diff_15", "Rad_Diff_16", "Rad_Diff_17", "Rad_Diff_18", "Rad_Diff_19", "Rad_Diff_20", "Rad_Diff_21", "Rad_Diff_22", "Rad_Diff_23", "Rad_Diff_24"
                m_objNumricMinMaxValue = m_objSys_Temp_Curve.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_Curts_NumStepsVentCalibration", "SysPar_Curts_Prox2_Edge"
                m_objNumricMinMaxValue = m_objSysCurtainCalibration.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
            Case "SysPar_ZoneInlet_Temperature"
                ' Memory version 24 or above uses the Ver7 vent-and-curtain table helper, and
                ' older versions use the earlier one. With version 23, for example, this key goes
                ' to m_objSys_VentAndCurtainLevels.
                If m_intMemoryVersion >= 24 Then
                    m_objNumricMinMaxValue = m_objSys_VentAndCurtainLevelsTableVer7.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                Else
                    m_objNumricMinMaxValue = m_objSys_VentAndCurtainLevels.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                End If
            Case "SysPar_VentLvls_TunExitDifBelowTun", "SysPar_VentLvls_TunExitOutDifFromTun", "SysPar_VentLvls_WindChillLimit", "SysPar_VentLvls_RHEffect", "SysPar_VentLvls_MaxLvlVent", "SysPar_VentLvls_FirstTunLvl", "SysPar_VentLvls_MaxFansSwTun", "SysPar_VentLvls_IncLvlDelayTime", "SysPar_VentLvls_DecLvlDelayTime", "SysPar_VentLvls_FanCycleTime", "SysPar_VentLvls_TunExitDelay"

                m_objNumricMinMaxValue = m_objSys_VentilationLevels.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)


            Case "SysPar_MinMaxLevelByWeightSetPointWarm", "SysPar_MinMaxLevelByWeightSetPointCold", "SysPar_MinMaxLevelByWeightSetPointAirChange"
                m_objNumricMinMaxValue = m_objSys_WeightMinMaxLevel.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "Sys_SoftMin_DiffBelowHeat", "Sys_SoftMin_TempChoice"
                m_objNumricMinMaxValue = m_objSys_SoftMinMaxLevel.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' The SysParVer7_ keys are routed by memory version like the others in this list. With
            ' a version below 24, they also reach the older m_objSys_VentAndCurtainLevels helper.
            Case "SysPar_Curts_NumStepsCurtsCalibration", "SysPar_Curts_StopFansCurtMove", "SysPar_Curts_FirstDaySecDayOpen", "SysPar_Curts_FirstLvlSecDayOpen", "SysPar_Curts_FromTime", "SysPar_Curts_ToTime", "SysPar_Curts_VentCalobratePowerUp", "SysPar_Curts_Close_Below_Out_Temp", "SysPar_Att_MinAtticTempOperate", "SysPar_Att_OperateToLevel", "SysPar_Att_OperateFromTime", "SysPar_AttOperateToTime", "SysPar_Att_MaxTempDisAttic", "SysParVer7_Curts_NumStepsCurtsCalibratio", "SysParVer7_Curts_StopFansCurtMove", "SysParVer7_Curts_FirstDaySecDayOpen", "SysParVer7_Curts_FirstLvlSecDayOpen", "SysParVer7_Curts_NumStepsVentCalibration", "SysParVer7_Curts_VentCalobratePowerUp", "SysParVer7_Att_MinAtticTempOperate", "SysParVer7_Att_OperateToLevel", "SysParVer7_Att_OperateFromTime", "SysParVer7_AttOperateToTime", "SysParVer7_Att_MaxTempDisAttic"
                If m_intMemoryVersion >= 24 Then
                    m_objNumricMinMaxValue = m_objSys_VentAndCurtainLevelsTableVer7.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                Else
                    m_objNumricMinMaxValue = m_objSys_VentAndCurtainLevels.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                End If

            Case "SysPar_STDVar_Speed_MV_Off"
                m_objNumricMinMaxValue = m_objSys_STDVar_Speed.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_CoolPad_TempBand", "SysPar_CoolPad_HumBand", "SysPar_CoolPad_CoolPadFlashDur", "SysPar_CoolPad_MinLvlEnableOper", "SysPar_CoolPad_MinLvlEnableOper1", "SysPar_CoolPad_MinLvlEnableOper2", "SysPar_CoolPad_MinLvlEnableOper3", "SysPar_CoolPad_MinLvlEnableOper4", "SysPar_CoolPad_MinLvlEnableOper5", "SysPar_CoolPad_MinLvlEnableOper6", "SysPar_CoolPad_DifBetCoolPadsStage", "SysPar_CoolPadRamping_TempRange", "SysPar_CoolPadRamping_FromTime", "SysPar_CoolPadRamping_TillTime", "SysPar_CoolPadRamping_HumidityStop", "SysPar_CoolPadRamping_HumBand"
                m_objNumricMinMaxValue = m_objSys_CoolPad.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_Fogs_TempBand", "SysPar_Fogs_HumBand", "SysPar_Fogs_MinLvlEnableOper", "SysPar_Fogs_MaxLvlEnableOper", "SysPar_Fogs_EnableRotation", "SysPar_Fogs_Fogg_Diff"
                m_objNumricMinMaxValue = m_objSys_Foggers.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_Light_SunriseTime", "SysPar_Light_SunsetTime", "SysPar_Light_AllowSpikingDay", "SysPar_Light_SpikeCycle", "SysPar_Light_SpikeDur", "SysPar_Light_SpikeIncAmount", "SysPar_Light_SigLight", "SysPar_Light_SigBeforeFeed", "SysPar_Light_SigDuringFeed", "SysPar_Light_SensorActive"
                m_objNumricMinMaxValue = m_objSys_Light.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "Sys_NewFeedInventory_SiloTemplate_1", "Sys_NewFeedInventory_SiloTemplate_2", "Sys_NewFeedInventory_SiloTemplate_3", "Sys_NewFeedInventory_SiloTemplate_4", "Sys_NewFeedInventory_SiloTemplate_5", "Sys_NewFeedInventory_SiloTemplate_6", "Sys_NewFeedInventory_SiloTemplate_7", "Sys_NewFeedInventory_SiloTemplate_8"
                m_objNumricMinMaxValue = m_objFeedQuantity.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_WaterFeed_DayCycle"
                m_objNumricMinMaxValue = m_objSys_WaterAndFeed.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                ' Only P2000, Incu_P2000, P2000new_feeding and Ocean_P1000 use the Bre helpers,
                ' and the memory version chooses between those two. A P2000 with version 22 gets
                ' m_objSys_WaterAndFeed_Bre, and with version 23 gets the MemVer23 helper. Every
                ' other controller type gets m_objSys_WaterAndFeed.
                If m_enumPlatinumType = ControllerTypes.P2000 Or m_enumPlatinumType = ControllerTypes.Incu_P2000 Or m_enumPlatinumType = ControllerTypes.P2000new_feeding Or m_enumPlatinumType = ControllerTypes.Ocean_P1000 Then
                    If m_intMemoryVersion >= 23 Then
                        m_objNumricMinMaxValue = m_objSys_WaterAndFeed_Bre_MemVer23.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                    Else
                        m_objNumricMinMaxValue = m_objSys_WaterAndFeed_Bre.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                    End If
                Else
                    m_objNumricMinMaxValue = m_objSys_WaterAndFeed.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                End If

            Case "WaterAndFeed_TargetOffset"
                ' Unlike the day-cycle key, this key does not check the controller type. Only the
                ' memory version threshold of 23 picks between the two Bre helpers.
                If m_intMemoryVersion >= 23 Then
                    m_objNumricMinMaxValue = m_objSys_WaterAndFeed_Bre_MemVer23.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                Else
                    m_objNumricMinMaxValue = m_objSys_WaterAndFeed_Bre.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
                End If

            Case "SysPar_Emergency_DifAboveTgt", "SysPar_Emergency_DifBelowTgt", "SysPar_Emergency_MinVentOnTimeDayOne", "SysPar_Emergency_MinVentOffTimeDayOne", "SysPar_Emergency_MinVentOnTimeDayTOne", "SysPar_Emergency_MinVentOffTimeDayTOne", "SysPar_Emergency_DelayTimeStartFans"
                m_objNumricMinMaxValue = m_objSys_EmergencySet.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_NaturalEnt_WindGustDelayTime", "SysPar_NaturalEnt_DisableStirFanWSpeed", "SysPar_NaturalEnt_MinTimeInAnyVentMode", "SysPar_WindRain_LowWindSpeed", "SysPar_WindRain_HighWindSpeed", "SysPar_WindRain_LowWindSpeedRain", "SysPar_WindRain_HighWindSpeedRain"
                m_objNumricMinMaxValue = m_objSys_NaturalProgram.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_WaterOnDemand_FlushPressure", "SysPar_WaterOnDemand_DeviceId"
                m_objNumricMinMaxValue = m_objSysWaterOnDemand.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_Hum_OutsideTemp", "SysPar_Hum_DiffToStop"
                m_objNumricMinMaxValue = m_objSys_Humidity.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' The ammonia-treatment keys are split over two cases that call the same helper, so a
            ' key in either list gets the same handling.
            Case "SysPar_AmmoniaTreatment_BelowHeat", "SysPar_AmmoniaTreatment_Treatment", "SysPar_AmmoniaTreatment_TreatmentDeviceNum"
                m_objNumricMinMaxValue = m_objSys_AmmoniaTreatment.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_AmmoniaTreatment_Delay", "SysPar_AmmoniaTreatment_Cycle_MinOffTime"
                m_objNumricMinMaxValue = m_objSys_AmmoniaTreatment.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' Feed-scale weights, times and the tare entry are all handled by one helper. Any unit
            ' conversion is left to that helper through UserUnitSettings.
            Case "SysPar_FeedScaleProgram_Time", "SysPar_FeedScaleProgram_MaxPortionWeight", "SysPar_FeedScaleProgram_MaxAugerTime", "SysPar_FeedScaleProgram_NotEmptyTime", "SysPar_FeedScaleProgram_StopDiff1Weight", "SysPar_FeedScaleProgram_StopDiff2Weight", "SysPar_FeedScaleProgram_StopDiff3Weight", "SysPar_FeedScaleProgram_StopDiff4Weight", "SysPar_FeedScaleProgram_Optimizer", "SysPar_FeedScaleProgram_ValveCloseTime", "SysPar_FeedScaleProgram_FeedTare"
                m_objNumricMinMaxValue = m_objSys_FeedScaleProgram.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            Case "SysPar_THI_RH_Set", "SysPar_THI_TargetTempOffset", "SysPar_THI_MaxTempOffset"
                m_objNumricMinMaxValue = m_objSysTHI.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)

            ' Unmatched keys run no code. The result keeps the zero limits and empty message set
            ' at the top of the call, and the validation status stays good.
            Case Else


        End Select
        ' Returns the object held in the field. Callers read the limits for the requested cell
        ' from it; for an unmatched key those are the defaults.
        Return m_objNumricMinMaxValue
    End Function

End Class
