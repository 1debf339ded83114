' Adapts the settings table to one controller's configuration. PrepareMDT deletes metadata rows,
' by field name, for any feature the configuration does not use. The tests look at the analog
' output functions list (m_listEnumAnalogOutputsFunctions), the installed relay devices (keys of
' m_listDevices), the smart type, VarFanBy, m_enumSmartCurve and AllowNatural.
' ConvertDataFromStructureToDataTable reads VarFanBy and the curve again to set how many speed
' rows each fan gets, then lets a fixed chain of Add helpers fill the grid through one running row
' index. The final index becomes the table's total row count.
Imports Smart_Tables.Settings_General
Imports DalnoMex
Partial Public Class Settings
Inherits SolnoLio.cSmartTable
    ''' <summary>
    ''' Returns True once every applicable row has been removed. If anything throws, the error is
    ''' logged with the controller and table command IDs and the method returns False. Any rows
    ''' already removed before the exception stay removed; nothing is rolled back. Each check below
    ''' stands alone, so a row group can be removed by several conditions.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Contains searches the whole list, so the variable heat rows stay if any analog
            ' output slot is set to the multi-step heat function, whatever its position.
            If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.Heat_Temp_Inputs_Driven_Multi_Step) = False Then
                RemoveRowMDTByFieldName("SetVarHeatTempOn")
                RemoveRowMDTByFieldName("SetVarHeatTempOff")
                RemoveRowMDTByFieldName("SetVarHeatTempBand")
                RemoveRowMDTByFieldName("SetVarHeatMin")
                RemoveRowMDTByFieldName("SetVarHeatMax")
                RemoveRowMDTByFieldName("SetVarHeatSensor")
                RemoveRowMDTByFieldName("SetVarHeatMinVolt")
                RemoveRowMDTByFieldName("SetVarHeatMaxVolt")
            End If

            ' Unlike the heat check, this one is tied to slot 1 only, and the second fan block
            ' below uses slot 2. Both slots are read by index, so a list with fewer than three
            ' entries throws here or at the slot 2 test. The Catch then returns False partway
            ' through the pruning.
            If m_listEnumAnalogOutputsFunctions(1) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                RemoveRowMDTByFieldName("SetVarFanBySpeedDiff")
                RemoveRowMDTByFieldName("SetVarFanBySpeedTempBand")
                RemoveRowMDTByFieldName("SetVarFanBySpeed_MVOff")
                RemoveRowMDTByFieldName("SetVarFanBySpeed_MVDay")
                RemoveRowMDTByFieldName("SetVarFanBySpeedMinVolt")
                RemoveRowMDTByFieldName("SetVarFanBySpeedMaxVolt")
                RemoveRowMDTByFieldName("SetVarFanBySpeedMinSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedMaxSpeed")

                ' When slot 1 is not the multi-step temp-diff fan, every speed row goes: the
                ' single Min/Max pair and all four First..Last pairs.
                RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMinSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMaxSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMinSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMaxSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMinSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMaxSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedLastMinSpeed")
                RemoveRowMDTByFieldName("SetVarFanBySpeedLastMaxSpeed")
            Else
                ' Slot 1 drives the multi-step fan here, so only the speed pairs the mode needs
                ' are kept. Cycle keeps only the plain Min/Max pair. One set point keeps plain
                ' Min/Max. Two set points keeps First and Last. Three set points keeps First,
                ' Second, Third and Last. These counts match the 1, 1, 2 and 4 set in
                ' ConvertDataFromStructureToDataTable.
                Select Case VarFanBy
                    Case VAR_FAN_BY.Cycle
                        RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMinSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMaxSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMinSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMaxSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMinSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMaxSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedLastMinSpeed")
                        RemoveRowMDTByFieldName("SetVarFanBySpeedLastMaxSpeed")
                    Case Else
                        ' This inner Select has no Case Else, so a curve value outside these three
                        ' removes no speed rows and leaves all five pairs in the table.
                        Select Case m_enumSmartCurve
                            Case Smart_Curve.One_Set_Poinat_With_Kfactor
                                RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedFirstMaxSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMaxSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMaxSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedLastMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedLastMaxSpeed")
                            Case Smart_Curve.Two_Set_Points_Kfactor
                                ' Two set points example: plain Min/Max, Second and Third are
                                ' dropped, leaving FirstMin/FirstMax and LastMin/LastMax as the
                                ' curve's two ends.
                                RemoveRowMDTByFieldName("SetVarFanBySpeedMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedMaxSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedSecondMaxSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedThirdMaxSpeed")
                            Case Smart_Curve.Three_Set_Points_No_KFactor
                                ' Three set points keeps all four First..Last pairs and drops only
                                ' the single plain Min/Max pair.
                                RemoveRowMDTByFieldName("SetVarFanBySpeedMinSpeed")
                                RemoveRowMDTByFieldName("SetVarFanBySpeedMaxSpeed")
                        End Select
                End Select
            End If


            ' The second fan copies the first fan's logic against slot 2. It reads the same
            ' VarFanBy and m_enumSmartCurve, so both fans always share one speed mode and one
            ' curve shape.
            If m_listEnumAnalogOutputsFunctions(2) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                RemoveRowMDTByFieldName("SetVar2FanBySpeedDiff")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedTempBand")
                RemoveRowMDTByFieldName("SetVar2FanBySpeed_MVOff")
                RemoveRowMDTByFieldName("SetVar2FanBySpeed_MVDay")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedMinVolt")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedMaxVolt")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedMinSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedMaxSpeed")

                RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMinSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMaxSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMinSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMaxSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMinSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMaxSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMinSpeed")
                RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMaxSpeed")
            Else
                Select Case VarFanBy
                    Case VAR_FAN_BY.Cycle
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMinSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMaxSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMinSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMaxSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMinSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMaxSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMinSpeed")
                        RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMaxSpeed")
                    Case Else
                        Select Case m_enumSmartCurve
                            Case Smart_Curve.One_Set_Poinat_With_Kfactor
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedFirstMaxSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMaxSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMaxSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedLastMaxSpeed")
                            Case Smart_Curve.Two_Set_Points_Kfactor
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedMaxSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedSecondMaxSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedThirdMaxSpeed")
                            Case Smart_Curve.Three_Set_Points_No_KFactor
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedMinSpeed")
                                RemoveRowMDTByFieldName("SetVar2FanBySpeedMaxSpeed")
                        End Select
                End Select
            End If

            ' Relay-driven features are gated on the device's key being present in m_listDevices;
            ' the value stored under the key is not examined.
            If m_listDevices.ContainsKey(SmartExtendedRelay.Floor_Heat_Sable) = False Then
                RemoveRowMDTByFieldName("SetFloorHeatTempOn")
                RemoveRowMDTByFieldName("SetFloorHeatTempOff")
                RemoveRowMDTByFieldName("SetFloorHeatSensor")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Room_Heat) = False Then
                RemoveRowMDTByFieldName("SetRoomHeatTempOn")
                RemoveRowMDTByFieldName("SetRoomHeatTempOff")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_1_in_more_Fans) = False Then
                RemoveRowMDTByFieldName("SetMVFan1MVDay")
                RemoveRowMDTByFieldName("SetMVFan1MVOff")
                RemoveRowMDTByFieldName("SetMVFan1TempOff")
                RemoveRowMDTByFieldName("SetMVFan1TempOn")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_2_in_more_Fans) = False Then
                RemoveRowMDTByFieldName("SetMVFan2MVDay")
                RemoveRowMDTByFieldName("SetMVFan2MVOff")
                RemoveRowMDTByFieldName("SetMVFan2TempOff")
                RemoveRowMDTByFieldName("SetMVFan2TempOn")
            End If


            If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_3) = False Then
                RemoveRowMDTByFieldName("SetFan3TempOn")
                RemoveRowMDTByFieldName("SetFan3TempOff")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_4) = False Then
                RemoveRowMDTByFieldName("SetFan4TempOn")
                RemoveRowMDTByFieldName("SetFan4TempOff")
            End If


            If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_5) = False Then
                RemoveRowMDTByFieldName("SetFan5TempOn")
                RemoveRowMDTByFieldName("SetFan5TempOff")
            End If


            If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_6) = False Then
                RemoveRowMDTByFieldName("SetFan6TempOn")
                RemoveRowMDTByFieldName("SetFan6TempOff")
            End If


            If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_7) = False Then
                RemoveRowMDTByFieldName("SetFan7TempOn")
                RemoveRowMDTByFieldName("SetFan7TempOff")
            End If


            ' This smart-type rule covers only the fan 8/9 temperature rows; the curtain blocks
            ' below still decide the ForFan5/ForFan6 rows purely by whether Regular_Fan_8/9 are in
            ' m_listDevices.
            If m_enumSmartType = SmartType.Pigs_Cold_Climates Then
                'Fan 8 and 9 can act only non relative to outside temp - forced only
                RemoveRowMDTByFieldName("SetFan8TempOn")
                RemoveRowMDTByFieldName("SetFan8TempOff")
                RemoveRowMDTByFieldName("SetFan9TempOn")
                RemoveRowMDTByFieldName("SetFan9TempOff")
            Else
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_8) = False Then
                    RemoveRowMDTByFieldName("SetFan8TempOn")
                    RemoveRowMDTByFieldName("SetFan8TempOff")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_9) = False Then
                    RemoveRowMDTByFieldName("SetFan9TempOn")
                    RemoveRowMDTByFieldName("SetFan9TempOff")
                End If
            End If


            ' The Air_Conditioning device controls five rows: the on/off temperatures, the
            ' humidity setting and the on/off pair.
            If m_listDevices.ContainsKey(SmartExtendedRelay.Air_Conditioning) = False Then
                RemoveRowMDTByFieldName("SetCoolTempOn")
                RemoveRowMDTByFieldName("SetCoolTempOff")
                RemoveRowMDTByFieldName("SetCoolTempHum")
                RemoveRowMDTByFieldName("SetCoolOn")
                RemoveRowMDTByFieldName("SetCoolOff")
            End If

            'TM
            If m_listDevices.ContainsKey(SmartExtendedRelay.Weekly_Light_Timer) = False Then
                ' Five From/To pairs are removed together; the weekly timer's windows are not
                ' pruned one by one.
                RemoveRowMDTByFieldName("SetLightFrom1")
                RemoveRowMDTByFieldName("SetLightTo1")
                RemoveRowMDTByFieldName("SetLightFrom2")
                RemoveRowMDTByFieldName("SetLightTo2")
                RemoveRowMDTByFieldName("SetLightFrom3")
                RemoveRowMDTByFieldName("SetLightTo3")
                RemoveRowMDTByFieldName("SetLightFrom4")
                RemoveRowMDTByFieldName("SetLightTo4")
                RemoveRowMDTByFieldName("SetLightFrom5")
                RemoveRowMDTByFieldName("SetLightTo5")

            End If

            ' Each of the three timer devices owns one numbered group of From/To/On/Off rows (1, 2
            ' and 3 in order).
            If m_listDevices.ContainsKey(SmartExtendedRelay.Timer_7604) = False Then
                RemoveRowMDTByFieldName("SetTimerFrom1")
                RemoveRowMDTByFieldName("SetTimerTo1")
                RemoveRowMDTByFieldName("SetTimerOn1")
                RemoveRowMDTByFieldName("SetTimerOff1")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Timer_7605) = False Then
                RemoveRowMDTByFieldName("SetTimerFrom2")
                RemoveRowMDTByFieldName("SetTimerTo2")
                RemoveRowMDTByFieldName("SetTimerOn2")
                RemoveRowMDTByFieldName("SetTimerOff2")
            End If

            If m_listDevices.ContainsKey(SmartExtendedRelay.Timer_7606) = False Then
                RemoveRowMDTByFieldName("SetTimerFrom3")
                RemoveRowMDTByFieldName("SetTimerTo3")
                RemoveRowMDTByFieldName("SetTimerOn3")
                RemoveRowMDTByFieldName("SetTimerOff3")
            End If


            ' As with heat, the inlet rows survive if any analog slot is set to AI_Inlet.
            If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.AI_Inlet) = False Then
                RemoveRowMDTByFieldName("SetInletMaxVolt")
                RemoveRowMDTByFieldName("SetInletMinVolt")
                RemoveRowMDTByFieldName("SetInletPositionFan")
                RemoveRowMDTByFieldName("SetInletMaxOpen")
                RemoveRowMDTByFieldName("SetInletMinOpen")
            End If

            ' With no curtain 1 device, every curtain 1 row goes. This includes the
            ' natural-ventilation rows, even if AllowNatural is YES.
            If m_listDevices.ContainsKey(SmartExtendedRelay.CurtainControl_No1) = False Then
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos1")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos2")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos3")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos4")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos5")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos6")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos7")

                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan0")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan1")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan2")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan5")
                RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan6")
                'NaturalSetting
                RemoveRowMDTByFieldName("Curt1_Natural_OpenDiff")
                RemoveRowMDTByFieldName("Curt1_Natural_CloseDiff")
                RemoveRowMDTByFieldName("Curt1_Natural_delay")
                RemoveRowMDTByFieldName("Curt1_Natural_MinOpen")
                RemoveRowMDTByFieldName("Curt1_Natural_MaxOpen")
                RemoveRowMDTByFieldName("Curt1_Natural_Step_Size")
                RemoveRowMDTByFieldName("Curt1_Natural_WindDirFrom")
                RemoveRowMDTByFieldName("Curt1_Natural_WindDirTo")
                RemoveRowMDTByFieldName("Curt1_Natural_CloseWindSpeed")
                RemoveRowMDTByFieldName("Curt1_NaturalMinOpenWindSpeedIn")
                RemoveRowMDTByFieldName("Curt1_Natural_MinOpenWindSpeedOut")
            Else
                ' With curtain 1 present, each minimum-position row follows the feature it belongs
                ' to. Pos2/Pos3 follow analog slot 1, Pos4/Pos5 slot 2, and Pos6/Pos7 the two MV
                ' fans. Pos1 has no condition and is always kept.
                If m_listEnumAnalogOutputsFunctions(1) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos2") : RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos3")
                End If
                If m_listEnumAnalogOutputsFunctions(2) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos4") : RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos5")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_1_in_more_Fans) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos6")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_2_in_more_Fans) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos7")
                End If


                ' For curtain 1, ForFan0, 1 and 2 follow Regular_Fan_3, 4 and 5, and ForFan5 and 6
                ' follow Regular_Fan_8 and 9.
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_3) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan0")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_4) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan1")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_5) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan2")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_8) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan5")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_9) = False Then
                    RemoveRowMDTByFieldName("Curt1_Min_Vent_Pos_ForFan6")
                End If

                ' Natural-ventilation rows for curtain 1 are dropped only when the curtain exists
                ' but AllowNatural is NO; the absent-curtain case above already removed them.
                If AllowNatural = YES_NO.NO Then
                    'NaturalSetting
                    RemoveRowMDTByFieldName("Curt1_Natural_OpenDiff")
                    RemoveRowMDTByFieldName("Curt1_Natural_CloseDiff")
                    RemoveRowMDTByFieldName("Curt1_Natural_delay")
                    RemoveRowMDTByFieldName("Curt1_Natural_MinOpen")
                    RemoveRowMDTByFieldName("Curt1_Natural_MaxOpen")
                    RemoveRowMDTByFieldName("Curt1_Natural_Step_Size")
                    RemoveRowMDTByFieldName("Curt1_Natural_WindDirFrom")
                    RemoveRowMDTByFieldName("Curt1_Natural_WindDirTo")
                    RemoveRowMDTByFieldName("Curt1_Natural_CloseWindSpeed")
                    RemoveRowMDTByFieldName("Curt1_NaturalMinOpenWindSpeedIn")
                    RemoveRowMDTByFieldName("Curt1_Natural_MinOpenWindSpeedOut")
                End If
            End If

            ' Curtain 2 mirrors curtain 1, with its own ForFan set of 2 to 6 in place of 0, 1, 2,
            ' 5 and 6.
            If m_listDevices.ContainsKey(SmartExtendedRelay.CurtainControl_No2) = False Then
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos1")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos2")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos3")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos4")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos5")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos6")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos7")

                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan2")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan3")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan4")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan5")
                RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan6")
                'NaturalSetting
                RemoveRowMDTByFieldName("Curt2_Natural_OpenDiff")
                RemoveRowMDTByFieldName("Curt2_Natural_CloseDiff")
                RemoveRowMDTByFieldName("Curt2_Natural_delay")
                RemoveRowMDTByFieldName("Curt2_Natural_MinOpen")
                RemoveRowMDTByFieldName("Curt2_Natural_MaxOpen")
                RemoveRowMDTByFieldName("Curt2_Natural_Step_Size")
                RemoveRowMDTByFieldName("Curt2_Natural_WindDirFrom")
                RemoveRowMDTByFieldName("Curt2_Natural_WindDirTo")
                RemoveRowMDTByFieldName("Curt2_Natural_CloseWindSpeed")
                RemoveRowMDTByFieldName("Curt2_NaturalMinOpenWindSpeedIn")
                RemoveRowMDTByFieldName("Curt2_Natural_MinOpenWindSpeedOut")
            Else
                If m_listEnumAnalogOutputsFunctions(1) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos2") : RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos3")
                End If
                If m_listEnumAnalogOutputsFunctions(2) <> Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos4") : RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos5")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_1_in_more_Fans) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos6")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Mech_Vent_2_in_more_Fans) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos7")
                End If

                ' The curtain 2 mapping is not in numeric order. ForFan4 follows Regular_Fan_5,
                ' ForFan2 Regular_Fan_6, ForFan3 Regular_Fan_7, ForFan5 Regular_Fan_8 and ForFan6
                ' Regular_Fan_9.
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_5) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan4")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_6) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan2")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_7) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan3")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_8) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan5")
                End If
                If m_listDevices.ContainsKey(SmartExtendedRelay.Regular_Fan_9) = False Then
                    RemoveRowMDTByFieldName("Curt2_Min_Vent_Pos_ForFan6")
                End If

                If AllowNatural = YES_NO.NO Then
                    'NaturalSetting
                    RemoveRowMDTByFieldName("Curt2_Natural_OpenDiff")
                    RemoveRowMDTByFieldName("Curt2_Natural_CloseDiff")
                    RemoveRowMDTByFieldName("Curt2_Natural_delay")
                    RemoveRowMDTByFieldName("Curt2_Natural_MinOpen")
                    RemoveRowMDTByFieldName("Curt2_Natural_MaxOpen")
                    RemoveRowMDTByFieldName("Curt2_Natural_Step_Size")
                    RemoveRowMDTByFieldName("Curt2_Natural_WindDirFrom")
                    RemoveRowMDTByFieldName("Curt2_Natural_WindDirTo")
                    RemoveRowMDTByFieldName("Curt2_Natural_CloseWindSpeed")
                    RemoveRowMDTByFieldName("Curt2_NaturalMinOpenWindSpeedIn")
                    RemoveRowMDTByFieldName("Curt2_Natural_MinOpenWindSpeedOut")
                End If

            End If

            ' These are the global natural-ventilation schedule and limit rows. They depend only
            ' on AllowNatural, not on whether any curtain device is installed.
            If AllowNatural = YES_NO.NO Then
                RemoveRowMDTByFieldName("SetNaturalFromDay")
                RemoveRowMDTByFieldName("SetNaturalToDay")
                RemoveRowMDTByFieldName("SetNaturalFromTime")
                RemoveRowMDTByFieldName("SetNaturalToTime")
                RemoveRowMDTByFieldName("SetNaturalLowTempDiff")
                RemoveRowMDTByFieldName("SetNaturalHiTempDiff")
                RemoveRowMDTByFieldName("SetNaturalLowTempOutDiff")
                RemoveRowMDTByFieldName("SetNaturalHiTempOutDiff")
                RemoveRowMDTByFieldName("SetNaturalTempBand")
                RemoveRowMDTByFieldName("SetNaturalMaxWind")
                RemoveRowMDTByFieldName("SetNaturalExitWind")

            End If
            ' Reached only when every check ran without an exception; rows that never existed are
            ' simply named to RemoveRowMDTByFieldName like any other.
            Return True
        Catch ex As Exception
            ' The controller and command IDs are narrowed with CByte and CShort for the log call.
            Utilities.WriteErrorToFile("Setting", "PrepareMDT", CByte(m_intControllerID), CShort(m_intTableCommandID), ex.ToString)
        End Try
        ' Reached only through the Catch, so False means pruning stopped partway.
        Return False
    End Function

    ''' <summary>
    ''' Builds the grid rows in a fixed section order. Heat, fan 1 speed, fan 2 speed, devices,
    ''' natural and inlet each append through the shared intRowIndex, which starts at 0. The
    ''' speed-row count is worked out first because the fan helpers depend on it.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim intRowIndex As Integer = 0

        ' for now we have only these rows.

        Select Case VarFanBy
            Case VAR_FAN_BY.Cycle
                ' Cycle mode needs one speed row regardless of the curve setting.
                NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
            Case Else
                ' The curve's row count matches the speed pairs PrepareMDT keeps: one set point 1,
                ' two set points 2 (First and Last), three set points 4 (First to Last). Any other
                ' curve value leaves NUM_OF_ROW_FOR_CYCLE_AND_CURVE at whatever it held before.
                Select Case m_enumSmartCurve
                    Case Smart_Curve.One_Set_Poinat_With_Kfactor
                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
                    Case Smart_Curve.Two_Set_Points_Kfactor
                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 2
                    Case Smart_Curve.Three_Set_Points_No_KFactor
                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 4
                End Select
        End Select




        ' The call order sets the row order in the grid, and each helper receives the same
        ' intRowIndex variable, so reordering or inserting a section shifts every row after it.
        AddVarHeatSettingRows(dg_table, intRowIndex)
        AddVarFanSettingRowsBySpeed(dg_table, intRowIndex)
        AddVarFan2SettingRowsBySpeed(dg_table, intRowIndex)
        AddDevicesSetting(dg_table, intRowIndex)
        AddNaturalSetting(dg_table, intRowIndex)


        AddInletSettingRows(dg_table, intRowIndex)

        ' The index left after the last helper becomes the table's total row count. A helper that
        ' adds rows without moving the index would make this count too small.
        m_intTableTotalRows = intRowIndex

        ' Runs after all rows exist and the total is set, so the help array is rebuilt from the
        ' finished grid.
        UpdateHelpArray(dg_table)

    End Sub


End Class
