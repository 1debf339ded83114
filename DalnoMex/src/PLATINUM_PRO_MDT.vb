''' <summary>
''' Every member is a Const String whose value is the lookup key other code reads, and the value
''' spells the identifier letter for letter. Renaming an identifier leaves the key as it was.
''' Changing a value changes the key for every reader, including readers of data already stored
''' under the old string.
''' </summary>
Public Class PLATINUM_PRO_MDT
#Region "TB_ALARMS_ACTIVE_ALARMS_DATA"
    ''' <summary>
    ''' The ActiveAlarm_, AlarmReset_ and Alarmset_ prefixes keep the three alarm families from
    ''' sharing a key.
    ''' </summary>
    Public Const ActiveAlarm_No As String = "ActiveAlarm_No"
    ''' <summary>
    ''' ActiveAlarm_Day, ActiveAlarm_Time and ActiveAlarm_Message end in the same suffixes as
    ''' HistoryAlarms_Day, HistoryAlarms_Time and HistoryAlarms_Message further down. Swapping the
    ''' prefix turns one string into the other. ActiveAlarm_No, ActiveAlarm_State and
    ''' ActiveAlarm_Code have no HistoryAlarms_ twin, so the same swap on them gives a string that
    ''' no constant in the class holds.
    ''' </summary>
    Public Const ActiveAlarm_Message As String = "ActiveAlarm_Message"
    Public Const ActiveAlarm_Day As String = "ActiveAlarm_Day"
    Public Const ActiveAlarm_Time As String = "ActiveAlarm_Time"
    Public Const ActiveAlarm_State As String = "ActiveAlarm_State"
    ''' <summary>
    ''' No other key in the class starts with "ActiveAlarm_". A case-sensitive StartsWith on that
    ''' text returns exactly the six keys of this block.
    ''' </summary>
    Public Const ActiveAlarm_Code As String = "ActiveAlarm_Code"
#End Region

#Region "TB_ALARMS_RESETS_DATA"
    ''' <summary>
    ''' AlarmReset_ has an upper-case R after "Alarm" and Alarmset_ a lower-case s. A case-sensitive
    ''' StartsWith on "AlarmReset_" returns these two keys only. A StartsWith on the shorter "Alarm"
    ''' also picks up every Alarmset_ key of the next block.
    ''' </summary>
    Public Const AlarmReset_Reset As String = "AlarmReset_Reset"
    Public Const AlarmReset_Value As String = "AlarmReset_Value"
#End Region

#Region "TB_ALARMS_SETTINGS_DATA"
    ''' <summary>
    ''' Counted line by line, 59 keys in this block start with "Alarmset_". Of these, 44 continue
    ''' with "Advanced_" and 15 do not. A StartsWith on "Alarmset_Advanced_" leaves out all 15 plain
    ''' keys, including the four feeder and auger keys placed after the long Advanced run.
    ''' </summary>
    Public Const Alarmset_GlobalAlarmDelay As String = "Alarmset_GlobalAlarmDelay"
    ''' <summary>
    ''' Keys in this block all start with "Alarmset_", with a lower-case "set". A key built with
    ''' "AlarmSet_" differs under ordinal comparison.
    ''' </summary>
    Public Const Alarmset_AlarmReminder As String = "Alarmset_AlarmReminder"
    ''' <summary>
    ''' The two range keys differ only in Low versus High, so "Alarmset_Sensor" &amp; side &amp;
    ''' "TempRange" gives either one for side "Low" or "High". The two AlarmDiffFrom keys on the
    ''' next lines follow the same rule, with "LowAlarm" or "HighAlarm" at the end.
    ''' </summary>
    Public Const Alarmset_SensorLowTempRange As String = "Alarmset_SensorLowTempRange"
    Public Const Alarmset_SensorHighTempRange As String = "Alarmset_SensorHighTempRange"
    Public Const Alarmset_SensorAlarmDiffFromLowAlarm As String = "Alarmset_SensorAlarmDiffFromLowAlarm"
    Public Const Alarmset_SensorAlarmDiffFromHighAlarm As String = "Alarmset_SensorAlarmDiffFromHighAlarm"
    ''' <summary>
    ''' Alarmset_AlarmTestAtTime and Alarmset_AlarmTestDuration both begin with
    ''' "Alarmset_AlarmTest". Alarmset_DayOfAlarmTest between them does not, so a StartsWith on that
    ''' text returns two of the three test keys.
    ''' </summary>
    Public Const Alarmset_AlarmTestAtTime As String = "Alarmset_AlarmTestAtTime"
    Public Const Alarmset_DayOfAlarmTest As String = "Alarmset_DayOfAlarmTest"
    Public Const Alarmset_AlarmTestDuration As String = "Alarmset_AlarmTestDuration"
    ''' <summary>
    ''' A StartsWith on "Alarmset_Auger" returns four keys: the two overtime keys here, plus
    ''' Alarmset_AugerConditionDetectionDelay and Alarmset_AugerBelowNominalCurrent further down.
    ''' The Advanced auger keys do not match, because "Advanced_" comes before "Auger" in their
    ''' strings.
    ''' </summary>
    Public Const Alarmset_AugerOvertimeAlarmDelay As String = "Alarmset_AugerOvertimeAlarmDelay"
    Public Const Alarmset_AugerFeederOffOvertime As String = "Alarmset_AugerFeederOffOvertime"
    ''' <summary>
    ''' The Advanced auger keys here and the plain Alarmset_AugerConditionDetectionDelay and
    ''' Alarmset_AugerBelowNominalCurrent further down are separate strings. Each addresses its own
    ''' field.
    ''' </summary>
    Public Const Alarmset_Advanced_AugerConditionDetectionDelay As String = "Alarmset_Advanced_AugerConditionDetectionDelay"
    Public Const Alarmset_Advanced_AugerBelowNominalCurrent As String = "Alarmset_Advanced_AugerBelowNominalCurrent"
    Public Const Alarmset_Advanced_AllowFeedAlarmsFrom As String = "Alarmset_Advanced_AllowFeedAlarmsFrom"
    ''' <summary>
    ''' The feed alarm window keys differ in more than their last word, because the second word of
    ''' the To key reads "Aloow". Deriving it from the From key by replacing "From" with "To" gives
    ''' "Alarmset_Advanced_AllowFeedAlarmsTo", which no constant holds, so read this constant
    ''' instead of building the string.
    ''' </summary>
    Public Const Alarmset_Advanced_AloowFeedAlarmsTo As String = "Alarmset_Advanced_AloowFeedAlarmsTo"
    ''' <summary>
    ''' Silo low-feed alarm keys exist for silos 1 to 8 only.
    ''' </summary>
    Public Const Alarmset_Advanced_Silo1LowFeedAlarm As String = "Alarmset_Advanced_Silo1LowFeedAlarm"
    ''' <summary>
    ''' A silo key is built as "Alarmset_Advanced_Silo" &amp; n &amp; "LowFeedAlarm"; for n = 3 that
    ''' gives Alarmset_Advanced_Silo3LowFeedAlarm. The number sits in the middle of the string, so
    ''' no silo key is a prefix of another. The history feeder keys, whose number comes last, do not
    ''' have this property.
    ''' </summary>
    Public Const Alarmset_Advanced_Silo2LowFeedAlarm As String = "Alarmset_Advanced_Silo2LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo3LowFeedAlarm As String = "Alarmset_Advanced_Silo3LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo4LowFeedAlarm As String = "Alarmset_Advanced_Silo4LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo5LowFeedAlarm As String = "Alarmset_Advanced_Silo5LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo6LowFeedAlarm As String = "Alarmset_Advanced_Silo6LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo7LowFeedAlarm As String = "Alarmset_Advanced_Silo7LowFeedAlarm"
    Public Const Alarmset_Advanced_Silo8LowFeedAlarm As String = "Alarmset_Advanced_Silo8LowFeedAlarm"
    ''' <summary>
    ''' OverflowAccordingLightTable, OverflowAtFirstDay, OverflowAtLastDay, OverflowAtDark and
    ''' OverflowAlarmDelay start with "Alarmset_Advanced_Overflow", so a StartsWith on that text
    ''' returns those five. FirstDayCurveForOverflow and LastDayCurveForOverflow carry the word at
    ''' the end instead. An EndsWith on "ForOverflow" returns just those two.
    ''' </summary>
    Public Const Alarmset_Advanced_OverflowAccordingLightTable As String = "Alarmset_Advanced_OverflowAccordingLightTable"
    Public Const Alarmset_Advanced_FirstDayCurveForOverflow As String = "Alarmset_Advanced_FirstDayCurveForOverflow"
    Public Const Alarmset_Advanced_OverflowAtFirstDay As String = "Alarmset_Advanced_OverflowAtFirstDay"
    Public Const Alarmset_Advanced_LastDayCurveForOverflow As String = "Alarmset_Advanced_LastDayCurveForOverflow"
    Public Const Alarmset_Advanced_OverflowAtLastDay As String = "Alarmset_Advanced_OverflowAtLastDay"
    Public Const Alarmset_Advanced_OverflowAtDark As String = "Alarmset_Advanced_OverflowAtDark"
    Public Const Alarmset_Advanced_OverflowAlarmDelay As String = "Alarmset_Advanced_OverflowAlarmDelay"
    Public Const Alarmset_Advanced_ExtraDelayAtNightStart As String = "Alarmset_Advanced_ExtraDelayAtNightStart"
    ''' <summary>
    ''' FoggerWaterOverflow ends in Overflow but neither starts with it nor ends in "ForOverflow".
    ''' Neither of the two overflow matches above returns it.
    ''' </summary>
    Public Const Alarmset_Advanced_FoggerWaterOverflow As String = "Alarmset_Advanced_FoggerWaterOverflow"
    ''' <summary>
    ''' The water shortage window follows the feed window pattern with From and To at the end.
    ''' "Alarmset_Advanced_AllowWaterShortageAlarm" &amp; "From" or &amp; "To" gives each side.
    ''' </summary>
    Public Const Alarmset_Advanced_AllowWaterShortageAlarmFrom As String = "Alarmset_Advanced_AllowWaterShortageAlarmFrom"
    Public Const Alarmset_Advanced_AllowWaterShortageAlarmTo As String = "Alarmset_Advanced_AllowWaterShortageAlarmTo"
    Public Const Alarmset_Advanced_ShortageDuringLightsOff As String = "Alarmset_Advanced_ShortageDuringLightsOff"
    Public Const Alarmset_Advanced_QuantityForShortage As String = "Alarmset_Advanced_QuantityForShortage"
    Public Const Alarmset_Advanced_ShortageAlarmDelay As String = "Alarmset_Advanced_ShortageAlarmDelay"
    ''' <summary>
    ''' With the feed, water and bird scale pairs, a StartsWith on "Alarmset_Advanced_Allow" returns
    ''' five keys, not six. The To key of the feed pair begins with "Aloow" and so falls outside the
    ''' match.
    ''' </summary>
    Public Const Alarmset_Advanced_AllowBirdScaleAlarmFrom As String = "Alarmset_Advanced_AllowBirdScaleAlarmFrom"
    Public Const Alarmset_Advanced_AllowBirdScaleAlarmTo As String = "Alarmset_Advanced_AllowBirdScaleAlarmTo"
    ''' <summary>
    ''' One related-relay key per auxiliary alarm, 1 to 4.
    ''' </summary>
    Public Const Alarmset_Advanced_RelatedRelayForAuxAlarm1 As String = "Alarmset_Advanced_RelatedRelayForAuxAlarm1"
    ''' <summary>
    ''' Alarmset_Advanced_AuxAlarmDelay, two lines down, is not built on the relay stem. A
    ''' StartsWith on "Alarmset_Advanced_RelatedRelayForAuxAlarm" returns the four relay keys but
    ''' not the delay key.
    ''' </summary>
    Public Const Alarmset_Advanced_RelatedRelayForAuxAlarm2 As String = "Alarmset_Advanced_RelatedRelayForAuxAlarm2"
    Public Const Alarmset_Advanced_RelatedRelayForAuxAlarm3 As String = "Alarmset_Advanced_RelatedRelayForAuxAlarm3"
    Public Const Alarmset_Advanced_RelatedRelayForAuxAlarm4 As String = "Alarmset_Advanced_RelatedRelayForAuxAlarm4"
    Public Const Alarmset_Advanced_AuxAlarmDelay As String = "Alarmset_Advanced_AuxAlarmDelay"
    Public Const Alarmset_Advanced_TempForCircuitBreakerAlarm As String = "Alarmset_Advanced_TempForCircuitBreakerAlarm"
    ''' <summary>
    ''' Alarmset_FeederOffOvertime and Alarmset_AugerFeederOffOvertime are different keys, as are
    ''' the two overtime delay keys.
    ''' </summary>
    Public Const Alarmset_FeederOvertimeAlarmDelay As String = "Alarmset_FeederOvertimeAlarmDelay"
    ''' <summary>
    ''' A StartsWith on "Alarmset_Feeder" returns Alarmset_FeederOvertimeAlarmDelay and
    ''' Alarmset_FeederOffOvertime only. The auger feeder key starts with "Alarmset_Auger" and falls
    ''' outside that match.
    ''' </summary>
    Public Const Alarmset_FeederOffOvertime As String = "Alarmset_FeederOffOvertime"
    Public Const Alarmset_AugerConditionDetectionDelay As String = "Alarmset_AugerConditionDetectionDelay"
    Public Const Alarmset_AugerBelowNominalCurrent As String = "Alarmset_AugerBelowNominalCurrent"
    ''' <summary>
    ''' ShortageTestingPeriod sits apart from ShortageDuringLightsOff and ShortageAlarmDelay but
    ''' shares their "Alarmset_Advanced_Shortage" start, so a StartsWith on that text returns all
    ''' three. QuantityForShortage and the AllowWaterShortage pair do not match.
    ''' </summary>
    Public Const Alarmset_Advanced_ShortageTestingPeriod As String = "Alarmset_Advanced_ShortageTestingPeriod"
    ''' <summary>
    ''' The high-level keys do not follow one pattern. CO2 and Humidity end in "HighLvl", while the
    ''' ammonia key at the end of the block ends in "HighLevel". "Alarmset_Advanced_" &amp; gas
    ''' &amp; "HighLvl" therefore finds the CO2 and humidity keys but not the ammonia key.
    ''' </summary>
    Public Const Alarmset_Advanced_CO2HighLvl As String = "Alarmset_Advanced_CO2HighLvl"
    Public Const Alarmset_Advanced_HumidityHighLvl As String = "Alarmset_Advanced_HumidityHighLvl"
    ''' <summary>
    ''' HighLowPressureDiff and ShutdownPressureDiff are the only keys in the class ending in
    ''' "PressureDiff". An EndsWith on that text returns exactly this pair.
    ''' </summary>
    Public Const Alarmset_Advanced_HighLowPressureDiff As String = "Alarmset_Advanced_HighLowPressureDiff"
    Public Const Alarmset_Advanced_ShutdownPressureDiff As String = "Alarmset_Advanced_ShutdownPressureDiff"
    Public Const Alarmset_Advanced_AlarmActiveFrom As String = "Alarmset_Advanced_AlarmActiveFrom"
    ''' <summary>
    ''' The end of this window is spelled "Untill". Replacing "From" with "Until" in the previous
    ''' key gives a string that no constant holds, so take the value from this constant.
    ''' </summary>
    Public Const Alarmset_Advanced_AlarmActiveUntill As String = "Alarmset_Advanced_AlarmActiveUntill"
    ''' <summary>
    ''' LowEggHouseCount and LowCountAlarmDelay are the only keys that start with
    ''' "Alarmset_Advanced_Low".
    ''' </summary>
    Public Const Alarmset_Advanced_LowEggHouseCount As String = "Alarmset_Advanced_LowEggHouseCount"
    Public Const Alarmset_Advanced_LowCountAlarmDelay As String = "Alarmset_Advanced_LowCountAlarmDelay"
    Public Const Alarmset_Advanced_AmmoniaHighLevel As String = "Alarmset_Advanced_AmmoniaHighLevel"
#End Region

#Region "TB_AnalogOutputData"
    ''' <summary>
    ''' AnalogOutput_OutputNo and AnalogOutput_OutputFunctionNo both start with
    ''' "AnalogOutput_Output", so a StartsWith on that text returns both; compare whole strings to
    ''' pick one. MinVoltOut and MaxVoltOut differ only in Min versus Max.
    ''' </summary>
    Public Const AnalogOutput_OutputNo As String = "AnalogOutput_OutputNo"
    Public Const AnalogOutput_Function As String = "AnalogOutput_Function"
    Public Const AnalogOutput_OutputFunctionNo As String = "AnalogOutput_OutputFunctionNo"
    Public Const AnalogOutput_MinVoltOut As String = "AnalogOutput_MinVoltOut"
    Public Const AnalogOutput_MaxVoltOut As String = "AnalogOutput_MaxVoltOut"
#End Region


#Region "tbAnalogSensorsData"
    ''' <summary>
    ''' The AnalogSensors_ keys use capitals and no inner underscores, while the test keys below are
    ''' all lower case with underscores. A case-sensitive StartsWith on "AnalogSensors_" returns
    ''' three keys, and one on "analog_sensors_" returns the five test keys.
    ''' </summary>
    Public Const AnalogSensors_InputNo As String = "AnalogSensors_InputNo"
    Public Const AnalogSensors_Function As String = "AnalogSensors_Function"
    Public Const AnalogSensors_SensorNo As String = "AnalogSensors_SensorNo"
#End Region

#Region "TB_ANALOG_SENSORS_TEST_DATA"
    ''' <summary>
    ''' analog_sensors_test_sensors and analog_sensors_test_sensor_no share
    ''' "analog_sensors_test_sensor", so a StartsWith on that text returns both. The _ad key here,
    ''' scale_test_ad and pressure_ad are the three keys in the class that end in "_ad".
    ''' </summary>
    Public Const analog_sensors_test_input_number As String = "analog_sensors_test_input_number"
    Public Const analog_sensors_test_sensors As String = "analog_sensors_test_sensors"
    Public Const analog_sensors_test_sensor_no As String = "analog_sensors_test_sensor_no"
    Public Const analog_sensors_test_ad As String = "analog_sensors_test_ad"
    Public Const analog_sensors_test_value As String = "analog_sensors_test_value"
#End Region

#Region "tbAugerLayout"
    ''' <summary>
    ''' Both layout keys carry PP_ only after "AugerLayout_". A StartsWith on "PP_" does not reach
    ''' them, while a Contains match on "PP_" does.
    ''' </summary>
    Public Const AugerLayout_PP_Silo As String = "AugerLayout_PP_Silo"
    Public Const AugerLayout_PP_Auger As String = "AugerLayout_PP_Auger"
    Public Const AugerLayout_Device As String = "AugerLayout_Device"
#End Region

#Region "TB_AMMONIA_TREATMENT_DATA"
    ''' <summary>
    ''' AmmoniaTreatment_ shares the suffixes Day, StartVal, StopVal, Delay, Duration and VentChange
    ''' with the CO2Treatment_ keys of the two CO2 blocks. Swapping the prefix converts any of these
    ''' six between the two families. StartCo2 and StopCo2 exist on the CO2 side only.
    ''' </summary>
    Public Const AmmoniaTreatment_Day As String = "AmmoniaTreatment_Day"
    Public Const AmmoniaTreatment_StartVal As String = "AmmoniaTreatment_StartVal"
    Public Const AmmoniaTreatment_StopVal As String = "AmmoniaTreatment_StopVal"
    Public Const AmmoniaTreatment_Delay As String = "AmmoniaTreatment_Delay"
    Public Const AmmoniaTreatment_Duration As String = "AmmoniaTreatment_Duration"
    ''' <summary>
    ''' VentChange has no inner underscore here, while HumidityTreatment_Vent_Change further down
    ''' has one. Building prefix &amp; "VentChange" works for the ammonia and CO2 blocks but not for
    ''' humidity. An EndsWith on "_VentChange" returns three keys: this one, CO2Treatment_VentChange
    ''' and MinimumVentTime_VentChange.
    ''' </summary>
    Public Const AmmoniaTreatment_VentChange As String = "AmmoniaTreatment_VentChange"
#End Region

#Region "TB_CO2_TREATMENT_DATA"
    ''' <summary>
    ''' Counting the second block under this label, a StartsWith on "CO2Treatment_" returns eight
    ''' keys. It never returns the SysPar_CO2Treatment_ keys, which begin with "SysPar_".
    ''' "CO2Treatment_Start" matches StartVal and StartCo2, and "CO2Treatment_Stop" matches StopVal
    ''' and StopCo2.
    ''' </summary>
    Public Const CO2Treatment_Day As String = "CO2Treatment_Day"
    Public Const CO2Treatment_StartVal As String = "CO2Treatment_StartVal"
    Public Const CO2Treatment_StopVal As String = "CO2Treatment_StopVal"
    Public Const CO2Treatment_VentChange As String = "CO2Treatment_VentChange"
#End Region

#Region "tb_BirdInventoryData"
    ''' <summary>
    ''' The keys for dead birds, culled birds and moved birds each come as an _update and _total
    ''' pair. "bird_inventory_" &amp; kind &amp; "_" &amp; "update" or "total" yields six keys. A
    ''' StartsWith on "bird_inventory_birds" returns three: birds_placed and both birdsmoved keys.
    ''' </summary>
    Public Const bird_inventory_empty As String = "bird_inventory_empty"
    Public Const bird_inventory_birds_placed As String = "bird_inventory_birds_placed"
    Public Const bird_inventory_deadbirds_update As String = "bird_inventory_deadbirds_update"
    Public Const bird_inventory_deadbirds_total As String = "bird_inventory_deadbirds_total"
    Public Const bird_inventory_culledbirds_update As String = "bird_inventory_culledbirds_update"
    Public Const bird_inventory_culledbirds_total As String = "bird_inventory_culledbirds_total"
    Public Const bird_inventory_birdsmoved_update As String = "bird_inventory_birdsmoved_update"
    Public Const bird_inventory_birdsmoved_total As String = "bird_inventory_birdsmoved_total"
    ''' <summary>
    ''' bird_inventory_birdcount begins with "bird_inventory_bird", so a StartsWith on that shorter
    ''' text returns four keys: this one plus the three matched by "bird_inventory_birds".
    ''' </summary>
    Public Const bird_inventory_birdcount As String = "bird_inventory_birdcount"
#End Region

#Region "TbBirdScaleSetting"
    ''' <summary>
    ''' A StartsWith on "BirdScaleSetting_UpperRange" returns three keys: the plain one and its
    ''' _Male and _Female variants. The same holds for LowerRange. A case-sensitive EndsWith("Male")
    ''' skips the Female keys, because "Female" ends in lower-case "male", but a case-insensitive
    ''' EndsWith includes them.
    ''' </summary>
    Public Const BirdScaleSetting_StartTime As String = "BirdScaleSetting_StartTime"
    Public Const BirdScaleSetting_EndTime As String = "BirdScaleSetting_EndTime"
    Public Const BirdScaleSetting_UpperRange As String = "BirdScaleSetting_UpperRange"
    Public Const BirdScaleSetting_LowerRange As String = "BirdScaleSetting_LowerRange"
    Public Const BirdScaleSetting_UpperRange_Male As String = "BirdScaleSetting_UpperRange_Male"
    Public Const BirdScaleSetting_LowerRange_Male As String = "BirdScaleSetting_LowerRange_Male"
    Public Const BirdScaleSetting_UpperRange_Female As String = "BirdScaleSetting_UpperRange_Female"
    Public Const BirdScaleSetting_LowerRange_Female As String = "BirdScaleSetting_LowerRange_Female"
    ''' <summary>
    ''' Reference weights run from 1 to 4.
    ''' </summary>
    Public Const BirdScaleSetting_ReferenceWeight_1 As String = "BirdScaleSetting_ReferenceWeight_1"
    ''' <summary>
    ''' For n = 3, "BirdScaleSetting_ReferenceWeight_" &amp; n gives the key on the next line. Each
    ''' number is a single digit, so no reference weight key is a prefix of another.
    ''' </summary>
    Public Const BirdScaleSetting_ReferenceWeight_2 As String = "BirdScaleSetting_ReferenceWeight_2"
    Public Const BirdScaleSetting_ReferenceWeight_3 As String = "BirdScaleSetting_ReferenceWeight_3"
    Public Const BirdScaleSetting_ReferenceWeight_4 As String = "BirdScaleSetting_ReferenceWeight_4"
#End Region


#Region "TB_CO2_TREATMENT_DATA"
    ''' <summary>
    ''' Same region label as the CO2 block earlier. StartCo2 and StopCo2 here are different strings
    ''' from StartVal and StopVal there, so the two pairs never address the same field.
    ''' </summary>
    Public Const CO2Treatment_StartCo2 As String = "CO2Treatment_StartCo2"
    Public Const CO2Treatment_StopCo2 As String = "CO2Treatment_StopCo2"
    ''' <summary>
    ''' Delay and Duration here complete the CO2 side of the suffix set shared with
    ''' AmmoniaTreatment_Delay and AmmoniaTreatment_Duration. Swapping the prefix yields the
    ''' matching key in either direction.
    ''' </summary>
    Public Const CO2Treatment_Delay As String = "CO2Treatment_Delay"
    Public Const CO2Treatment_Duration As String = "CO2Treatment_Duration"
#End Region


#Region "tbControlModeData"
    ''' <summary>
    ''' All eight control mode keys start with "ControlMode_". A StartsWith on "ControlMode_Min_"
    ''' returns both ControlMode_Min_Vent_Curve and ControlMode_Min_Max, so compare whole strings to
    ''' pick one.
    ''' </summary>
    Public Const ControlMode_House_Mode As String = "ControlMode_House_Mode"
    Public Const ControlMode_Empty_House As String = "ControlMode_Empty_House"
    Public Const ControlMode_Temp_Curve As String = "ControlMode_Temp_Curve"
    Public Const ControlMode_Min_Vent_Curve As String = "ControlMode_Min_Vent_Curve"
    Public Const ControlMode_Tunnel As String = "ControlMode_Tunnel"
    Public Const ControlMode_Min_Max As String = "ControlMode_Min_Max"
    ''' <summary>
    ''' ControlMode_Heat_Cycle and ControlMode_Analog_Heat_Mode both contain "Heat_". Only the first
    ''' starts with "ControlMode_Heat", so a prefix match and a Contains match on "Heat" return
    ''' different sets.
    ''' </summary>
    Public Const ControlMode_Heat_Cycle As String = "ControlMode_Heat_Cycle"
    Public Const ControlMode_Analog_Heat_Mode As String = "ControlMode_Analog_Heat_Mode"
#End Region

#Region "TB_COOL_PAD_DATA"
    ''' <summary>
    ''' The Cool_Pad_ keys mix letter case: start and end are lower case, P_On is mixed and P_OFF is
    ''' upper. A key built as "Cool_Pad_P_" &amp; state must pass "On" or "OFF" exactly, since
    ''' "Cool_Pad_P_Off" matches neither under a case-sensitive lookup. SysPar_CoolPad_ keys write
    ''' CoolPad without the underscore, so they never match "Cool_Pad_".
    ''' </summary>
    Public Const Cool_Pad_Day As String = "Cool_Pad_Day"
    Public Const Cool_Pad_start As String = "Cool_Pad_start"
    Public Const Cool_Pad_end As String = "Cool_Pad_end"
    ''' <summary>
    ''' Cool_Pad_From_Temp and extra_systems_From_Temp are the two keys that end in "_From_Temp".
    ''' Cool_Pad_To_Hum pairs a To ending with humidity, and this block has no To_Temp or From_Hum
    ''' key.
    ''' </summary>
    Public Const Cool_Pad_From_Temp As String = "Cool_Pad_From_Temp"
    Public Const Cool_Pad_To_Hum As String = "Cool_Pad_To_Hum"
    Public Const Cool_Pad_P_On As String = "Cool_Pad_P_On"
    Public Const Cool_Pad_P_OFF As String = "Cool_Pad_P_OFF"
#End Region

#Region "tb_CurtainSetup"
    ''' <summary>
    ''' A StartsWith on "CurtainSetup_Pot" returns both PotEnabled and Potentiometer. The open and
    ''' close time keys carry a lower-case m before the word. A StartsWith on "Curtain" returns
    ''' fourteen keys: the seven CurtainSetup_ keys and the seven CurtainCalib_ keys.
    ''' </summary>
    Public Const CurtainSetup_Name As String = "CurtainSetup_Name"
    Public Const CurtainSetup_PotEnabled As String = "CurtainSetup_PotEnabled"
    Public Const CurtainSetup_Potentiometer As String = "CurtainSetup_Potentiometer"
    Public Const CurtainSetup_mOpenTime As String = "CurtainSetup_mOpenTime"
    Public Const CurtainSetup_mCloseTime As String = "CurtainSetup_mCloseTime"
    Public Const CurtainSetup_WinDirection As String = "CurtainSetup_WinDirection"
    Public Const CurtainSetup_StopFans As String = "CurtainSetup_StopFans"
#End Region

#Region "TB_BroilerDigital_Inputs"
    ''' <summary>
    ''' DigitalSensorsBroiler_ uses the same three suffixes as AnalogSensors_ (InputNo, Function and
    ''' SensorNo). Swapping the prefix gives the matching analog key for each.
    ''' </summary>
    Public Const DigitalSensorsBroiler_InputNo As String = "DigitalSensorsBroiler_InputNo"
    Public Const DigitalSensorsBroiler_Function As String = "DigitalSensorsBroiler_Function"
    Public Const DigitalSensorsBroiler_SensorNo As String = "DigitalSensorsBroiler_SensorNo"
#End Region

#Region "TB_DIGITAL_SENSORS_TEST_DATA"
    ''' <summary>
    ''' Swapping "digital" for "analog" gives an existing analog test key for sensors and
    ''' input_number. The state and counter keys have no analog twin, and the analog ad, value and
    ''' sensor_no keys have no digital twin.
    ''' </summary>
    Public Const digital_sensors_test_sensors As String = "digital_sensors_test_sensors"
    Public Const digital_sensors_test_input_number As String = "digital_sensors_test_input_number"
    Public Const digital_sensors_test_state As String = "digital_sensors_test_state"
    Public Const digital_sensors_test_counter As String = "digital_sensors_test_counter"
#End Region

#Region "TB_EGG_ROOM_SETTING_DATA"
    ''' <summary>
    ''' Each EggRoom_ setting key ends in On or Off. Dropping that ending and putting HK_ in front
    ''' yields an existing key for all five devices; for example, EggRoom_Fan2TempOff becomes
    ''' EggRoom_Fan2Temp and then HK_EggRoom_Fan2Temp. A StartsWith on "EggRoom_" returns only these
    ''' ten, since the HK_, Sys_ and HistoryEggRoom_ keys carry text before "EggRoom_".
    ''' </summary>
    Public Const EggRoom_HeatTempOn As String = "EggRoom_HeatTempOn"
    Public Const EggRoom_HeatTempOff As String = "EggRoom_HeatTempOff"
    Public Const EggRoom_Fan1TempOn As String = "EggRoom_Fan1TempOn"
    Public Const EggRoom_Fan1TempOff As String = "EggRoom_Fan1TempOff"
    Public Const EggRoom_Fan2TempOn As String = "EggRoom_Fan2TempOn"
    Public Const EggRoom_Fan2TempOff As String = "EggRoom_Fan2TempOff"
    Public Const EggRoom_CoolTempOn As String = "EggRoom_CoolTempOn"
    Public Const EggRoom_CoolTempOff As String = "EggRoom_CoolTempOff"
    ''' <summary>
    ''' The humidifier pair has no "Temp" in its name, unlike the other four devices. Its On/Off
    ''' stripping gives EggRoom_Humidifier, and HK_EggRoom_Humidifier is the key with HK_ in front.
    ''' </summary>
    Public Const EggRoom_HumidifierOn As String = "EggRoom_HumidifierOn"
    Public Const EggRoom_HumidifierOff As String = "EggRoom_HumidifierOff"
#End Region

#Region "tb_webAuth"
    ''' <summary>
    ''' This block sits under the tb_webAuth label but uses the WorkRoom_ prefix. Its pair ends in
    ''' On and Of, so a key assembled with "Off", as in TimerSettings_Off or MinimumVentTimer_Off,
    ''' does not match WorkRoom_Of.
    ''' </summary>
    Public Const WorkRoom_Function As String = "WorkRoom_Function"
    Public Const WorkRoom_On As String = "WorkRoom_On"
    Public Const WorkRoom_Of As String = "WorkRoom_Of"
#End Region

#Region "tbJalberaDriveData_1"
    ''' <summary>
    ''' A StartsWith on "JalberaDrive_Fan" returns FanID and FanNum, so compare whole strings to
    ''' pick one. None of the four keys carries the _1 that ends the region label.
    ''' </summary>
    Public Const JalberaDrive_FanID As String = "JalberaDrive_FanID"
    Public Const JalberaDrive_Device As String = "JalberaDrive_Device"
    Public Const JalberaDrive_FanNum As String = "JalberaDrive_FanNum"
    Public Const JalberaDrive_Type As String = "JalberaDrive_Type"
#End Region


#Region "TB_EMERG_OPERATION_Data"
    ''' <summary>
    ''' Six of the seven RowsData_EmergencyData_ keys put a lower-case m before the field word, and
    ''' Box does not. A StartsWith on "RowsData_EmergencyData_m" returns those six, and a key built
    ''' from a field name must add the m in every case but Box.
    ''' </summary>
    Public Const RowsData_EmergencyData_mDeviceID As String = "RowsData_EmergencyData_mDeviceID"
    Public Const RowsData_EmergencyData_Box As String = "RowsData_EmergencyData_Box"
    Public Const RowsData_EmergencyData_mSlotNumber As String = "RowsData_EmergencyData_mSlotNumber"
    Public Const RowsData_EmergencyData_mRelayNumber As String = "RowsData_EmergencyData_mRelayNumber"
    Public Const RowsData_EmergencyData_mDiff As String = "RowsData_EmergencyData_mDiff"
    Public Const RowsData_EmergencyData_mDay As String = "RowsData_EmergencyData_mDay"
    Public Const RowsData_EmergencyData_mOperation As String = "RowsData_EmergencyData_mOperation"

    ''' <summary>
    ''' The two emergency card keys use the emerg_ prefix although they sit with the
    ''' RowsData_EmergencyData_ keys.
    ''' </summary>
    Public Const emerg_Emergency_Card_1 As String = "emerg_Emergency_Card_1"
    ''' <summary>
    ''' The emerg_ prefix spans this region and the power source block below. A StartsWith on
    ''' "emerg_" returns seven keys: the two cards, P_Set, the two battery levels and the two cycle
    ''' keys.
    ''' </summary>
    Public Const emerg_Emergency_Card_2 As String = "emerg_Emergency_Card_2"
#End Region

#Region "TB_EMERGENCY_POWER_SOURCE_DATA"
    Public Const emerg_P_Set As String = "emerg_P_Set"
    ''' <summary>
    ''' Battery keys are built as "emerg_Battery_" &amp; n &amp; "_Level" for n = 1 or 2. The number
    ''' sits in the middle, so a StartsWith on "emerg_Battery_" returns both and neither key is a
    ''' prefix of the other.
    ''' </summary>
    Public Const emerg_Battery_1_Level As String = "emerg_Battery_1_Level"
    Public Const emerg_Battery_2_Level As String = "emerg_Battery_2_Level"
    Public Const emerg_Cycle_On As String = "emerg_Cycle_On"
    Public Const emerg_Cycle_Off As String = "emerg_Cycle_Off"
#End Region


#Region "tb_cHistoryEventsRecordData"
    ''' <summary>
    ''' Counted across the class, 43 keys start with "HistoryRecord_", spread over six regions with
    ''' different labels. A StartsWith on that prefix collects events, feed conversion, min/avg/max,
    ''' feeders, heaters and water keys together. A narrower prefix is needed to select one group.
    ''' </summary>
    Public Const HistoryRecord_GrowthDay As String = "HistoryRecord_GrowthDay"
    Public Const HistoryRecord_Time As String = "HistoryRecord_Time"
    Public Const HistoryRecord_Message As String = "HistoryRecord_Message"
#End Region


#Region "tbExtraSystem"
    ''' <summary>
    ''' extra_systems_Start_Time ends in upper-case "Time", while extra_systems_End_time ends in
    ''' lower-case "time". A case-sensitive key built with the same word for both finds only one of
    ''' them.
    ''' </summary>
    Public Const extra_systems_SystemNumber As String = "extra_systems_SystemNumber"
    Public Const extra_systems_Start_Time As String = "extra_systems_Start_Time"
    Public Const extra_systems_End_time As String = "extra_systems_End_time"
    ''' <summary>
    ''' From and To come as pairs for temperature and humidity. "extra_systems_" &amp; "From" or
    ''' "To" &amp; "_" &amp; "Temp" or "Hum" yields all four keys.
    ''' </summary>
    Public Const extra_systems_From_Temp As String = "extra_systems_From_Temp"
    Public Const extra_systems_To_Temp As String = "extra_systems_To_Temp"
    Public Const extra_systems_From_Hum As String = "extra_systems_From_Hum"
    Public Const extra_systems_To_Hum As String = "extra_systems_To_Hum"
    ''' <summary>
    ''' Only On_Sec and Off_Sec have twins in the fogger block. Swapping "extra_systems_" for
    ''' "Foggers_" gives Foggers_On_Sec and Foggers_Off_Sec, while every other suffix here gives a
    ''' string no constant holds.
    ''' </summary>
    Public Const extra_systems_On_Sec As String = "extra_systems_On_Sec"
    Public Const extra_systems_Off_Sec As String = "extra_systems_Off_Sec"
#End Region

#Region "tb_EnvrementalReport"
    ''' <summary>
    ''' The PP_ prefix is shared by this environmental block and the power history block further
    ''' down. A StartsWith on "PP_" returns thirteen keys from the two blocks. "PP_High" and
    ''' "PP_Low" each return two keys: a temperature key and a static pressure key.
    ''' </summary>
    Public Const PP_HighTemperature As String = "PP_HighTemperature"
    Public Const PP_LowTemperature As String = "PP_LowTemperature"
    Public Const PP_LowStaticPressure As String = "PP_LowStaticPressure"
    Public Const PP_HighStaticPressure As String = "PP_HighStaticPressure"
    Public Const PP_AllHouseSensorsFail As String = "PP_AllHouseSensorsFail"
    Public Const PP_Aux As String = "PP_Aux"
#End Region

#Region "tbFanCapacityData"
    ''' <summary>
    ''' Both fan capacity keys start with "FanCapacity_AirCapacityData_", and a StartsWith on that
    ''' text returns exactly these two.
    ''' </summary>
    Public Const FanCapacity_AirCapacityData_DeviceID As String = "FanCapacity_AirCapacityData_DeviceID"
    Public Const FanCapacity_AirCapacityData_AirCapacity As String = "FanCapacity_AirCapacityData_AirCapacity"
#End Region

#Region "tb_FeedCalibration"
    ''' <summary>
    ''' feed_calibration_sensor is a prefix of feed_calibration_sensor_no, so a StartsWith on it
    ''' returns two keys. The four suffixes match those of water_calibration_, and replacing "feed"
    ''' with "water" gives the matching key in every case.
    ''' </summary>
    Public Const feed_calibration_sensor As String = "feed_calibration_sensor"
    Public Const feed_calibration_sensor_no As String = "feed_calibration_sensor_no"
    Public Const feed_calibration_method As String = "feed_calibration_method"
    Public Const feed_calibration_factor As String = "feed_calibration_factor"
#End Region

#Region "tbFeedConversion"
    ''' <summary>
    ''' Although the region label speaks of feed conversion, these keys use the HistoryRecord_
    ''' prefix. A StartsWith on "HistoryRecord_Feed" returns thirteen keys: FeedConversion,
    ''' FeedPerBird, FeederTotal and the ten Feeder_ keys. HistoryRecord_DailyFeed and
    ''' HistoryRecord_DailyWater both start with "HistoryRecord_Daily".
    ''' </summary>
    Public Const HistoryRecord_BirdWeight As String = "HistoryRecord_BirdWeight"
    Public Const HistoryRecord_DailyFeed As String = "HistoryRecord_DailyFeed"
    Public Const HistoryRecord_FeedConversion As String = "HistoryRecord_FeedConversion"
#End Region

#Region "TB_FEED_DRINK_DATA"
    ''' <summary>
    ''' Across this block and the SysPar_FeedAndDrink block, ten keys start with "FeedDrink_".
    ''' "FeedDrink_" &amp; "Feeder" or "Drink" &amp; "LineLift" builds the two lift keys here. The
    ''' SysPar block writes feeder and drinker in lower case with underscores, so the same builder
    ''' does not produce those.
    ''' </summary>
    Public Const FeedDrink_Day As String = "FeedDrink_Day"
    ''' <summary>
    ''' FeedDrink_WinPos is a different key from FeedDrink_windowpos in the SysPar_FeedAndDrink
    ''' block. Neither string matches the other in any letter case.
    ''' </summary>
    Public Const FeedDrink_WinPos As String = "FeedDrink_WinPos"
    Public Const FeedDrink_FeederLineLift As String = "FeedDrink_FeederLineLift"
    Public Const FeedDrink_DrinkLineLift As String = "FeedDrink_DrinkLineLift"
#End Region

#Region "tb_FeedInventoryData"
    ''' <summary>
    ''' A StartsWith on "FeedInventory_Data_" returns five keys, the Date key and data 1 to 4. It
    ''' does not reach the Sys_NewFeedInventory_ keys, which carry text before "FeedInventory".
    ''' </summary>
    Public Const FeedInventory_Data_Date As String = "FeedInventory_Data_Date"
    ''' <summary>
    ''' Feed inventory data keys run from 1 to 4, next to a single Date key.
    ''' </summary>
    Public Const FeedInventory_Data_1 As String = "FeedInventory_Data_1"
    Public Const FeedInventory_Data_2 As String = "FeedInventory_Data_2"
    Public Const FeedInventory_Data_3 As String = "FeedInventory_Data_3"
    Public Const FeedInventory_Data_4 As String = "FeedInventory_Data_4"
#End Region

#Region "TB_FOGGERS"
    ''' <summary>
    ''' Foggers_StartTime and Foggers_EndTime have no inner underscore, unlike the extra_systems_
    ''' time keys. The SysPar_Fogs_ keys form a separate family that a StartsWith on "Foggers_" does
    ''' not reach.
    ''' </summary>
    Public Const Foggers_Day As String = "Foggers_Day"
    Public Const Foggers_StartTime As String = "Foggers_StartTime"
    Public Const Foggers_EndTime As String = "Foggers_EndTime"
    Public Const Foggers_TempAboveTun As String = "Foggers_TempAboveTun"
    Public Const Foggers_HumBelow As String = "Foggers_HumBelow"
    Public Const Foggers_On_Sec As String = "Foggers_On_Sec"
    Public Const Foggers_Off_Sec As String = "Foggers_Off_Sec"
#End Region

#Region "GlobalSetting"
    ''' <summary>
    ''' Each of the four GlobalSetting_ keys is unique after the prefix, and none is a prefix of
    ''' another.
    ''' </summary>
    Public Const GlobalSetting_ScaleMode As String = "GlobalSetting_ScaleMode"
    Public Const GlobalSetting_UniformityRange As String = "GlobalSetting_UniformityRange"
    Public Const GlobalSetting_CurveSelector As String = "GlobalSetting_CurveSelector"
    Public Const GlobalSetting_WeighOnFeed As String = "GlobalSetting_WeighOnFeed"
#End Region

#Region "TBGoldPlugData - GOLD Plugs"
    ''' <summary>
    ''' A StartsWith on "GoldPlug_Setting" returns both SettingNo and Settings, so compare whole
    ''' strings to pick one.
    ''' </summary>
    Public Const GoldPlug_SettingNo As String = "GoldPlug_SettingNo"
    Public Const GoldPlug_Settings As String = "GoldPlug_Settings"
    Public Const GoldPlug_Date As String = "GoldPlug_Date"
    Public Const GoldPlug_Time As String = "GoldPlug_Time"
#End Region

#Region "tbGrowthDayData"
    ''' <summary>
    ''' Six keys elsewhere end in "_GrowthDay": the HistoryRecord_, HistoryRecord_Heaters_,
    ''' QueueRecord_, HistoryMortality_, HistoryScales_ and SystemMessage_ keys.
    ''' GrowthDay_ControllerGrowthDay is not among them, because no underscore comes right before
    ''' its "GrowthDay".
    ''' </summary>
    Public Const GrowthDay_FlockNumber As String = "GrowthDay_FlockNumber"
    Public Const GrowthDay_ControllerGrowthDay As String = "GrowthDay_ControllerGrowthDay"
    Public Const GrowthDay_NewFlock As String = "GrowthDay_NewFlock"
#End Region

#Region "TB_HardwareChecklistData"

    ''' <summary>
    ''' Four hardware families use different prefixes and casing: hardware_checklist_,
    ''' HardwareInstallation_, SysHardwareChecklist_ and HardwareChecklist_. A key from one family
    ''' never matches another.
    ''' </summary>
    Public Const hardware_checklist_sensors As String = "hardware_checklist_sensors"
    ''' <summary>
    ''' hardware_checklist_box and hardware_checklist_slot differ from HardwareChecklist_Box and
    ''' HardwareChecklist_Slot by the underscore between the two words, not only by case. Even a
    ''' case-insensitive comparison treats them as different keys.
    ''' </summary>
    Public Const hardware_checklist_box As String = "hardware_checklist_box"
    Public Const hardware_checklist_slot As String = "hardware_checklist_slot"
    Public Const hardware_checklist_status As String = "hardware_checklist_status"
    Public Const hardware_checklist_channels As String = "hardware_checklist_channels"
#End Region

#Region "HardwareInstallation"
    ''' <summary>
    ''' A StartsWith on "HardwareInstallation_Card" returns CardNo, CardBox and CardSlot. The
    ''' Uninstall key falls outside that match.
    ''' </summary>
    Public Const HardwareInstallation_CardNo As String = "HardwareInstallation_CardNo"
    Public Const HardwareInstallation_CardBox As String = "HardwareInstallation_CardBox"
    Public Const HardwareInstallation_CardSlot As String = "HardwareInstallation_CardSlot"
    Public Const HardwareInstallation_Uninstall As String = "HardwareInstallation_Uninstall"
#End Region

#Region "TB_ALARMS_HISTORY_DATA"
    ''' <summary>
    ''' The three HistoryAlarms_ keys share their suffixes with ActiveAlarm_Day, ActiveAlarm_Time
    ''' and ActiveAlarm_Message.
    ''' </summary>
    Public Const HistoryAlarms_Day As String = "HistoryAlarms_Day"
    Public Const HistoryAlarms_Time As String = "HistoryAlarms_Time"
    Public Const HistoryAlarms_Message As String = "HistoryAlarms_Message"
#End Region

#Region "tbHistoryRecordPerRecording"
    ''' <summary>
    ''' HistoryRecord_ keys are spread over several regions. Each string appears only once in the
    ''' class.
    ''' </summary>
    Public Const HistoryRecord_MinimumValue As String = "HistoryRecord_MinimumValue"
    ''' <summary>
    ''' HistoryRecord_AverageValue and QueueRecord_AverageValue are the two keys ending in
    ''' "_AverageValue". The minimum and maximum keys pair the same way.
    ''' </summary>
    Public Const HistoryRecord_AverageValue As String = "HistoryRecord_AverageValue"
    Public Const HistoryRecord_MaximumValue As String = "HistoryRecord_MaximumValue"
#End Region

#Region "TB_HitoryEggRoomData"
    ''' <summary>
    ''' "HistoryEggRoom_" &amp; "Temp" or "Hum" &amp; "Min", "Avg" or "Max" yields all six
    ''' measurement keys; for example Hum with Max gives HistoryEggRoom_HumMax. The record
    ''' min/avg/max keys above spell the words out in full, so the same suffixes do not carry over
    ''' to them.
    ''' </summary>
    Public Const HistoryEggRoom_Day As String = "HistoryEggRoom_Day"
    Public Const HistoryEggRoom_TempMin As String = "HistoryEggRoom_TempMin"
    Public Const HistoryEggRoom_TempAvg As String = "HistoryEggRoom_TempAvg"
    Public Const HistoryEggRoom_TempMax As String = "HistoryEggRoom_TempMax"
    Public Const HistoryEggRoom_HumMin As String = "HistoryEggRoom_HumMin"
    Public Const HistoryEggRoom_HumAvg As String = "HistoryEggRoom_HumAvg"
    Public Const HistoryEggRoom_HumMax As String = "HistoryEggRoom_HumMax"
#End Region

#Region "tb_HistoryEggBelt"
    Public Const HistoryEggBelt_Day As String = "HistoryEggBelt_Day"
    ''' <summary>
    ''' Egg belt keys run from 1 to 4.
    ''' </summary>
    Public Const HistoryEggBelt_1 As String = "HistoryEggBelt_1"
    ''' <summary>
    ''' A StartsWith on "HistoryEggBelt_" returns five keys, the Day key included. Single-digit belt
    ''' numbers mean no belt key is a prefix of another.
    ''' </summary>
    Public Const HistoryEggBelt_2 As String = "HistoryEggBelt_2"
    Public Const HistoryEggBelt_3 As String = "HistoryEggBelt_3"
    Public Const HistoryEggBelt_4 As String = "HistoryEggBelt_4"
#End Region

#Region "tbHistoryFeedConversionData"
    ''' <summary>
    ''' A StartsWith on "HistoryRecord_Feeder" without a trailing underscore also returns
    ''' HistoryRecord_FeederTotal, eleven keys in all. With "HistoryRecord_Feeder_" it returns the
    ''' ten numbered ones. "HistoryRecord_Change" returns twelve: ChangeTotal, the ten ChangeFeeder_
    ''' keys and ChangeWater.
    ''' </summary>
    Public Const HistoryRecord_State As String = "HistoryRecord_State"
    Public Const HistoryRecord_FeederTotal As String = "HistoryRecord_FeederTotal"
    Public Const HistoryRecord_ChangeTotal As String = "HistoryRecord_ChangeTotal"
    Public Const HistoryRecord_FeedPerBird As String = "HistoryRecord_FeedPerBird"
    ''' <summary>
    ''' Feeder keys run from 1 to 10, each paired with its ChangeFeeder key. "HistoryRecord_Feeder_"
    ''' &amp; 11 has no constant, so a loop that builds keys from a number must stop at 10.
    ''' </summary>
    Public Const HistoryRecord_Feeder_1 As String = "HistoryRecord_Feeder_1"
    Public Const HistoryRecord_ChangeFeeder_1 As String = "HistoryRecord_ChangeFeeder_1"
    ''' <summary>
    ''' For n = 2, "HistoryRecord_Feeder_" &amp; n and "HistoryRecord_ChangeFeeder_" &amp; n give
    ''' this line and the next. The ChangeFeeder keys do not start with "HistoryRecord_Feeder", so a
    ''' feeder prefix match never returns them.
    ''' </summary>
    Public Const HistoryRecord_Feeder_2 As String = "HistoryRecord_Feeder_2"
    Public Const HistoryRecord_ChangeFeeder_2 As String = "HistoryRecord_ChangeFeeder_2"
    Public Const HistoryRecord_Feeder_3 As String = "HistoryRecord_Feeder_3"
    Public Const HistoryRecord_ChangeFeeder_3 As String = "HistoryRecord_ChangeFeeder_3"
    Public Const HistoryRecord_Feeder_4 As String = "HistoryRecord_Feeder_4"
    Public Const HistoryRecord_ChangeFeeder_4 As String = "HistoryRecord_ChangeFeeder_4"
    Public Const HistoryRecord_Feeder_5 As String = "HistoryRecord_Feeder_5"
    Public Const HistoryRecord_ChangeFeeder_5 As String = "HistoryRecord_ChangeFeeder_5"
    Public Const HistoryRecord_Feeder_6 As String = "HistoryRecord_Feeder_6"
    Public Const HistoryRecord_ChangeFeeder_6 As String = "HistoryRecord_ChangeFeeder_6"
    Public Const HistoryRecord_Feeder_7 As String = "HistoryRecord_Feeder_7"
    Public Const HistoryRecord_ChangeFeeder_7 As String = "HistoryRecord_ChangeFeeder_7"
    Public Const HistoryRecord_Feeder_8 As String = "HistoryRecord_Feeder_8"
    Public Const HistoryRecord_ChangeFeeder_8 As String = "HistoryRecord_ChangeFeeder_8"
    Public Const HistoryRecord_Feeder_9 As String = "HistoryRecord_Feeder_9"
    Public Const HistoryRecord_ChangeFeeder_9 As String = "HistoryRecord_ChangeFeeder_9"
    ''' <summary>
    ''' "HistoryRecord_Feeder_1" is a prefix of "HistoryRecord_Feeder_10", and the same holds for
    ''' ChangeFeeder_1 and ChangeFeeder_10. A StartsWith lookup on the feeder 1 key returns two
    ''' entries, not one. Compare whole strings when selecting a single feeder.
    ''' </summary>
    Public Const HistoryRecord_Feeder_10 As String = "HistoryRecord_Feeder_10"
    Public Const HistoryRecord_ChangeFeeder_10 As String = "HistoryRecord_ChangeFeeder_10"
#End Region

#Region "tbHistoryHeaters"
    ''' <summary>
    ''' A StartsWith on "HistoryRecord_Heaters_" returns exactly these two keys. Both also match the
    ''' broader HistoryRecord_ prefix.
    ''' </summary>
    Public Const HistoryRecord_Heaters_GrowthDay As String = "HistoryRecord_Heaters_GrowthDay"
    Public Const HistoryRecord_Heaters_HeaterDevice As String = "HistoryRecord_Heaters_HeaterDevice"
#End Region

#Region "tbHistoryQueueData"
    ''' <summary>
    ''' QueueRecord_ min, average and max keys are separate from the HistoryRecord_ keys with the
    ''' same suffixes.
    ''' </summary>
    Public Const QueueRecord_GrowthDay As String = "QueueRecord_GrowthDay"
    ''' <summary>
    ''' A StartsWith on "QueueRecord_" returns six keys: these four and the LowDevice and HighDevice
    ''' keys in the second block under the same label.
    ''' </summary>
    Public Const QueueRecord_MinimumValue As String = "QueueRecord_MinimumValue"
    Public Const QueueRecord_AverageValue As String = "QueueRecord_AverageValue"
    Public Const QueueRecord_MaximumValue As String = "QueueRecord_MaximumValue"
#End Region

#Region "tb_HistoryRecordMortality"
    ''' <summary>
    ''' All fifteen combinations of Female, Male or Total with Percent, Total, Mortality, Culled or
    ''' Update exist as "HistoryMortality_" &amp; group &amp; measure; Total with Total gives
    ''' HistoryMortality_TotalTotal. A StartsWith on "HistoryMortality_Male" returns the five male
    ''' keys only, since the female keys have F right after the underscore.
    ''' </summary>
    Public Const HistoryMortality_GrowthDay As String = "HistoryMortality_GrowthDay"
    Public Const HistoryMortality_FemalePercent As String = "HistoryMortality_FemalePercent"
    Public Const HistoryMortality_MalePercent As String = "HistoryMortality_MalePercent"
    Public Const HistoryMortality_TotalPercent As String = "HistoryMortality_TotalPercent"
    Public Const HistoryMortality_FemaleTotal As String = "HistoryMortality_FemaleTotal"
    Public Const HistoryMortality_MaleTotal As String = "HistoryMortality_MaleTotal"
    Public Const HistoryMortality_TotalTotal As String = "HistoryMortality_TotalTotal"
    ''' <summary>
    ''' A case-sensitive Contains("Male") misses the female keys, since "Female" holds "male" in
    ''' lower case. A case-insensitive Contains("male") returns both sets.
    ''' </summary>
    Public Const HistoryMortality_FemaleMortality As String = "HistoryMortality_FemaleMortality"
    Public Const HistoryMortality_MaleMortality As String = "HistoryMortality_MaleMortality"
    Public Const HistoryMortality_TotalMortality As String = "HistoryMortality_TotalMortality"
    Public Const HistoryMortality_FemaleCulled As String = "HistoryMortality_FemaleCulled"
    Public Const HistoryMortality_MaleCulled As String = "HistoryMortality_MaleCulled"
    Public Const HistoryMortality_TotalCulled As String = "HistoryMortality_TotalCulled"
    Public Const HistoryMortality_FemaleUpdate As String = "HistoryMortality_FemaleUpdate"
    Public Const HistoryMortality_MaleUpdate As String = "HistoryMortality_MaleUpdate"
    Public Const HistoryMortality_TotalUpdate As String = "HistoryMortality_TotalUpdate"
#End Region

#Region "tb_HistoryPowerPoet"
    ''' <summary>
    ''' PP_Heaters_Total, PP_Fans_Total, PP_Light_Total, PP_Other_Total and PP_DPower_Total are the
    ''' five keys ending in "_Total". A StartsWith on "PP_DPower_" returns the Total and Change
    ''' pair.
    ''' </summary>
    Public Const PP_Day As String = "PP_Day"
    Public Const PP_Heaters_Total As String = "PP_Heaters_Total"
    Public Const PP_Fans_Total As String = "PP_Fans_Total"
    Public Const PP_Light_Total As String = "PP_Light_Total"
    Public Const PP_Other_Total As String = "PP_Other_Total"
    Public Const PP_DPower_Total As String = "PP_DPower_Total"
    Public Const PP_DPower_Change As String = "PP_DPower_Change"
#End Region

#Region "tbHistoryQueueData"
    ''' <summary>
    ''' Second block under this region label; its keys add to the QueueRecord_ set above.
    ''' </summary>
    Public Const QueueRecord_LowDevice As String = "QueueRecord_LowDevice"
    ''' <summary>
    ''' These two keys are the only QueueRecord_ keys ending in "Device". A StartsWith on
    ''' "QueueRecord_" across both blocks under this label returns six keys.
    ''' </summary>
    Public Const QueueRecord_HighDevice As String = "QueueRecord_HighDevice"

#End Region

#Region "tbHistoryScalesData"
    ''' <summary>
    ''' Counted here, 31 keys start with "HistoryScales_": the GrowthDay key and five groups of six
    ''' measures each. A StartsWith on "HistoryScales_Common_" returns six keys.
    ''' </summary>
    Public Const HistoryScales_GrowthDay As String = "HistoryScales_GrowthDay"

    Public Const HistoryScales_Common_Weight As String = "HistoryScales_Common_Weight"
    Public Const HistoryScales_Common_DailyGain As String = "HistoryScales_Common_DailyGain"
    Public Const HistoryScales_Common_NumOfWeights As String = "HistoryScales_Common_NumOfWeights"
    Public Const HistoryScales_Common_StandardDev As String = "HistoryScales_Common_StandardDev"
    Public Const HistoryScales_Common_Uniformity As String = "HistoryScales_Common_Uniformity"
    Public Const HistoryScales_Common_CV As String = "HistoryScales_Common_CV"

    ''' <summary>
    ''' The five scale groups do not follow one naming pattern. "HistoryScales_" &amp; "Female2"
    ''' &amp; "_Weight" gives the key two blocks down, while the first female group needs
    ''' "Scale1Female1" in the middle. Each group carries the same six suffixes: Weight, DailyGain,
    ''' NumOfWeights, StandardDev, Uniformity and CV.
    ''' </summary>
    Public Const HistoryScales_Scale1Female1_Weight As String = "HistoryScales_Scale1Female1_Weight"
    Public Const HistoryScales_Scale1Female1_DailyGain As String = "HistoryScales_Scale1Female1_DailyGain"
    Public Const HistoryScales_Scale1Female1_NumOfWeights As String = "HistoryScales_Scale1Female1_NumOfWeights"
    Public Const HistoryScales_Scale1Female1_StandardDev As String = "HistoryScales_Scale1Female1_StandardDev"
    Public Const HistoryScales_Scale1Female1_Uniformity As String = "HistoryScales_Scale1Female1_Uniformity"
    Public Const HistoryScales_Scale1Female1_CV As String = "HistoryScales_Scale1Female1_CV"

    ''' <summary>
    ''' A StartsWith on "HistoryScales_Scale" returns the twelve keys of the Scale1Female1 and
    ''' Scale2Male1 groups. "HistoryScales_Male" returns only the Male2 group, because the
    ''' Scale2Male1 keys begin with "Scale".
    ''' </summary>
    Public Const HistoryScales_Scale2Male1_Weight As String = "HistoryScales_Scale2Male1_Weight"
    Public Const HistoryScales_Scale2Male1_DailyGain As String = "HistoryScales_Scale2Male1_DailyGain"
    Public Const HistoryScales_Scale2Male1_NumOfWeights As String = "HistoryScales_Scale2Male1_NumOfWeights"
    Public Const HistoryScales_Scale2Male1_StandardDev As String = "HistoryScales_Scale2Male1_StandardDev"
    Public Const HistoryScales_Scale2Male1_Uniformity As String = "HistoryScales_Scale2Male1_Uniformity"
    Public Const HistoryScales_Scale2Male1_CV As String = "HistoryScales_Scale2Male1_CV"

    ''' <summary>
    ''' A StartsWith on "HistoryScales_Female" returns the six Female2 keys. A case-insensitive
    ''' Contains("male") would return all four sexed groups, 24 keys.
    ''' </summary>
    Public Const HistoryScales_Female2_Weight As String = "HistoryScales_Female2_Weight"
    Public Const HistoryScales_Female2_DailyGain As String = "HistoryScales_Female2_DailyGain"
    Public Const HistoryScales_Female2_NumOfWeights As String = "HistoryScales_Female2_NumOfWeights"
    Public Const HistoryScales_Female2_StandardDev As String = "HistoryScales_Female2_StandardDev"
    Public Const HistoryScales_Female2_Uniformity As String = "HistoryScales_Female2_Uniformity"
    Public Const HistoryScales_Female2_CV As String = "HistoryScales_Female2_CV"

    Public Const HistoryScales_Male2_Weight As String = "HistoryScales_Male2_Weight"
    Public Const HistoryScales_Male2_DailyGain As String = "HistoryScales_Male2_DailyGain"
    Public Const HistoryScales_Male2_NumOfWeights As String = "HistoryScales_Male2_NumOfWeights"
    Public Const HistoryScales_Male2_StandardDev As String = "HistoryScales_Male2_StandardDev"
    Public Const HistoryScales_Male2_Uniformity As String = "HistoryScales_Male2_Uniformity"
    Public Const HistoryScales_Male2_CV As String = "HistoryScales_Male2_CV"
#End Region

#Region "tbHistoryViewItemData"
    ''' <summary>
    ''' HistoryViewItem_ and HistoryViewSettings_ share their suffixes but not their prefixes, so
    ''' the six strings are all distinct.
    ''' </summary>
    Public Const HistoryViewItem_GROWTH_DAY As String = "HistoryViewItem_GROWTH_DAY"
    ''' <summary>
    ''' GROWTH_DAY and HISTORY_TIME are upper case with underscores here and in the settings block.
    ''' A case-sensitive lookup of a mixed-case form such as "HistoryViewItem_History_Time" finds
    ''' nothing.
    ''' </summary>
    Public Const HistoryViewItem_HISTORY_TIME As String = "HistoryViewItem_HISTORY_TIME"
    Public Const HistoryViewItem_Template As String = "HistoryViewItem_Template"
#End Region

#Region "TBHistoryViewSettingsDataData"
    Public Const HistoryViewSettings_GROWTH_DAY As String = "HistoryViewSettings_GROWTH_DAY"
    Public Const HistoryViewSettings_HISTORY_TIME As String = "HistoryViewSettings_HISTORY_TIME"
    Public Const HistoryViewSettings_Template As String = "HistoryViewSettings_Template"
#End Region

#Region "tb_HistoryWaterData"
    ''' <summary>
    ''' "HistoryRecord_" &amp; "Water" or "Feed" &amp; "PerBird" yields an existing key in both
    ''' cases. A StartsWith on "HistoryRecord_Total" returns TotalDrink and TotalWater.
    ''' </summary>
    Public Const HistoryRecord_TotalDrink As String = "HistoryRecord_TotalDrink"
    Public Const HistoryRecord_WaterPerBird As String = "HistoryRecord_WaterPerBird"
    Public Const HistoryRecord_DailyWater As String = "HistoryRecord_DailyWater"
    Public Const HistoryRecord_ChangeWater As String = "HistoryRecord_ChangeWater"
    Public Const HistoryRecord_TotalWater As String = "HistoryRecord_TotalWater"
    Public Const HistoryRecord_Cooling As String = "HistoryRecord_Cooling"
    Public Const HistoryRecord_Fogger As String = "HistoryRecord_Fogger"
    Public Const HistoryRecord_Flushing As String = "HistoryRecord_Flushing"
#End Region

#Region "HK_AirStatus_TBLData "
    ''' <summary>
    ''' "HK_AirStatus" is itself a key and also the prefix of every HK_AirStatus_ key, including the
    ''' four in the next block. A prefix match on it finds eleven keys.
    ''' </summary>
    Public Const HK_AirStatus As String = "HK_AirStatus"
    ''' <summary>
    ''' Counting the key itself, an ordinal StartsWith on "HK_AirStatus" returns ten keys, six in
    ''' this block and four in the next. A StartsWith on "HK_AirStatus_Cycle" returns the CycleOn
    ''' and CycleOff pair.
    ''' </summary>
    Public Const HK_AirStatus_Level As String = "HK_AirStatus_Level"
    Public Const HK_AirStatus_CycleOn As String = "HK_AirStatus_CycleOn"
    Public Const HK_AirStatus_CycleOff As String = "HK_AirStatus_CycleOff"
    Public Const HK_AirStatus_TotalAir As String = "HK_AirStatus_TotalAir"
    Public Const HK_AirStatus_Air_WGT As String = "HK_AirStatus_Air_WGT"
#End Region

#Region "tbHK_AnalogOutput"
    ''' <summary>
    ''' These keys continue the HK_AirStatus_ family although the region label differs.
    ''' </summary>
    Public Const HK_AirStatus_InsideTemp As String = "HK_AirStatus_InsideTemp"
    ''' <summary>
    ''' Five keys in the class end in "_OutsideTemp": this one, HK_Natural_OutsideTemp,
    ''' HK_TempAndHumidity_OutsideTemp, SysPar_Hum_OutsideTemp and SysPar_CO2_OutsideTemp. An
    ''' EndsWith match on that text returns all five.
    ''' </summary>
    Public Const HK_AirStatus_OutsideTemp As String = "HK_AirStatus_OutsideTemp"
    Public Const HK_AirStatus_Humidity As String = "HK_AirStatus_Humidity"
    Public Const HK_AirStatus_Wight As String = "HK_AirStatus_Wight"
#End Region

#Region "HK_Analog_Outputs"
    ''' <summary>
    ''' These four keys use the segment "AnalogOutoput". A StartsWith on "HK_AnalogOutput" matches
    ''' none of them, and "HK_AnalogOutoput_" returns all four.
    ''' </summary>
    Public Const HK_AnalogOutoput_Number As String = "HK_AnalogOutoput_Number"
    Public Const HK_AnalogOutoput_Function As String = "HK_AnalogOutoput_Function"
    Public Const HK_AnalogOutoput_Output As String = "HK_AnalogOutoput_Output"
    Public Const HK_AnalogOutoput_Volt As String = "HK_AnalogOutoput_Volt"
#End Region

#Region "TEMPERATURE_CURVE_DATA"
    ''' <summary>
    ''' Fifteen keys start with "HK_Curve_". Among TemperatureCurve_ keys, only FloorHeat1 and
    ''' FloorHeat2 share a suffix with them, so swapping one prefix for the other gives an existing
    ''' key for those two only.
    ''' </summary>
    Public Const HK_Curve_TargetTemp As String = "HK_Curve_TargetTemp"
    Public Const HK_Curve_HeatTemp As String = "HK_Curve_HeatTemp"
    Public Const HK_Curve_FloorHeat1 As String = "HK_Curve_FloorHeat1"
    Public Const HK_Curve_FloorHeat2 As String = "HK_Curve_FloorHeat2"
    ''' <summary>
    ''' A StartsWith on "HK_Curve_Target" returns TargetTemp and TargetStatPress, so compare whole
    ''' strings to pick one.
    ''' </summary>
    Public Const HK_Curve_TunnelTemp As String = "HK_Curve_TunnelTemp"
    ''' <summary>
    ''' HK_Curve_LowAlarmTenp and HK_Curve_LowAlarmTemp are two different strings and so two
    ''' different keys. A lookup with one never returns data stored under the other.
    ''' </summary>
    Public Const HK_Curve_LowAlarmTenp As String = "HK_Curve_LowAlarmTenp"
    ''' <summary>
    ''' Both high alarm keys begin with "HK_Curve_Hight". A StartsWith on "HK_Curve_High" or on
    ''' "HK_Curve_Hight" returns the same two keys.
    ''' </summary>
    Public Const HK_Curve_HightAlarmTemp As String = "HK_Curve_HightAlarmTemp"
    Public Const HK_Curve_HightTunnelAlarmTemp As String = "HK_Curve_HightTunnelAlarmTemp"
    Public Const HK_Curve_TargetStatPress As String = "HK_Curve_TargetStatPress"
    ''' <summary>
    ''' MinimumLevel and MaximumLevel differ from CurtainMinimum and CurtainMaximum in word order. A
    ''' StartsWith on "HK_Curve_Curtain" returns the curtain pair only.
    ''' </summary>
    Public Const HK_Curve_MinimumLevel As String = "HK_Curve_MinimumLevel"
    Public Const HK_Curve_MaximumLevel As String = "HK_Curve_MaximumLevel"
    Public Const HK_Curve_CurtainMinimum As String = "HK_Curve_CurtainMinimum"
    Public Const HK_Curve_CurtainMaximum As String = "HK_Curve_CurtainMaximum"
    Public Const HK_Curve_SetTemp As String = "HK_Curve_SetTemp"
    ''' <summary>
    ''' Separate key from HK_Curve_LowAlarmTenp above; the two strings do not match.
    ''' </summary>
    Public Const HK_Curve_LowAlarmTemp As String = "HK_Curve_LowAlarmTemp"
#End Region

#Region "HK_Egg_Room"
    ''' <summary>
    ''' HK_EggRoom_Hum is a prefix of HK_EggRoom_Humidifier, so a StartsWith on it returns two keys.
    ''' Select the humidity reading by comparing whole strings.
    ''' </summary>
    Public Const HK_EggRoom_Temperature As String = "HK_EggRoom_Temperature"
    Public Const HK_EggRoom_Hum As String = "HK_EggRoom_Hum"

    Public Const HK_EggRoom_HeatTemp As String = "HK_EggRoom_HeatTemp"
    Public Const HK_EggRoom_Fan1Temp As String = "HK_EggRoom_Fan1Temp"
    Public Const HK_EggRoom_Fan2Temp As String = "HK_EggRoom_Fan2Temp"
    Public Const HK_EggRoom_CoolTemp As String = "HK_EggRoom_CoolTemp"
    Public Const HK_EggRoom_Humidifier As String = "HK_EggRoom_Humidifier"
#End Region

#Region "HK_Egg_Counter_TBLData"
    ''' <summary>
    ''' Neither counter key shares a prefix beyond "HK_" with any other key. Each is found only by
    ''' its own full string.
    ''' </summary>
    Public Const HK_EggCounter As String = "HK_EggCounter"
    Public Const HK_TotalEggs As String = "HK_TotalEggs"
#End Region


#Region "HK_Zone_Inlet_Position"
    ''' <summary>
    ''' A StartsWith on "HK_ZoneInletPosition_" returns these four keys and none of the
    ''' SysPar_ZoneInlet_ keys.
    ''' </summary>
    Public Const HK_ZoneInletPosition_Func As String = "HK_ZoneInletPosition_Func"
    Public Const HK_ZoneInletPosition_Target As String = "HK_ZoneInletPosition_Target"
    Public Const HK_ZoneInletPosition_Pos As String = "HK_ZoneInletPosition_Pos"
    Public Const HK_ZoneInletPosition_Steps As String = "HK_ZoneInletPosition_Steps"

#End Region

#Region "HK_LIGHT_DATA"
    Public Const HK_Light_Signal As String = "HK_Light_Signal"
    Public Const HK_Light_Spike As String = "HK_Light_Spike"
    Public Const HK_Light_Natural As String = "HK_Light_Natural"
    Public Const HK_Light_Table As String = "HK_Light_Table"
#End Region

#Region "HK_NaturalVentilationData"
    ''' <summary>
    ''' Sixteen keys start with "HK_Natural_". A StartsWith on "HK_Natural_Between" returns seven:
    ''' BetweenGrowthDays and three From/To pairs built as "HK_Natural_Between" &amp; "InsideTemp",
    ''' "OutsideTemp" or "WindSpeed" &amp; "From" or "To". "HK_Natural_Wind" returns WindSpeed and
    ''' WindDirect.
    ''' </summary>
    Public Const HK_Natural_WindSpeed As String = "HK_Natural_WindSpeed"
    Public Const HK_Natural_WindDirect As String = "HK_Natural_WindDirect"
    Public Const HK_Natural_OutsideTemp As String = "HK_Natural_OutsideTemp"
    Public Const HK_Natural_AvrTemp As String = "HK_Natural_AvrTemp"
    Public Const HK_Natural_TargetTemp As String = "HK_Natural_TargetTemp"
    ''' <summary>
    ''' A StartsWith on "HK_Natural_Humidity" returns the In and Out pair.
    ''' </summary>
    Public Const HK_Natural_Rain As String = "HK_Natural_Rain"
    Public Const HK_Natural_HumidityIn As String = "HK_Natural_HumidityIn"
    Public Const HK_Natural_HumidityOut As String = "HK_Natural_HumidityOut"
    Public Const HK_Natural_BetweenGrowthDays As String = "HK_Natural_BetweenGrowthDays"
    Public Const HK_Natural_TimeFrame As String = "HK_Natural_TimeFrame"
    Public Const HK_Natural_BetweenInsideTempFrom As String = "HK_Natural_BetweenInsideTempFrom"
    Public Const HK_Natural_BetweenInsideTempTo As String = "HK_Natural_BetweenInsideTempTo"
    Public Const HK_Natural_BetweenOutsideTempFrom As String = "HK_Natural_BetweenOutsideTempFrom"
    Public Const HK_Natural_BetweenOutsideTempTo As String = "HK_Natural_BetweenOutsideTempTo"
    Public Const HK_Natural_BetweenWindSpeedFrom As String = "HK_Natural_BetweenWindSpeedFrom"
    Public Const HK_Natural_BetweenWindSpeedTo As String = "HK_Natural_BetweenWindSpeedTo"
#End Region

#Region "HK_NaturalCurtain_data"
    ''' <summary>
    ''' These curtain keys have nothing between "HK_" and the field word, so a StartsWith on
    ''' "HK_Natural" misses them. "HK_Step" &amp; "Open" or "Close" &amp; "Temp" or "Pos" yields all
    ''' four step keys.
    ''' </summary>
    Public Const HK_CurrentPosition As String = "HK_CurrentPosition"
    Public Const HK_NextStep As String = "HK_NextStep"
    Public Const HK_StepOpenTemp As String = "HK_StepOpenTemp"
    Public Const HK_StepOpenPos As String = "HK_StepOpenPos"
    Public Const HK_StepCloseTemp As String = "HK_StepCloseTemp"
    Public Const HK_StepClosePos As String = "HK_StepClosePos"
    ''' <summary>
    ''' HK_MinCurtPos and HK_MaxCurtPos differ from HK_Curve_CurtainMinimum and
    ''' HK_Curve_CurtainMaximum. A lookup with one pair never returns data stored under the other.
    ''' </summary>
    Public Const HK_MinCurtPos As String = "HK_MinCurtPos"
    Public Const HK_MaxCurtPos As String = "HK_MaxCurtPos"
    Public Const HK_WindInfluence As String = "HK_WindInfluence"
#End Region

#Region "TempAndHumidityData"
    ''' <summary>
    ''' Fourteen keys start with "HK_TempAndHumidity_". The brood keys put the digit first, as
    ''' "HK_TempAndHumidity_" &amp; n &amp; "BroodTemp" for n from 1 to 3. A StartsWith on
    ''' "HK_TempAndHumidity_Outside" returns OutsideTemp and OutsideHum.
    ''' </summary>
    Public Const HK_TempAndHumidity_AvrTemp As String = "HK_TempAndHumidity_AvrTemp"
    Public Const HK_TempAndHumidity_OutsideTemp As String = "HK_TempAndHumidity_OutsideTemp"
    Public Const HK_TempAndHumidity_AtticTemp As String = "HK_TempAndHumidity_AtticTemp"
    Public Const HK_TempAndHumidity_TunnelTemp As String = "HK_TempAndHumidity_TunnelTemp"
    Public Const HK_TempAndHumidity_WindChillTemp As String = "HK_TempAndHumidity_WindChillTemp"
    Public Const HK_TempAndHumidity_FullHouseTemp As String = "HK_TempAndHumidity_FullHouseTemp"
    Public Const HK_TempAndHumidity_1BroodTemp As String = "HK_TempAndHumidity_1BroodTemp"
    Public Const HK_TempAndHumidity_2BroodTemp As String = "HK_TempAndHumidity_2BroodTemp"
    Public Const HK_TempAndHumidity_3BroodTemp As String = "HK_TempAndHumidity_3BroodTemp"
    Public Const HK_TempAndHumidity_CO2Level As String = "HK_TempAndHumidity_CO2Level"
    ''' <summary>
    ''' HK_TempAndHumidity_InsideHum1 is a prefix of HK_TempAndHumidity_InsideHum12. A StartsWith on
    ''' the first returns both, so compare whole strings to select one.
    ''' </summary>
    Public Const HK_TempAndHumidity_InsideHum1 As String = "HK_TempAndHumidity_InsideHum1"
    Public Const HK_TempAndHumidity_InsideHum12 As String = "HK_TempAndHumidity_InsideHum12"
    Public Const HK_TempAndHumidity_OutsideHum As String = "HK_TempAndHumidity_OutsideHum"
    Public Const HK_TempAndHumidity_AmmoniaLevel As String = "HK_TempAndHumidity_AmmoniaLevel"
#End Region

#Region "HouseDimensionsData"
    ''' <summary>
    ''' HouseDimensions_Height and HouseDimensions_WallHeight both end in "Height", and an EndsWith
    ''' on that text returns both.
    ''' </summary>
    Public Const HouseDimensions_Height As String = "HouseDimensions_Height"
    Public Const HouseDimensions_WallHeight As String = "HouseDimensions_WallHeight"
    Public Const HouseDimensions_Width As String = "HouseDimensions_Width"
    Public Const HouseDimensions_TotalArea As String = "HouseDimensions_TotalArea"
#End Region

#Region "Humidity_Factor"
    ''' <summary>
    ''' The commercial set below uses the extra "comm" segment, so its keys stay distinct from
    ''' these.
    ''' </summary>
    Public Const humidity_factor_sensor As String = "humidity_factor_sensor"
    ''' <summary>
    ''' A StartsWith on "humidity_factor_" returns six keys, because the commercial keys begin with
    ''' that same text before "comm_". Use "humidity_factor_comm_" to select the commercial set
    ''' alone.
    ''' </summary>
    Public Const humidity_factor_hum As String = "humidity_factor_hum"
    Public Const humidity_factor_factor As String = "humidity_factor_factor"
#End Region

#Region "humidity_factor_commercial"
    Public Const humidity_factor_comm_sensor As String = "humidity_factor_comm_sensor"
    Public Const humidity_factor_comm_hum As String = "humidity_factor_comm_hum"
    Public Const humidity_factor_comm_factor As String = "humidity_factor_comm_factor"
#End Region

#Region "TB_HUMIDITY_TREATMENT_DATA"
    ''' <summary>
    ''' Day, Delay and Duration match the ammonia and CO2 treatment suffixes, while Target stands
    ''' where those blocks have StartVal and StopVal. The vent key here is spelled Vent_Change with
    ''' an inner underscore.
    ''' </summary>
    Public Const HumidityTreatment_Day As String = "HumidityTreatment_Day"
    Public Const HumidityTreatment_Target As String = "HumidityTreatment_Target"
    Public Const HumidityTreatment_Delay As String = "HumidityTreatment_Delay"
    Public Const HumidityTreatment_Duration As String = "HumidityTreatment_Duration"
    Public Const HumidityTreatment_Vent_Change As String = "HumidityTreatment_Vent_Change"
#End Region

#Region "tbLevelCompleteInfoData"
    ''' <summary>
    ''' A StartsWith on "LevelCompleteInfo_Level" returns five keys: LevelNumber, the on and off
    ''' seconds, LevelTotalCapacity and LevelDiffTemperature.
    ''' </summary>
    Public Const LevelCompleteInfo_LevelNumber As String = "LevelCompleteInfo_LevelNumber"
    Public Const LevelCompleteInfo_LevelOnSeconds As String = "LevelCompleteInfo_LevelOnSeconds"
    Public Const LevelCompleteInfo_LevelOffSeconds As String = "LevelCompleteInfo_LevelOffSeconds"
    Public Const LevelCompleteInfo_LevelTotalCapacity As String = "LevelCompleteInfo_LevelTotalCapacity"
    Public Const LevelCompleteInfo_LevelDiffTemperature As String = "LevelCompleteInfo_LevelDiffTemperature"
    ''' <summary>
    ''' Four keys end in "_IsTunnelLevel": this one and those under SpeedFanLevels_, StirFanLevels_
    ''' and VentAndCurtainLevelsBro_. Swapping LevelCompleteInfo_ for SpeedFanLevels_ also works for
    ''' ExhaustFanDevice and TunnelFanDevice.
    ''' </summary>
    Public Const LevelCompleteInfo_IsTunnelLevel As String = "LevelCompleteInfo_IsTunnelLevel"
    Public Const LevelCompleteInfo_ExhaustFanDevice As String = "LevelCompleteInfo_ExhaustFanDevice"
    Public Const LevelCompleteInfo_TunnelFanDevice As String = "LevelCompleteInfo_TunnelFanDevice"
#End Region

#Region "TB_LIGHT_PER_DAY_DATA"
    ''' <summary>
    ''' LightForFeedDays_ and LightForNoFeedDaysNew_ take the same four suffixes, so either prefix
    ''' &amp; "Day", "FromTime", "LightDevice" or "LightDimmerDevice" gives an existing key. A
    ''' StartsWith on "LightFor" returns all eight.
    ''' </summary>
    Public Const LightForFeedDays_Day As String = "LightForFeedDays_Day"
    Public Const LightForFeedDays_FromTime As String = "LightForFeedDays_FromTime"
    Public Const LightForFeedDays_LightDevice As String = "LightForFeedDays_LightDevice"
    Public Const LightForFeedDays_LightDimmerDevice As String = "LightForFeedDays_LightDimmerDevice"
#End Region

#Region "TB_LIGHT_PER_DAY_No_Feed_DATA"
    Public Const LightForNoFeedDaysNew_Day As String = "LightForNoFeedDaysNew_Day"
    Public Const LightForNoFeedDaysNew_FromTime As String = "LightForNoFeedDaysNew_FromTime"
    Public Const LightForNoFeedDaysNew_LightDevice As String = "LightForNoFeedDaysNew_LightDevice"
    Public Const LightForNoFeedDaysNew_LightDimmerDevice As String = "LightForNoFeedDaysNew_LightDimmerDevice"
#End Region

#Region "HK_Light"
    ''' <summary>
    ''' "HK_Light" is also the start of HK_Light_Signal, HK_Light_Spike, HK_Light_Natural,
    ''' HK_Light_Table, HK_Light_Relay, HK_Light_Target and HK_Light_Current. A prefix match on it
    ''' finds eight keys.
    ''' </summary>
    Public Const HK_Light As String = "HK_Light"
    Public Const HK_Light_Relay As String = "HK_Light_Relay"
    Public Const HK_Light_Target As String = "HK_Light_Target"
    Public Const HK_Light_Current As String = "HK_Light_Current"
#End Region

#Region "MinimumVentTimerData"
    ''' <summary>
    ''' MinimumVentTimer_ and the MinimumVentTime_ keys further down share "MinimumVentTime" as a
    ''' start. A StartsWith on that text returns eight keys, and only with the trailing "r_" or "_"
    ''' does it split them into three and five.
    ''' </summary>
    Public Const MinimumVentTimer_Day As String = "MinimumVentTimer_Day"
    Public Const MinimumVentTimer_On As String = "MinimumVentTimer_On"
    Public Const MinimumVentTimer_Off As String = "MinimumVentTimer_Off"
#End Region

#Region "Min_Max_Level_By_Age_TBLData"
    ''' <summary>
    ''' This block uses From where the broiler blocks use Day. A case-insensitive StartsWith on
    ''' "min_max_level_b" returns thirteen keys from the bt, bd, bdc and bs blocks. MinMaxLevel_bw_
    ''' has no underscores between the words and is not included.
    ''' </summary>
    Public Const Min_Max_Level_bt_From As String = "Min_Max_Level_bt_From"
    Public Const Min_Max_Level_bt_min As String = "Min_Max_Level_bt_min"
    Public Const Min_Max_Level_bt_max As String = "Min_Max_Level_bt_max"
#End Region

#Region "min_max_level_by_age_broiler_data"
    ''' <summary>
    ''' "min_max_level_bd" is a prefix of the bdc keys, so a StartsWith on it returns six keys. Add
    ''' the trailing underscore, "min_max_level_bd_", to get the three keys of this block alone.
    ''' </summary>
    Public Const min_max_level_bd_Day As String = "min_max_level_bd_Day"
    Public Const min_max_level_bd_min As String = "min_max_level_bd_min"
    Public Const min_max_level_bd_max As String = "min_max_level_bd_max"
#End Region

#Region "min_max_level_by_age_broiler_by_diff_data"
    Public Const min_max_level_bdc_Day As String = "min_max_level_bdc_Day"
    Public Const min_max_level_bdc_min As String = "min_max_level_bdc_min"
    Public Const min_max_level_bdc_max As String = "min_max_level_bdc_max"

#End Region

#Region "min_max_level_by_age_broiler_by_settings_data"
    ''' <summary>
    ''' The bs block has four keys, and both cold_min and min end in "_min". A lookup by that ending
    ''' here returns two keys.
    ''' </summary>
    Public Const min_max_level_bs_Day As String = "min_max_level_bs_Day"
    Public Const min_max_level_bs_cold_min As String = "min_max_level_bs_cold_min"
    Public Const min_max_level_bs_min As String = "min_max_level_bs_min"
    Public Const min_max_level_bs_max As String = "min_max_level_bs_max"
#End Region

#Region "TBminmaxlogicbyweightdata"
    ''' <summary>
    ''' A StartsWith on "MinMaxLevel_bw_MinAirPerKg" returns the Cold, Between and Warm keys. A
    ''' case-sensitive StartsWith on "MinMaxLevel_bw_min" returns one key, while a case-insensitive
    ''' one returns four.
    ''' </summary>
    Public Const MinMaxLevel_bw_Day As String = "MinMaxLevel_bw_Day"
    Public Const MinMaxLevel_bw_min As String = "MinMaxLevel_bw_min"
    Public Const MinMaxLevel_bw_MinAirPerKgCold As String = "MinMaxLevel_bw_MinAirPerKgCold"
    Public Const MinMaxLevel_bw_MinAirPerKgBetween As String = "MinMaxLevel_bw_MinAirPerKgBetween"
    Public Const MinMaxLevel_bw_MinAirPerKgWarm As String = "MinMaxLevel_bw_MinAirPerKgWarm"
    Public Const MinMaxLevel_bw_max As String = "MinMaxLevel_bw_max"
#End Region

#Region "Natural_Program_TBLData"
    ''' <summary>
    ''' Eighteen keys start with "NaturalProgram_", nine under NATURAL_CONDITIONS_ and nine under
    ''' NATURAL_OPERATIONS_. The two inner segments are upper case, so a mixed-case prefix built
    ''' from words does not match under case-sensitive comparison.
    ''' </summary>
    Public Const NaturalProgram_NATURAL_CONDITIONS_From_Day As String = "NaturalProgram_NATURAL_CONDITIONS_From_Day"
    Public Const NaturalProgram_NATURAL_CONDITIONS_To_Day As String = "NaturalProgram_NATURAL_CONDITIONS_To_Day"
    ''' <summary>
    ''' This key and the unprefixed From_Time further down both end in "From_Time", and an EndsWith
    ''' on that text returns both. To_Time and the To_Time key here pair the same way.
    ''' </summary>
    Public Const NaturalProgram_NATURAL_CONDITIONS_From_Time As String = "NaturalProgram_NATURAL_CONDITIONS_From_Time"
    Public Const NaturalProgram_NATURAL_CONDITIONS_To_Time As String = "NaturalProgram_NATURAL_CONDITIONS_To_Time"
    Public Const NaturalProgram_NATURAL_CONDITIONS_Low_Out_Temp_Target_Diff As String = "NaturalProgram_NATURAL_CONDITIONS_Low_Out_Temp_Target_Diff"
    Public Const NaturalProgram_NATURAL_CONDITIONS_High_Out_Temp_Target_Diff As String = "NaturalProgram_NATURAL_CONDITIONS_High_Out_Temp_Target_Diff"
    Public Const NaturalProgram_NATURAL_CONDITIONS_Min_Wind_Speed_to_Enter As String = "NaturalProgram_NATURAL_CONDITIONS_Min_Wind_Speed_to_Enter"
    Public Const NaturalProgram_NATURAL_CONDITIONS_Max_Wind_Speed_to_Exit As String = "NaturalProgram_NATURAL_CONDITIONS_Max_Wind_Speed_to_Exit"
    Public Const NaturalProgram_NATURAL_CONDITIONS_Min_Speed_For_Tunnel_Temp As String = "NaturalProgram_NATURAL_CONDITIONS_Min_Speed_For_Tunnel_Temp"
    Public Const NaturalProgram_NATURAL_OPERATIONS_Low_Temp_Target_Diff As String = "NaturalProgram_NATURAL_OPERATIONS_Low_Temp_Target_Diff"
    Public Const NaturalProgram_NATURAL_OPERATIONS_High_Temp_Target_Diff As String = "NaturalProgram_NATURAL_OPERATIONS_High_Temp_Target_Diff"
    Public Const NaturalProgram_NATURAL_OPERATIONS_Step_size As String = "NaturalProgram_NATURAL_OPERATIONS_Step_size"
    Public Const NaturalProgram_NATURAL_OPERATIONS_Stage_Delay As String = "NaturalProgram_NATURAL_OPERATIONS_Stage_Delay"
    ''' <summary>
    ''' Three keys end in "Min_Curtain_Position": this one and its From_Day and To_Day variants two
    ''' lines down. An EndsWith match on that text returns all three.
    ''' </summary>
    Public Const NaturalProgram_NATURAL_OPERATIONS_Min_Curtain_Position As String = "NaturalProgram_NATURAL_OPERATIONS_Min_Curtain_Position"
    Public Const NaturalProgram_NATURAL_OPERATIONS_From_Day_Min_Curtain_Position As String = "NaturalProgram_NATURAL_OPERATIONS_From_Day_Min_Curtain_Position"
    Public Const NaturalProgram_NATURAL_OPERATIONS_To_Day_Min_Curtain_Position As String = "NaturalProgram_NATURAL_OPERATIONS_To_Day_Min_Curtain_Position"
    Public Const NaturalProgram_NATURAL_OPERATIONS_Max_Curtain_Position As String = "NaturalProgram_NATURAL_OPERATIONS_Max_Curtain_Position"
    Public Const NaturalProgram_NATURAL_OPERATIONS_Wind_Rain_Effect As String = "NaturalProgram_NATURAL_OPERATIONS_Wind_Rain_Effect"
#End Region

#Region "NippleFlush"
    ''' <summary>
    ''' NippleFlush_ keys do not start like the Sys_NippleFlush_Template_ keys, so a StartsWith on
    ''' "NippleFlush_" returns these three only.
    ''' </summary>
    Public Const NippleFlush_StartTime As String = "NippleFlush_StartTime"
    Public Const NippleFlush_OnTime As String = "NippleFlush_OnTime"
    Public Const NippleFlush_Status As String = "NippleFlush_Status"
#End Region

#Region "OwnerPasswordData"
    ''' <summary>
    ''' OwnerPassword and VisitorPassword are whole keys with no prefix. The user entries take the
    ''' UsersPaswwords_ stem plus a number, so no single prefix match covers all seven.
    ''' </summary>
    Public Const OwnerPassword As String = "OwnerPassword"
    ''' <summary>
    ''' Five numbered user entries beside one owner and one visitor entry. The strings are field
    ''' names for these entries and contain no password.
    ''' </summary>
    Public Const UsersPaswwords_1 As String = "UsersPaswwords_1"
    Public Const UsersPaswwords_2 As String = "UsersPaswwords_2"
    Public Const UsersPaswwords_3 As String = "UsersPaswwords_3"
    Public Const UsersPaswwords_4 As String = "UsersPaswwords_4"
    Public Const UsersPaswwords_5 As String = "UsersPaswwords_5"
    Public Const VisitorPassword As String = "VisitorPassword"
#End Region

#Region "tb_PressureCalibration"
    ''' <summary>
    ''' These keys are lower case and start with "pressure_", so a StartsWith on "pressure_" returns
    ''' these two and none of the StaticPressure_ keys.
    ''' </summary>
    Public Const pressure_ad As String = "pressure_ad"
    Public Const pressure_count As String = "pressure_count"
#End Region

#Region "tbRelayCurrentBaseData"
    ''' <summary>
    ''' RelayCurrentBase_Function is a prefix of RelayCurrentBase_FunctionNo, so a StartsWith on it
    ''' returns both. Min, Nominal and Max share no common start beyond the prefix.
    ''' </summary>
    Public Const RelayCurrentBase_RelayNumber As String = "RelayCurrentBase_RelayNumber"
    Public Const RelayCurrentBase_Function As String = "RelayCurrentBase_Function"
    Public Const RelayCurrentBase_FunctionNo As String = "RelayCurrentBase_FunctionNo"
    Public Const RelayCurrentBase_Min As String = "RelayCurrentBase_Min"
    Public Const RelayCurrentBase_Nominal As String = "RelayCurrentBase_Nominal"
    Public Const RelayCurrentBase_Max As String = "RelayCurrentBase_Max"
    Public Const RelayCurrentBase_Voltage As String = "RelayCurrentBase_Voltage"
    Public Const RelayCurrentBase_Alarm As String = "RelayCurrentBase_Alarm"
#End Region

#Region "RelayLayout"
    ''' <summary>
    ''' RelayLayout_Device is a prefix of RelayLayout_DeviceNo. SysRelayLayout_IsAcDc starts with
    ''' "Sys", so a StartsWith on "RelayLayout_" does not reach it, while a Contains match does.
    ''' </summary>
    Public Const RelayLayout_RelayNo As String = "RelayLayout_RelayNo"
    Public Const RelayLayout_Device As String = "RelayLayout_Device"
    Public Const RelayLayout_DeviceNo As String = "RelayLayout_DeviceNo"
    Public Const RelayLayout_NormallyClose As String = "RelayLayout_NormallyClose"
#End Region

#Region "RL_Test"
    ''' <summary>
    ''' A StartsWith on "RelayTest_Current" returns three keys, and "RelayTest_Relay" returns
    ''' RelayNumber and RelayCardType. RelayTest_RelayNumber and RelayCurrentBase_RelayNumber share
    ''' their suffix, so swapping the prefix converts between them.
    ''' </summary>
    Public Const RelayTest_ExtBoxNumber As String = "RelayTest_ExtBoxNumber"
    Public Const RelayTest_RelayNumber As String = "RelayTest_RelayNumber"
    Public Const RelayTest_DeviceName As String = "RelayTest_DeviceName"
    Public Const RelayTest_RelayCardType As String = "RelayTest_RelayCardType"
    Public Const RelayTest_CurrentVal As String = "RelayTest_CurrentVal"
    Public Const RelayTest_CurrentMinVal As String = "RelayTest_CurrentMinVal"
    Public Const RelayTest_CurrentMaxVal As String = "RelayTest_CurrentMaxVal"
    Public Const RelayTest_OnOffState As String = "RelayTest_OnOffState"
    Public Const RelayTest_SwitchAutoManualState As String = "RelayTest_SwitchAutoManualState"
    Public Const RelayTest_IsNC As String = "RelayTest_IsNC"
#End Region

#Region "ScaleLayoutSettings_tbl"
    ''' <summary>
    ''' The three ScaleLayout_ keys share no start beyond the prefix. Each is found only by its full
    ''' string.
    ''' </summary>
    Public Const ScaleLayout_Chanel As String = "ScaleLayout_Chanel"
    Public Const ScaleLayout_Function As String = "ScaleLayout_Function"
    Public Const ScaleLayout_No As String = "ScaleLayout_No"
#End Region

#Region "tb_cScaleTest"
    ''' <summary>
    ''' These keys are lower case with underscores, like the sensor test keys. A StartsWith on
    ''' "scale_test_" returns these four.
    ''' </summary>
    Public Const scale_test_type As String = "scale_test_type"
    Public Const scale_test_weight As String = "scale_test_weight"
    Public Const scale_test_ad As String = "scale_test_ad"
    Public Const scale_test_status As String = "scale_test_status"
#End Region

#Region "SerialCommSettings_tbl"
    ''' <summary>
    ''' Channel keys are built as "Serial_Channel_" &amp; letter for A to D. A StartsWith on
    ''' "Serial_" returns six keys.
    ''' </summary>
    Public Const Serial_Baud_Rate As String = "Serial_Baud_Rate"
    Public Const Serial_Identity As String = "Serial_Identity"
    Public Const Serial_Channel_A As String = "Serial_Channel_A"
    Public Const Serial_Channel_B As String = "Serial_Channel_B"
    Public Const Serial_Channel_C As String = "Serial_Channel_C"
    Public Const Serial_Channel_D As String = "Serial_Channel_D"
#End Region

#Region "TBSetUpData"
    ''' <summary>
    ''' All thirteen Setup_ keys end in "Row", and no other key in the class does. Stripping
    ''' "Setup_" and "Row" leaves the middle word; for example, Setup_TunnelRow gives "Tunnel".
    ''' </summary>
    Public Const Setup_VentilationModeRow As String = "Setup_VentilationModeRow"
    Public Const Setup_StaticPressureUnitRow As String = "Setup_StaticPressureUnitRow"
    Public Const Setup_FanAirCapacityUnitRow As String = "Setup_FanAirCapacityUnitRow"
    Public Const Setup_TemperatureUnitRow As String = "Setup_TemperatureUnitRow"
    Public Const Setup_WindSpeedRow As String = "Setup_WindSpeedRow"
    Public Const Setup_GrowingZoneRow As String = "Setup_GrowingZoneRow"
    Public Const Setup_LengthUnitRow As String = "Setup_LengthUnitRow"
    Public Const Setup_MinimumVentRow As String = "Setup_MinimumVentRow"
    Public Const Setup_WeightUnitRow As String = "Setup_WeightUnitRow"
    Public Const Setup_NaturalVentilationRow As String = "Setup_NaturalVentilationRow"
    Public Const Setup_TunnelRow As String = "Setup_TunnelRow"
    Public Const Setup_FeedAreaRow As String = "Setup_FeedAreaRow"
    Public Const Setup_HistoryResolutionRow As String = "Setup_HistoryResolutionRow"
#End Region

#Region "tb_SiloSettings"
    Public Const SiloSetting_MinFillWeight As String = "SiloSetting_MinFillWeight"
    Public Const SiloSetting_FillDetectionWeight As String = "SiloSetting_FillDetectionWeight"
    Public Const SiloSetting_ResumeTime As String = "SiloSetting_ResumeTime"
#End Region

#Region "SpeedFanProgrammeBro_tbl"
    ''' <summary>
    ''' SpeedFanLevels_ keys take IsTunnelLevel, TunnelFanDevice and ExhaustFanDevice as suffixes,
    ''' the same as LevelCompleteInfo_. Swapping the prefix converts between the two for those
    ''' three.
    ''' </summary>
    Public Const SpeedFanLevels_Level As String = "SpeedFanLevels_Level"
    Public Const SpeedFanLevels_Press As String = "SpeedFanLevels_Press"
    ''' <summary>
    ''' These two keys use the TemperatureCurve_ prefix although they sit among SpeedFanLevels keys.
    ''' They differ from HK_Curve_FloorHeat1 and HK_Curve_FloorHeat2.
    ''' </summary>
    Public Const TemperatureCurve_FloorHeat1 As String = "TemperatureCurve_FloorHeat1"
    Public Const TemperatureCurve_FloorHeat2 As String = "TemperatureCurve_FloorHeat2"
    Public Const SpeedFanLevels_IsTunnelLevel As String = "SpeedFanLevels_IsTunnelLevel"
    Public Const SpeedFanLevels_VariableSpeedFanDevice As String = "SpeedFanLevels_VariableSpeedFanDevice"
    Public Const SpeedFanLevels_TunnelFanDevice As String = "SpeedFanLevels_TunnelFanDevice"
    Public Const SpeedFanLevels_ExhaustFanDevice As String = "SpeedFanLevels_ExhaustFanDevice"
#End Region

#Region "TBVARSPEEDFandata"
    ''' <summary>
    ''' The three VarSpeedFan_ keys share no start beyond the prefix. VarSpeedFan_Max and
    ''' MaxFanSpeedOutput are different strings.
    ''' </summary>
    Public Const VarSpeedFan_VarFan As String = "VarSpeedFan_VarFan"
    Public Const VarSpeedFan_Min As String = "VarSpeedFan_Min"
    Public Const VarSpeedFan_Max As String = "VarSpeedFan_Max"
#End Region

#Region "TB_STATIC_PRESSURE_BY_TEMP_MINIMUM_VENT_DATA"
    ''' <summary>
    ''' Four keys here start with "StaticPressure_MinimumVent_". The fifth, two lines down, starts
    ''' with lower-case "static_pressure_", so a case-sensitive StartsWith on the first prefix
    ''' returns four keys, not five.
    ''' </summary>
    Public Const StaticPressure_MinimumVent_Low_Temp As String = "StaticPressure_MinimumVent_Low_Temp"
    Public Const StaticPressure_MinimumVent_High_Temp As String = "StaticPressure_MinimumVent_High_Temp"
    Public Const StaticPressure_MinimumVent_Low_Alarm As String = "StaticPressure_MinimumVent_Low_Alarm"
    Public Const StaticPressure_MinimumVent_High_Alarm As String = "StaticPressure_MinimumVent_High_Alarm"
    ''' <summary>
    ''' This key ends in "Banb", while the tunnel block ends its matching key in "Band".
    ''' "StaticPressure_" &amp; mode &amp; "_Band" does not yield this string.
    ''' </summary>
    Public Const static_pressure_MinimumVent_Banb As String = "static_pressure_MinimumVent_Banb"
#End Region

#Region "TB_STATIC_PRESSURE_BY_TEMP_TUNNEL_VENT_DATA"
    ''' <summary>
    ''' Swapping "MinimumVent" for "TunnelVent" gives an existing key for Low_Temp, Low_Alarm and
    ''' High_Alarm. High_Temp has no tunnel twin.
    ''' </summary>
    Public Const StaticPressure_TunnelVent_Low_Temp As String = "StaticPressure_TunnelVent_Low_Temp"
    Public Const StaticPressure_TunnelVent_Low_Alarm As String = "StaticPressure_TunnelVent_Low_Alarm"
    Public Const StaticPressure_TunnelVent_High_Alarm As String = "StaticPressure_TunnelVent_High_Alarm"
    Public Const StaticPressure_TunnelVent_Band As String = "StaticPressure_TunnelVent_Band"
#End Region

#Region "Static_Pressure_Attic_Ventilation"
    ''' <summary>
    ''' The attic keys here and the attic pressure settings keys later are separate strings.
    ''' </summary>
    Public Const StaticPressure_Attic_TargetPressure As String = "StaticPressure_Attic_TargetPressure"
    ''' <summary>
    ''' Four keys in the class start with "StaticPressure_Attic_": these two and the Low and High
    ''' pressure settings keys.
    ''' </summary>
    Public Const StaticPressure_Attic_Band As String = "StaticPressure_Attic_Band"
#End Region

#Region "TB_STATIC_PRESSURE_MINIMUM_VENT_SEVERAL_PRESSURES"
    ''' <summary>
    ''' The underscores differ across these six keys: one after StaticPressure here, two on the next
    ''' line, and two in the middle of the low alarm key. They cannot be assembled from a single
    ''' pattern, so use the constants.
    ''' </summary>
    Public Const StaticPressure_MinVal_First_Low_Pressure As String = "StaticPressure_MinVal_First_Low_Pressure"
    Public Const StaticPressure__MinVal_First_High_Pressure As String = "StaticPressure__MinVal_First_High_Pressure"

    ''' <summary>
    ''' A StartsWith on "StaticPressure__MinVal_", with two underscores, returns four keys. A
    ''' StartsWith on "StaticPressure_MinVal_" returns only the first low pressure key, and the low
    ''' alarm key matches neither.
    ''' </summary>
    Public Const StaticPressure__MinVal_Second_Low_Pressure As String = "StaticPressure__MinVal_Second_Low_Pressure"
    Public Const StaticPressure__MinVal_Second_High_Pressure As String = "StaticPressure__MinVal_Second_High_Pressure"

    Public Const StaticPressure_Low__MinVal_Pressure_Alarm As String = "StaticPressure_Low__MinVal_Pressure_Alarm"
    Public Const StaticPressure__MinVal_High_Pressure_Alarm As String = "StaticPressure__MinVal_High_Pressure_Alarm"
#End Region

#Region "TB_STATIC_PRESSURE_TUNNEL_SEVERAL_PRESSURES"
    ''' <summary>
    ''' StaticPressure_Tun_Low_Pressure is a prefix of StaticPressure_Tun_Low_Pressure_Alarm, so a
    ''' StartsWith on the first returns both; the same holds for the High pair. Compare whole
    ''' strings to select one.
    ''' </summary>
    Public Const StaticPressure_Tun_Low_Pressure As String = "StaticPressure_Tun_Low_Pressure"
    Public Const StaticPressure_Tun_High_Pressure As String = "StaticPressure_Tun_High_Pressure"

    Public Const StaticPressure_Tun_Low_Pressure_Alarm As String = "StaticPressure_Tun_Low_Pressure_Alarm"
    Public Const StaticPressure_Tun_High_Pressure_Alarm As String = "StaticPressure_Tun_High_Pressure_Alarm"
#End Region

#Region "TB_STATIC_PRESSURE_ATTIC_VENTILATION_DATA"
    ''' <summary>
    ''' Both keys end in "_Pressure_Settings". An EndsWith match on that text returns this pair
    ''' only.
    ''' </summary>
    Public Const StaticPressure_Attic_Low_Pressure_Settings As String = "StaticPressure_Attic_Low_Pressure_Settings"
    Public Const StaticPressure_Attic_High_Pressure_Settings As String = "StaticPressure_Attic_High_Pressure_Settings"
#End Region

#Region "SpeedFanProgrammeBro_tbl"
    ''' <summary>
    ''' Second block under this region label. Its StirFanLevels keys do not collide with the
    ''' SpeedFanLevels keys of the first.
    ''' </summary>
    Public Const StirFanLevels_Level As String = "StirFanLevels_Level"
    ''' <summary>
    ''' VariableStirFanDevice, StirFanDevice and AnalogStirFanDevice all end in "StirFanDevice". An
    ''' EndsWith on that text returns all three.
    ''' </summary>
    Public Const StirFanLevels_IsTunnelLevel As String = "StirFanLevels_IsTunnelLevel"
    Public Const StirFanLevels_VariableStirFanDevice As String = "StirFanLevels_VariableStirFanDevice"
    Public Const StirFanLevels_StirFanDevice As String = "StirFanLevels_StirFanDevice"

    Public Const StirFanLevels_AnalogStirFanDevice As String = "StirFanLevels_AnalogStirFanDevice"
#End Region

#Region "tbSTIRFANPROGRAMtbldata"
    ''' <summary>
    ''' The program keys are built as "StirFanProgram_Program_" &amp; letter for A to E, matching
    ''' the five Sys_StirFanProgram_ letter blocks further down. StirFanProgram_FanNo does not match
    ''' the Program_ prefix.
    ''' </summary>
    Public Const StirFanProgram_FanNo As String = "StirFanProgram_FanNo"
    Public Const StirFanProgram_Program_A As String = "StirFanProgram_Program_A"
    Public Const StirFanProgram_Program_B As String = "StirFanProgram_Program_B"
    Public Const StirFanProgram_Program_C As String = "StirFanProgram_Program_C"
    Public Const StirFanProgram_Program_D As String = "StirFanProgram_Program_D"
    Public Const StirFanProgram_Program_E As String = "StirFanProgram_Program_E"
#End Region

#Region "SysPar_Alarm_AdvAlarm"
    ''' <summary>
    ''' This region holds one key, and the key repeats the region label as its value.
    ''' </summary>
    Public Const SysPar_Alarm_AdvAlarm As String = "SysPar_Alarm_AdvAlarm"
#End Region

#Region "SysPar_AnalogOutputs"
    ''' <summary>
    ''' This key carries no SysPar_ prefix although its region label does. A StartsWith on "SysPar_"
    ''' does not return it.
    ''' </summary>
    Public Const MaxFanSpeedOutput As String = "MaxFanSpeedOutput"
#End Region

#Region "SYSPAR_BIRD_CURVE"
    ''' <summary>
    ''' A Contains match on "BirdCurve_" returns four keys: this one and the three BirdCurve_ keys.
    ''' A StartsWith on "BirdCurve_" misses this one.
    ''' </summary>
    Public Const Sys_BirdCurve_FactoryDefault As String = "Sys_BirdCurve_FactoryDefault"
#End Region

#Region "SysPar_MinMaxLevelByWeightSetPointWarm"
    ''' <summary>
    ''' A StartsWith on "SysPar_MinMaxLevelByWeightSetPoint" returns seven keys. Warm, Med and Cold
    ''' differ only in their last word.
    ''' </summary>
    Public Const SysPar_MinMaxLevelByWeightSetPointWarm As String = "SysPar_MinMaxLevelByWeightSetPointWarm"
    Public Const SysPar_MinMaxLevelByWeightSetPointMed As String = "SysPar_MinMaxLevelByWeightSetPointMed"
    Public Const SysPar_MinMaxLevelByWeightSetPointCold As String = "SysPar_MinMaxLevelByWeightSetPointCold"
    Public Const SysPar_MinMaxLevelByWeightSetPointAirChange As String = "SysPar_MinMaxLevelByWeightSetPointAirChange"
    Public Const SysPar_MinMaxLevelByWeightSetPointCycleTime As String = "SysPar_MinMaxLevelByWeightSetPointCycleTime"
    Public Const SysPar_MinMaxLevelByWeightSetPointOnTime As String = "SysPar_MinMaxLevelByWeightSetPointOnTime"
    Public Const SysPar_MinMaxLevelByWeightSetPointOffTime As String = "SysPar_MinMaxLevelByWeightSetPointOffTime"

    ''' <summary>
    ''' A StartsWith on "SysPar_MinMaxLevelByWeightAir" returns AirChangeByHumidity and
    ''' AirPerWeight. SetPointAirChange is not among them, since "SetPoint" comes first in that key.
    ''' </summary>
    Public Const SysPar_MinMaxLevelByWeightAirChangeByHumidity As String = "SysPar_MinMaxLevelByWeightAirChangeByHumidity"
    Public Const SysPar_MinMaxLevelByWeightAirPerWeight As String = "SysPar_MinMaxLevelByWeightAirPerWeight"

#End Region

#Region "sysparCO2Treatment"
    ''' <summary>
    ''' SysPar_CO2_BelowHeat and SysPar_CO2Treatment_BelowHeat are two keys, and so is each other
    ''' near pair between the CO2 blocks.
    ''' </summary>
    Public Const SysPar_CO2_BelowHeat As String = "SysPar_CO2_BelowHeat"
    ''' <summary>
    ''' SysPar_CO2_Treatment is a prefix of SysPar_CO2_TreatmentDeviceNum and of
    ''' SysPar_CO2_TreatmentByHeater. A StartsWith on it returns three keys.
    ''' </summary>
    Public Const SysPar_CO2_Treatment As String = "SysPar_CO2_Treatment"
    Public Const SysPar_CO2_TreatmentDeviceNum As String = "SysPar_CO2_TreatmentDeviceNum"

#End Region

#Region "SYSPAR_AMMONIATREATMENT"
    ''' <summary>
    ''' SysPar_AmmoniaTreatment_ and SysPar_CO2Treatment_ share Delay, Cycle_MinOffTime and
    ''' BelowHeat, so swapping the prefix converts those three. The ammonia Treatment and
    ''' TreatmentDeviceNum keys have CO2 twins only under SysPar_CO2_, not under
    ''' SysPar_CO2Treatment_.
    ''' </summary>
    Public Const SysPar_AmmoniaTreatment_BelowHeat As String = "SysPar_AmmoniaTreatment_BelowHeat"
    Public Const SysPar_AmmoniaTreatment_Treatment As String = "SysPar_AmmoniaTreatment_Treatment"
    Public Const SysPar_AmmoniaTreatment_TreatmentDeviceNum As String = "SysPar_AmmoniaTreatment_TreatmentDeviceNum"
    Public Const SysPar_AmmoniaTreatment_Delay As String = "SysPar_AmmoniaTreatment_Delay"
    Public Const SysPar_AmmoniaTreatment_Cycle_MinOffTime As String = "SysPar_AmmoniaTreatment_Cycle_MinOffTime"

#End Region

#Region "SysPar_CO2Treatment"
    ''' <summary>
    ''' A StartsWith on "SysPar_CO2" returns nine keys: the six SysPar_CO2_ keys and these three.
    ''' </summary>
    Public Const SysPar_CO2Treatment_Delay As String = "SysPar_CO2Treatment_Delay"
    Public Const SysPar_CO2Treatment_Cycle_MinOffTime As String = "SysPar_CO2Treatment_Cycle_MinOffTime"
    Public Const SysPar_CO2Treatment_BelowHeat As String = "SysPar_CO2Treatment_BelowHeat"
#End Region

#Region "SYSPARCOOLPADTIMER"
    ''' <summary>
    ''' Ten keys start with "SysPar_CoolPad_". TempBand and HumBand are shared with SysPar_Fogs_, so
    ''' swapping "CoolPad" for "Fogs" yields those two fogger keys.
    ''' </summary>
    Public Const SysPar_CoolPad_TempBand As String = "SysPar_CoolPad_TempBand"
    Public Const SysPar_CoolPad_HumBand As String = "SysPar_CoolPad_HumBand"
    Public Const SysPar_CoolPad_DifBetCoolPadsStage As String = "SysPar_CoolPad_DifBetCoolPadsStage"

    ''' <summary>
    ''' The unnumbered key is a prefix of the four numbered ones below it. Keys built as this string
    ''' &amp; n exist only for n from 1 to 4.
    ''' </summary>
    Public Const SysPar_CoolPad_MinLvlEnableOper As String = "SysPar_CoolPad_MinLvlEnableOper"
    Public Const SysPar_CoolPad_MinLvlEnableOper1 As String = "SysPar_CoolPad_MinLvlEnableOper1"
    Public Const SysPar_CoolPad_MinLvlEnableOper2 As String = "SysPar_CoolPad_MinLvlEnableOper2"
    Public Const SysPar_CoolPad_MinLvlEnableOper3 As String = "SysPar_CoolPad_MinLvlEnableOper3"
    Public Const SysPar_CoolPad_MinLvlEnableOper4 As String = "SysPar_CoolPad_MinLvlEnableOper4"

    Public Const SysPar_CoolPad_FlushCoolPadAt As String = "SysPar_CoolPad_FlushCoolPadAt"
    Public Const SysPar_CoolPad_CoolPadFlashDur As String = "SysPar_CoolPad_CoolPadFlashDur"

#End Region

#Region "Sys_EggRoom_Setting_Data"
    ''' <summary>
    ''' "Sys_EggRoom_" &amp; "Low" or "High" &amp; "Temp" or "Hum" gives four keys; the fifth,
    ''' Delay, takes no Low or High. These keys start with "Sys_", not "SysPar_".
    ''' </summary>
    Public Const Sys_EggRoom_LowTemp As String = "Sys_EggRoom_LowTemp"
    Public Const Sys_EggRoom_HighTemp As String = "Sys_EggRoom_HighTemp"
    Public Const Sys_EggRoom_LowHum As String = "Sys_EggRoom_LowHum"
    Public Const Sys_EggRoom_HighHum As String = "Sys_EggRoom_HighHum"
    Public Const Sys_EggRoom_Delay As String = "Sys_EggRoom_Delay"
#End Region

#Region "SYSPAREMERGENCYTABLE_TBL"
    ''' <summary>
    ''' A StartsWith on "SysPar_Emergency_MinVent" returns four keys. A StartsWith on
    ''' "SysPar_Emergency_MinVentOnTimeDay" returns two, the DayOne and DayTOne keys, so compare
    ''' whole strings to select one.
    ''' </summary>
    Public Const SysPar_Emergency_DifAboveTgt As String = "SysPar_Emergency_DifAboveTgt"
    Public Const SysPar_Emergency_DifBelowTgt As String = "SysPar_Emergency_DifBelowTgt"
    Public Const SysPar_Emergency_MinVentOnTimeDayOne As String = "SysPar_Emergency_MinVentOnTimeDayOne"
    Public Const SysPar_Emergency_MinVentOffTimeDayOne As String = "SysPar_Emergency_MinVentOffTimeDayOne"
    Public Const SysPar_Emergency_MinVentOnTimeDayTOne As String = "SysPar_Emergency_MinVentOnTimeDayTOne"
    Public Const SysPar_Emergency_MinVentOffTimeDayTOne As String = "SysPar_Emergency_MinVentOffTimeDayTOne"
    Public Const SysPar_Emergency_DelayTimeStartFans As String = "SysPar_Emergency_DelayTimeStartFans"
#End Region

#Region "SysPar_FeedAndDrink"
    ''' <summary>
    ''' Inch and centimetre values have their own keys for each line lift, so both can be stored
    ''' side by side.
    ''' </summary>
    Public Const FeedDrink_windowpos As String = "FeedDrink_windowpos"
    ''' <summary>
    ''' A StartsWith on "FeedDrink_window" returns windowpos and windowtime only.
    ''' </summary>
    Public Const FeedDrink_windowtime As String = "FeedDrink_windowtime"
    Public Const FeedDrink_feeder_linelift_inch As String = "FeedDrink_feeder_linelift_inch"
    Public Const FeedDrink_feeder_linelift_cm As String = "FeedDrink_feeder_linelift_cm"
    Public Const FeedDrink_drinker_linelift_inch As String = "FeedDrink_drinker_linelift_inch"
    Public Const FeedDrink_drinker_linelift_cm As String = "FeedDrink_drinker_linelift_cm"
#End Region

#Region "SysPar_Foggers"
    Public Const SysPar_Fogs_TempBand As String = "SysPar_Fogs_TempBand"
    Public Const SysPar_Fogs_HumBand As String = "SysPar_Fogs_HumBand"
    ''' <summary>
    ''' SysPar_Fogs_MinLvlEnableOper has no numbered siblings, unlike
    ''' SysPar_CoolPad_MinLvlEnableOper. Appending a digit to it gives a string no constant holds.
    ''' </summary>
    Public Const SysPar_Fogs_MinLvlEnableOper As String = "SysPar_Fogs_MinLvlEnableOper"
    Public Const SysPar_Fogs_MaxLvlEnableOper As String = "SysPar_Fogs_MaxLvlEnableOper"
    Public Const SysPar_Fogs_EnableRotation As String = "SysPar_Fogs_EnableRotation"
    Public Const SysPar_Fogs_Fogg_Diff As String = "SysPar_Fogs_Fogg_Diff"
#End Region

#Region "SysParHardwareChecklist_TBl_Data"
    ''' <summary>
    ''' SysHardwareChecklist_ keys start with "Sys", so a StartsWith on "HardwareChecklist_" does
    ''' not return them. Sensors here takes the place of Card in the HardwareChecklist_ block.
    ''' </summary>
    Public Const SysHardwareChecklist_Sensors As String = "SysHardwareChecklist_Sensors"
    Public Const SysHardwareChecklist_Box As String = "SysHardwareChecklist_Box"
    Public Const SysHardwareChecklist_Slot As String = "SysHardwareChecklist_Slot"
    Public Const SysHardwareChecklist_Uninstall As String = "SysHardwareChecklist_Uninstall"

#End Region

#Region "HardwareChecklist"
    ''' <summary>
    ''' A Contains match on "HardwareChecklist_" returns eight keys, these four and the four
    ''' SysHardwareChecklist_ keys, under case-sensitive and case-insensitive comparison alike. The
    ''' lower-case hardware_checklist_ keys have an extra underscore and never match.
    ''' </summary>
    Public Const HardwareChecklist_Card As String = "HardwareChecklist_Card"
    Public Const HardwareChecklist_Box As String = "HardwareChecklist_Box"
    Public Const HardwareChecklist_Slot As String = "HardwareChecklist_Slot"
    Public Const HardwareChecklist_Uninstall As String = "HardwareChecklist_Uninstall"
#End Region

#Region "SpareParHumTreatment"
    ''' <summary>
    ''' Nine keys start with "SysPar_Hum_" across this block and the second SysParHumTreatment
    ''' block. Each SysPar_CO2_ key has a SysPar_Hum_ twin with the same suffix, while Band has no
    ''' CO2 twin.
    ''' </summary>
    Public Const SysPar_Hum_Band As String = "SysPar_Hum_Band"
    Public Const SysPar_Hum_BelowHeat As String = "SysPar_Hum_BelowHeat"
    Public Const SysPar_Hum_Treatment As String = "SysPar_Hum_Treatment"
    Public Const SysPar_Hum_TreatmentDeviceNum As String = "SysPar_Hum_TreatmentDeviceNum"
    Public Const SysPar_Hum_TreatmentByHeater As String = "SysPar_Hum_TreatmentByHeater"
    Public Const SysPar_Hum_OutsideTemp As String = "SysPar_Hum_OutsideTemp"
    Public Const SysPar_Hum_DiffToStop As String = "SysPar_Hum_DiffToStop"
#End Region

#Region "SysParCO2Treatment"
    ''' <summary>
    ''' A StartsWith on "SysPar_CO2_" returns six keys, three here and three in the
    ''' sysparCO2Treatment block.
    ''' </summary>
    Public Const SysPar_CO2_TreatmentByHeater As String = "SysPar_CO2_TreatmentByHeater"
    Public Const SysPar_CO2_OutsideTemp As String = "SysPar_CO2_OutsideTemp"
    Public Const SysPar_CO2_DiffToStop As String = "SysPar_CO2_DiffToStop"
#End Region

#Region "Humidity"
    ''' <summary>
    ''' These Humidity_STD_ keys and the SysPar_Hum_ keys with similar names are separate strings.
    ''' </summary>
    Public Const Humidity_STD_BelowTarget As String = "Humidity_STD_BelowTarget"
    ''' <summary>
    ''' A case-sensitive StartsWith on "Humidity" returns nine keys, these four and the five
    ''' HumidityTreatment_ keys. A case-insensitive one adds the six lower-case humidity_factor_
    ''' keys for fifteen.
    ''' </summary>
    Public Const Humidity_STD_Delay As String = "Humidity_STD_Delay"
    Public Const Humidity_STD_CycleMinOffTime As String = "Humidity_STD_CycleMinOffTime"
    Public Const Humidity_STD_HumidityTreatBelowHeat As String = "Humidity_STD_HumidityTreatBelowHeat"
#End Region

#Region "Light"
    ''' <summary>
    ''' Ten keys start with "SysPar_Light_". A StartsWith on "SysPar_Light_Spike" returns three,
    ''' without AllowSpikingDay. A StartsWith on "SysPar_Light_Sig" also returns three.
    ''' </summary>
    Public Const SysPar_Light_SunriseTime As String = "SysPar_Light_SunriseTime"
    Public Const SysPar_Light_SunsetTime As String = "SysPar_Light_SunsetTime"
    Public Const SysPar_Light_AllowSpikingDay As String = "SysPar_Light_AllowSpikingDay"
    Public Const SysPar_Light_SpikeCycle As String = "SysPar_Light_SpikeCycle"
    Public Const SysPar_Light_SpikeDur As String = "SysPar_Light_SpikeDur"
    Public Const SysPar_Light_SpikeIncAmount As String = "SysPar_Light_SpikeIncAmount"
    Public Const SysPar_Light_SigLight As String = "SysPar_Light_SigLight"
    Public Const SysPar_Light_SigBeforeFeed As String = "SysPar_Light_SigBeforeFeed"
    Public Const SysPar_Light_SigDuringFeed As String = "SysPar_Light_SigDuringFeed"
    Public Const SysPar_Light_SensorActive As String = "SysPar_Light_SensorActive"
#End Region

#Region "MinimumVent"
    ''' <summary>
    ''' This block starts with "MinimumVentTime_", and MinimumVentTimer_ keys do not match that
    ''' prefix, because the r comes before the underscore.
    ''' </summary>
    Public Const MinimumVentTime_RampingEnable As String = "MinimumVentTime_RampingEnable"
    Public Const MinimumVentTime_IncDecreaseTime As String = "MinimumVentTime_IncDecreaseTime"
    Public Const MinimumVentTime_VentChange As String = "MinimumVentTime_VentChange"
    Public Const MinimumVentTime_MinOffTime As String = "MinimumVentTime_MinOffTime"
    Public Const MinimumVentTime_DiffAboveSetToStart As String = "MinimumVentTime_DiffAboveSetToStart"
#End Region

#Region "NaturalEntry"
    ''' <summary>
    ''' The five natural entry keys share no start beyond "SysPar_NaturalEnt_".
    ''' </summary>
    Public Const SysPar_NaturalEnt_EnableNaturaleTun As String = "SysPar_NaturalEnt_EnableNaturaleTun"
    Public Const SysPar_NaturalEnt_WindGustDelayTime As String = "SysPar_NaturalEnt_WindGustDelayTime"
    Public Const SysPar_NaturalEnt_DisableStirFanWSpeed As String = "SysPar_NaturalEnt_DisableStirFanWSpeed"
    Public Const SysPar_NaturalEnt_MinTimeInAnyVentMode As String = "SysPar_NaturalEnt_MinTimeInAnyVentMode"
    Public Const SysPar_NaturalEnt_UseTunNaturalCurt As String = "SysPar_NaturalEnt_UseTunNaturalCurt"
#End Region

#Region "WindRain"
    ''' <summary>
    ''' SysPar_WindRain_LowWindSpeed is a prefix of SysPar_WindRain_LowWindSpeedRain, and the same
    ''' holds for the High pair. A StartsWith on the plain key returns two, so compare whole
    ''' strings.
    ''' </summary>
    Public Const SysPar_WindRain_LowWindSpeed As String = "SysPar_WindRain_LowWindSpeed"
    Public Const SysPar_WindRain_HighWindSpeed As String = "SysPar_WindRain_HighWindSpeed"
    Public Const SysPar_WindRain_LowWindSpeedRain As String = "SysPar_WindRain_LowWindSpeedRain"
    Public Const SysPar_WindRain_HighWindSpeedRain As String = "SysPar_WindRain_HighWindSpeedRain"
#End Region

#Region "New_Feed_Inventory"
    ''' <summary>
    ''' This unnumbered key is also the prefix of the numbered keys _1 to _8 further down. A prefix
    ''' match on it finds nine keys, and a key built from a silo number exists only for 1 to 8.
    ''' </summary>
    Public Const Sys_NewFeedInventory_SiloTemplate As String = "Sys_NewFeedInventory_SiloTemplate"
    ''' <summary>
    ''' Sys_NewFeedInventory_Active_Silo does not start with the SiloTemplate key above it, so the
    ''' prefix match on that key does not return it.
    ''' </summary>
    Public Const Sys_NewFeedInventory_Active_Silo As String = "Sys_NewFeedInventory_Active_Silo"
#End Region

#Region "SystemParameterNippleFlush_tbl"
    ''' <summary>
    ''' The unnumbered Line key and Order sit beside Line_1 to Line_7. Line is a prefix of all seven
    ''' numbered keys, and no constant exists for a line number above 7.
    ''' </summary>
    Public Const Sys_NippleFlush_Template_Line As String = "Sys_NippleFlush_Template_Line"
    ''' <summary>
    ''' A StartsWith on "Sys_NippleFlush_Template_" returns nine keys: Line, Order and the seven
    ''' numbered lines.
    ''' </summary>
    Public Const Sys_NippleFlush_Template_Order As String = "Sys_NippleFlush_Template_Order"
    Public Const Sys_NippleFlush_Template_Line_1 As String = "Sys_NippleFlush_Template_Line_1"
    Public Const Sys_NippleFlush_Template_Line_2 As String = "Sys_NippleFlush_Template_Line_2"
    Public Const Sys_NippleFlush_Template_Line_3 As String = "Sys_NippleFlush_Template_Line_3"
    Public Const Sys_NippleFlush_Template_Line_4 As String = "Sys_NippleFlush_Template_Line_4"
    Public Const Sys_NippleFlush_Template_Line_5 As String = "Sys_NippleFlush_Template_Line_5"
    Public Const Sys_NippleFlush_Template_Line_6 As String = "Sys_NippleFlush_Template_Line_6"
    Public Const Sys_NippleFlush_Template_Line_7 As String = "Sys_NippleFlush_Template_Line_7"
#End Region

#Region "SysRelayLayout_tbl"
    ''' <summary>
    ''' This single key starts with "SysRelayLayout_". Neither the RelayLayout_ keys nor any SysPar_
    ''' prefix match reaches it.
    ''' </summary>
    Public Const SysRelayLayout_IsAcDc As String = "SysRelayLayout_IsAcDc"
#End Region

#Region "SoftMinParameters_tbl"
    ''' <summary>
    ''' The two soft-min keys start with "Sys_SoftMin_", not "SysPar_".
    ''' </summary>
    Public Const Sys_SoftMin_DiffBelowHeat As String = "Sys_SoftMin_DiffBelowHeat"
    Public Const Sys_SoftMin_TempChoice As String = "Sys_SoftMin_TempChoice"
#End Region

#Region "SPParameters"
    ''' <summary>
    ''' Fifteen keys start with "SysPar_SP_": the twelve here and three in the
    ''' SysPar_SP_STD_MinTunLevel block.
    ''' </summary>
    Public Const SysPar_SP_WindGustTime As String = "SysPar_SP_WindGustTime"
    Public Const SysPar_SP_SPressureTunnel As String = "SysPar_SP_SPressureTunnel"
    Public Const SysPar_SP_TransitionalTunnel As String = "SysPar_SP_TransitionalTunnel"
    Public Const SysPar_SP_MinVentUse As String = "SysPar_SP_MinVentUse"
    Public Const SysPar_SP_LowInTemp As String = "SysPar_SP_LowInTemp"
    Public Const SysPar_SP_HighInTemp As String = "SysPar_SP_HighInTemp"
    Public Const SysPar_SP_EmergencySPressureDelay As String = "SysPar_SP_EmergencySPressureDelay"
    Public Const SysPar_SP_CurtPosEmergency As String = "SysPar_SP_CurtPosEmergency"
    ''' <summary>
    ''' A StartsWith on "SysPar_SP_LowSPAlarm" returns the MinV and Tun keys.
    ''' </summary>
    Public Const SysPar_SP_LowSPAlarmMinV As String = "SysPar_SP_LowSPAlarmMinV"
    Public Const SysPar_SP_LowSPAlarmTun As String = "SysPar_SP_LowSPAlarmTun"
    Public Const SysPar_SP_TimeToProduceSPressure As String = "SysPar_SP_TimeToProduceSPressure"
    Public Const SysPar_SP_AtticAdvOpenTime As String = "SysPar_SP_AtticAdvOpenTime"
#End Region

#Region "SysPressure"
    ''' <summary>
    ''' These three strings differ from SysPar_SP_STD_MinTunLevel, SysPar_SP_STD_TRStartFan and
    ''' SysPar_SP_SecondPressureFan further down. Each string is its own key.
    ''' </summary>
    Public Const SysPressure_STD_MinTunLevel As String = "SysPressure_STD_MinTunLevel"
    ''' <summary>
    ''' Replacing "SysPressure_STD_" with "SysPar_SP_STD_" yields the matching SysPar_SP_ key for
    ''' MinTunLevel and TRStartFan. For SecondPressureFan it yields a string no constant holds,
    ''' because the SysPar_SP_ key has no STD_ segment.
    ''' </summary>
    Public Const SysPressure_STD_TRStartFan As String = "SysPressure_STD_TRStartFan"
    Public Const SysPressure_STD_SecondPressureFan As String = "SysPressure_STD_SecondPressureFan"
#End Region

#Region "Sys_SpeedFan_struct"
    ''' <summary>
    ''' Different strings from SysPar_STDVar_Speed_MV_Off and SysPar_STDVar_Speed_MV_Day further
    ''' down.
    ''' </summary>
    Public Const Sys_SpeedFan_struct_MV_Off As String = "Sys_SpeedFan_struct_MV_Off"
    ''' <summary>
    ''' MV_Off and MV_Day are shared with SysPar_STDVar_Speed_. Swapping "Sys_SpeedFan_struct_" for
    ''' "SysPar_STDVar_Speed_" converts both keys.
    ''' </summary>
    Public Const Sys_SpeedFan_struct_MV_Day As String = "Sys_SpeedFan_struct_MV_Day"
#End Region

#Region "Sys_Stir_Fan_Program_A"
    ''' <summary>
    ''' Program A has eight keys. FromLvl, ToLvl, FromTime and ToTime exist under every letter A to
    ''' E, and CycleOnTime, CycleOffTime and StopDurFanOper exist under A, C, D and E. DiffBelowTar
    ''' appears under A only.
    ''' </summary>
    Public Const Sys_StirFanProgram_A_DiffBelowTar As String = "Sys_StirFanProgram_A_DiffBelowTar"
    Public Const Sys_StirFanProgram_A_CycleOnTime As String = "Sys_StirFanProgram_A_CycleOnTime"
    Public Const Sys_StirFanProgram_A_CycleOffTime As String = "Sys_StirFanProgram_A_CycleOffTime"

    Public Const Sys_StirFanProgram_A_FromLvl As String = "Sys_StirFanProgram_A_FromLvl"
    Public Const Sys_StirFanProgram_A_ToLvl As String = "Sys_StirFanProgram_A_ToLvl"

    Public Const Sys_StirFanProgram_A_FromTime As String = "Sys_StirFanProgram_A_FromTime"
    Public Const Sys_StirFanProgram_A_ToTime As String = "Sys_StirFanProgram_A_ToTime"

    Public Const Sys_StirFanProgram_A_StopDurFanOper As String = "Sys_StirFanProgram_A_StopDurFanOper"
#End Region

#Region "Sys_Stir_Fan_Program_B"
    ''' <summary>
    ''' Program B has seven keys. It has the four level and time keys but no cycle or StopDurFanOper
    ''' keys, and its three Operation-related keys appear under no other letter.
    ''' </summary>
    Public Const Sys_StirFanProgram_B_OperAfterEndOfCycle As String = "Sys_StirFanProgram_B_OperAfterEndOfCycle"
    Public Const Sys_StirFanProgram_B_DelForOperation As String = "Sys_StirFanProgram_B_DelForOperation"
    Public Const Sys_StirFanProgram_B_TimeForOperation As String = "Sys_StirFanProgram_B_TimeForOperation"

    Public Const Sys_StirFanProgram_B_FromLvl As String = "Sys_StirFanProgram_B_FromLvl"
    Public Const Sys_StirFanProgram_B_ToLvl As String = "Sys_StirFanProgram_B_ToLvl"

    Public Const Sys_StirFanProgram_B_FromTime As String = "Sys_StirFanProgram_B_FromTime"
    Public Const Sys_StirFanProgram_B_ToTime As String = "Sys_StirFanProgram_B_ToTime"
#End Region

#Region "Sys_Stir_Fan_Program_C"
    ''' <summary>
    ''' Programs C, D and E each have the same twelve suffixes. Swapping the letter converts any key
    ''' between them. DiffBetweenSensorNumber is a prefix of DiffBetweenSensorNumber2, so a
    ''' StartsWith on it returns both.
    ''' </summary>
    Public Const Sys_StirFanProgram_C_TempDiffToOper As String = "Sys_StirFanProgram_C_TempDiffToOper"
    Public Const Sys_StirFanProgram_C_DiffBetweenSensorNumber As String = "Sys_StirFanProgram_C_DiffBetweenSensorNumber"
    Public Const Sys_StirFanProgram_C_DiffBetweenSensorNumber2 As String = "Sys_StirFanProgram_C_DiffBetweenSensorNumber2"
    Public Const Sys_StirFanProgram_C_CycleOnTime As String = "Sys_StirFanProgram_C_CycleOnTime"
    Public Const Sys_StirFanProgram_C_CycleOffTime As String = "Sys_StirFanProgram_C_CycleOffTime"

    Public Const Sys_StirFanProgram_C_FromLvl As String = "Sys_StirFanProgram_C_FromLvl"
    Public Const Sys_StirFanProgram_C_ToLvl As String = "Sys_StirFanProgram_C_ToLvl"

    Public Const Sys_StirFanProgram_C_FromTime As String = "Sys_StirFanProgram_C_FromTime"
    Public Const Sys_StirFanProgram_C_ToTime As String = "Sys_StirFanProgram_C_ToTime"

    Public Const Sys_StirFanProgram_C_StopDurFanOper As String = "Sys_StirFanProgram_C_StopDurFanOper"
    Public Const Sys_StirFanProgram_C_MinVarStirFanSpd As String = "Sys_StirFanProgram_C_MinVarStirFanSpd"
    Public Const Sys_StirFanProgram_C_MaxVarStirFanSpd As String = "Sys_StirFanProgram_C_MaxVarStirFanSpd"
#End Region

#Region "CStirFanProgramD"
    ''' <summary>
    ''' The region label here differs from the other four, but the keys follow the same
    ''' "Sys_StirFanProgram_" &amp; letter &amp; "_" &amp; suffix pattern.
    ''' </summary>
    Public Const Sys_StirFanProgram_D_TempDiffToOper As String = "Sys_StirFanProgram_D_TempDiffToOper"
    Public Const Sys_StirFanProgram_D_DiffBetweenSensorNumber As String = "Sys_StirFanProgram_D_DiffBetweenSensorNumber"
    Public Const Sys_StirFanProgram_D_DiffBetweenSensorNumber2 As String = "Sys_StirFanProgram_D_DiffBetweenSensorNumber2"
    Public Const Sys_StirFanProgram_D_CycleOnTime As String = "Sys_StirFanProgram_D_CycleOnTime"
    Public Const Sys_StirFanProgram_D_CycleOffTime As String = "Sys_StirFanProgram_D_CycleOffTime"

    Public Const Sys_StirFanProgram_D_FromLvl As String = "Sys_StirFanProgram_D_FromLvl"
    Public Const Sys_StirFanProgram_D_ToLvl As String = "Sys_StirFanProgram_D_ToLvl"

    Public Const Sys_StirFanProgram_D_FromTime As String = "Sys_StirFanProgram_D_FromTime"
    Public Const Sys_StirFanProgram_D_ToTime As String = "Sys_StirFanProgram_D_ToTime"

    Public Const Sys_StirFanProgram_D_StopDurFanOper As String = "Sys_StirFanProgram_D_StopDurFanOper"
    Public Const Sys_StirFanProgram_D_MinVarStirFanSpd As String = "Sys_StirFanProgram_D_MinVarStirFanSpd"
    Public Const Sys_StirFanProgram_D_MaxVarStirFanSpd As String = "Sys_StirFanProgram_D_MaxVarStirFanSpd"
#End Region

#Region "Sys_Stir_Fan_Program_E"
    ''' <summary>
    ''' Program E repeats the C and D suffix set, so a loop over C, D and E can build every key of
    ''' the three blocks from one suffix list.
    ''' </summary>
    Public Const Sys_StirFanProgram_E_TempDiffToOper As String = "Sys_StirFanProgram_E_TempDiffToOper"
    Public Const Sys_StirFanProgram_E_DiffBetweenSensorNumber As String = "Sys_StirFanProgram_E_DiffBetweenSensorNumber"
    Public Const Sys_StirFanProgram_E_DiffBetweenSensorNumber2 As String = "Sys_StirFanProgram_E_DiffBetweenSensorNumber2"
    Public Const Sys_StirFanProgram_E_CycleOnTime As String = "Sys_StirFanProgram_E_CycleOnTime"
    Public Const Sys_StirFanProgram_E_CycleOffTime As String = "Sys_StirFanProgram_E_CycleOffTime"

    Public Const Sys_StirFanProgram_E_FromLvl As String = "Sys_StirFanProgram_E_FromLvl"
    Public Const Sys_StirFanProgram_E_ToLvl As String = "Sys_StirFanProgram_E_ToLvl"

    Public Const Sys_StirFanProgram_E_FromTime As String = "Sys_StirFanProgram_E_FromTime"
    Public Const Sys_StirFanProgram_E_ToTime As String = "Sys_StirFanProgram_E_ToTime"

    Public Const Sys_StirFanProgram_E_StopDurFanOper As String = "Sys_StirFanProgram_E_StopDurFanOper"
    Public Const Sys_StirFanProgram_E_MinVarStirFanSpd As String = "Sys_StirFanProgram_E_MinVarStirFanSpd"
    Public Const Sys_StirFanProgram_E_MaxVarStirFanSpd As String = "Sys_StirFanProgram_E_MaxVarStirFanSpd"
#End Region

#Region "TB_STATIC_PRESSURE_TUNNEL_VENT_DATA"
    ''' <summary>
    ''' These keys carry no area prefix and differ from SysPar_TimeTemp_MinTunFanOn,
    ''' SysPar_TimeTemp_TunExitDelay, SysPar_VentLvls_TunExitDelay and SysPar_TimeTemp_NonBroodDiff.
    ''' </summary>
    Public Const Min_Tunnel_Fans_On As String = "Min_Tunnel_Fans_On"
    ''' <summary>
    ''' This region reuses the label of the earlier static pressure tunnel block. Region labels do
    ''' not affect the key values.
    ''' </summary>
    Public Const Tunnel_Exit_Delay As String = "Tunnel_Exit_Delay"
    Public Const Non_Brood_Area_Diff As String = "Non_Brood_Area_Diff"
#End Region

#Region "CTempDefinitionData"
    ''' <summary>
    ''' Unprefixed keys, distinct from the SysPar_StirFan_ keys later in the class. Without a
    ''' prefix, the bare string alone has to stay unique among all keys here.
    ''' </summary>
    Public Const Off_Cycle_Delay_Time As String = "Off_Cycle_Delay_Time"
    ''' <summary>
    ''' On_Time and SysPar_CycleHeater_Min_On_Time both end in "On_Time", so an EndsWith on that
    ''' text returns two keys.
    ''' </summary>
    Public Const On_Time As String = "On_Time"
    Public Const On_Temp_Output As String = "On_Temp_Output"
    ''' <summary>
    ''' Var_Stir_Output and On_Temp_Output differ from SysPar_StirFan_VarStirOutput and
    ''' SysPar_StirFan_OnTemp_Output in their underscores as well as their prefix.
    ''' </summary>
    Public Const Var_Stir_Output As String = "Var_Stir_Output"
#End Region

#Region "SYSPARTEMPCURVTBLData"
    ''' <summary>
    ''' Different strings from SysPar_RadHeat_High_Rad_Diff and SysPar_RadHeat_Ignition_Rad_Time.
    ''' </summary>
    Public Const Rad_Heater_High_Diff As String = "Rad_Heater_High_Diff"
    ''' <summary>
    ''' A StartsWith on "Rad_" returns these two keys. A StartsWith on "SysPar_RadHeat_" does not
    ''' reach them.
    ''' </summary>
    Public Const Rad_Ignition_Time As String = "Rad_Ignition_Time"
#End Region

#Region "SysParCurtainsMovementAndStopFans_tbl"
    ''' <summary>
    ''' Different strings from the SysPar_Curtain_ keys in tbSysParCurtains.
    ''' </summary>
    Public Const Cur_Min_Pos As String = "Cur_Min_Pos"
    ''' <summary>
    ''' A StartsWith on "Cur_" returns these three keys only. CurtainSetup_ and CurtainCalib_ have
    ''' letters after "Cur" instead of an underscore.
    ''' </summary>
    Public Const Cur_Delay_Between_Steps As String = "Cur_Delay_Between_Steps"
    Public Const Cur_Step_Size As String = "Cur_Step_Size"
#End Region

#Region "SysParAtticVentilation_tbl"
    ''' <summary>
    ''' Min_Attic_Temp and Max_Attic_Temp are the two keys ending in "_Attic_Temp".
    ''' </summary>
    Public Const Min_Attic_Temp As String = "Min_Attic_Temp"
    Public Const Max_Attic_Temp As String = "Max_Attic_Temp"
    ''' <summary>
    ''' From_Time and To_Time are the most generic strings in the class. Any new key must avoid
    ''' reusing them exactly, since they carry no area prefix.
    ''' </summary>
    Public Const From_Time As String = "From_Time"
    Public Const To_Time As String = "To_Time"
    ''' <summary>
    ''' Stop_Attic_When_Fan_On and SysPar_Att_StopFanNew are different strings, and neither is a
    ''' prefix of the other.
    ''' </summary>
    Public Const Stop_Attic_When_Fan_On As String = "Stop_Attic_When_Fan_On"
#End Region

#Region "SysPar_Att_Ventilation_By"
    ''' <summary>
    ''' Different string from SysPar_Att_Ventilation_By further down.
    ''' </summary>
    Public Const Attic_Ventilation_By As String = "Attic_Ventilation_By"
#End Region

#Region "TBCurtainCalibrationData"
    ''' <summary>
    ''' The curtain calibration keys here and the SysPar_Curts_ keys in
    ''' sys_parameters_curtains_table are separate strings.
    ''' </summary>
    Public Const CurtainCalib_FromTime As String = "CurtainCalib_FromTime"
    Public Const CurtainCalib_ToTime As String = "CurtainCalib_ToTime"
    ''' <summary>
    ''' Replacing "CurtainCalib_" with "SysPar_Curts_" gives an existing key for FromTime and
    ''' ToTime. It does not for Prox2Edge and CloseBelowOutTemp, whose SysPar_Curts_ forms have
    ''' inner underscores.
    ''' </summary>
    Public Const CurtainCalib_Steps As String = "CurtainCalib_Steps"
    Public Const CurtainCalib_PowerUp As String = "CurtainCalib_PowerUp"
    Public Const CurtainCalib_Prox2Edge As String = "CurtainCalib_Prox2Edge"
    Public Const CurtainCalib_CloseBelowOutTemp As String = "CurtainCalib_CloseBelowOutTemp"
    Public Const CurtainCalib_PositionAccuracy As String = "CurtainCalib_PositionAccuracy"
#End Region

#Region "SysParTempCurv_tbl"
    ''' <summary>
    ''' Eight keys start with "SysPar_TempCurv_". Target_Hyst and Heater_Hyst are the two keys
    ''' ending in "_Hyst".
    ''' </summary>
    Public Const SysPar_TempCurv_Offset As String = "SysPar_TempCurv_Offset"
    Public Const SysPar_TempCurv_Reminder As String = "SysPar_TempCurv_Reminder"
    Public Const SysPar_TempCurv_Target_Hyst As String = "SysPar_TempCurv_Target_Hyst"
    Public Const SysPar_TempCurv_Heater_Hyst As String = "SysPar_TempCurv_Heater_Hyst"
    Public Const SysPar_TempCurv_Temp_Comp_Percent As String = "SysPar_TempCurv_Temp_Comp_Percent"
    Public Const SysPar_TempCurv_Fast_Cool_respond As String = "SysPar_TempCurv_Fast_Cool_respond"

    Public Const SysPar_TempCurv_Min_Heater As String = "SysPar_TempCurv_Min_Heater"
    ''' <summary>
    ''' The key ends in lower-case "diff". A case-sensitive Contains on "Non_Brood" returns this key
    ''' and Non_Brood_Area_Diff, while SysPar_TimeTemp_NonBroodDiff has no underscores there and is
    ''' not returned.
    ''' </summary>
    Public Const SysPar_TempCurv_Non_Brood_diff As String = "SysPar_TempCurv_Non_Brood_diff"
#End Region

#Region "SysParCycleHeater"
    ''' <summary>
    ''' Low_Diff and High_Diff differ in one word. Min_On_Time ends like the unprefixed On_Time key,
    ''' so an EndsWith match on "On_Time" returns it.
    ''' </summary>
    Public Const SysPar_CycleHeater_Low_Diff As String = "SysPar_CycleHeater_Low_Diff"
    Public Const SysPar_CycleHeater_High_Diff As String = "SysPar_CycleHeater_High_Diff"
    Public Const SysPar_CycleHeater_Min_On_Time As String = "SysPar_CycleHeater_Min_On_Time"
#End Region

#Region "SysParRadHeat"
    ''' <summary>
    ''' SysPar_RadHeat_Rad_Diff and SysPar_RadHeat_High_Rad_Diff both end in "Rad_Diff", so an
    ''' EndsWith on that text returns both.
    ''' </summary>
    Public Const SysPar_RadHeat_Rad_Diff As String = "SysPar_RadHeat_Rad_Diff"

    Public Const SysPar_RadHeat_High_Rad_Diff As String = "SysPar_RadHeat_High_Rad_Diff"
    Public Const SysPar_RadHeat_Ignition_Rad_Time As String = "SysPar_RadHeat_Ignition_Rad_Time"
#End Region

#Region "SysParVarHeat"
    ''' <summary>
    ''' Three keys end in "LowOutputTemperatureDiff" (the plain, Linear_ and Floor_ forms), and
    ''' three in "HighOutputTemperatureDiff". Select one of the three by its full string.
    ''' </summary>
    Public Const SysPar_VarHeat_LowOutputTemperatureDiff As String = "SysPar_VarHeat_LowOutputTemperatureDiff"
    Public Const SysPar_VarHeat_HighOutputTemperatureDiff As String = "SysPar_VarHeat_HighOutputTemperatureDiff"

    Public Const SysPar_VarHeat_Linear_LowOutputTemperatureDiff As String = "SysPar_VarHeat_Linear_LowOutputTemperatureDiff"
    Public Const SysPar_VarHeat_Linear_HighOutputTemperatureDiff As String = "SysPar_VarHeat_Linear_HighOutputTemperatureDiff"

    Public Const SysPar_VarHeat_Proportional_DiffAboveHeat As String = "SysPar_VarHeat_Proportional_DiffAboveHeat"
    Public Const SysPar_VarHeat_Proportional_DiffBelowHeat As String = "SysPar_VarHeat_Proportional_DiffBelowHeat"
    Public Const SysPar_VarHeat_HeatMode As String = "SysPar_VarHeat_HeatMode"
    ''' <summary>
    ''' SysPar_VarHeat_ResponseTime, SysPar_VarHeat_Floor_ResponseTime and
    ''' SysPar_VarFloorHeat_ResponseTime all end in "ResponseTime". An EndsWith on that text returns
    ''' all three.
    ''' </summary>
    Public Const SysPar_VarHeat_ResponseTime As String = "SysPar_VarHeat_ResponseTime"
    Public Const SysPar_VarHeat_Floor_LowOutputTemperatureDiff As String = "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
    Public Const SysPar_VarHeat_Floor_HighOutputTemperatureDiff As String = "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
    Public Const SysPar_VarHeat_Floor_ResponseTime As String = "SysPar_VarHeat_Floor_ResponseTime"
#End Region

#Region "SysParCurtsCalibration"
    ''' <summary>
    ''' Ten keys start with "SysPar_Curts_", spread over five regions. A StartsWith on
    ''' "SysPar_Curts_NumSteps" returns the curtain and vent calibration step keys.
    ''' </summary>
    Public Const SysPar_Curts_NumStepsCurtsCalibration As String = "SysPar_Curts_NumStepsCurtsCalibration"
#End Region

#Region "SysPar_Curts_StopFansCurtMove"
    Public Const SysPar_Curts_StopFansCurtMove As String = "SysPar_Curts_StopFansCurtMove"
#End Region

#Region "SysPar_Curts_SecondDayOpen"
    ''' <summary>
    ''' A StartsWith on "SysPar_Curts_First" returns FirstDaySecDayOpen and FirstLvlSecDayOpen.
    ''' </summary>
    Public Const SysPar_Curts_FirstDaySecDayOpen As String = "SysPar_Curts_FirstDaySecDayOpen"
    Public Const SysPar_Curts_FirstLvlSecDayOpen As String = "SysPar_Curts_FirstLvlSecDayOpen"
#End Region

#Region "SysParVentCalibration"
    ''' <summary>
    ''' As elsewhere, the value reproduces the identifier spelling letter for letter; keep both
    ''' identical when adding a sibling key.
    ''' </summary>
    Public Const SysPar_Curts_NumStepsVentCalibration As String = "SysPar_Curts_NumStepsVentCalibration"
    Public Const SysPar_Curts_VentCalobratePowerUp As String = "SysPar_Curts_VentCalobratePowerUp"
#End Region

#Region "SysParAtticVentilation"
    ''' <summary>
    ''' Six keys start with "SysPar_Att_". SysPar_AttOperateToTime has no underscore after "Att", so
    ''' a StartsWith on "SysPar_Att_" misses it, while one on "SysPar_Att" returns seven.
    ''' </summary>
    Public Const SysPar_Att_MinAtticTempOperate As String = "SysPar_Att_MinAtticTempOperate"
    Public Const SysPar_Att_OperateToLevel As String = "SysPar_Att_OperateToLevel"
    Public Const SysPar_Att_OperateFromTime As String = "SysPar_Att_OperateFromTime"
    ''' <summary>
    ''' A StartsWith on "SysPar_Att_Operate" returns OperateToLevel and OperateFromTime but not this
    ''' key.
    ''' </summary>
    Public Const SysPar_AttOperateToTime As String = "SysPar_AttOperateToTime"
    Public Const SysPar_Att_MaxTempDisAttic As String = "SysPar_Att_MaxTempDisAttic"
#End Region

#Region "SysParZoneInletPosition"
    ''' <summary>
    ''' The value keeps the identifier's spelling exactly; any change to a letter produces a key
    ''' existing readers will not find.
    ''' </summary>
    Public Const SysPar_ZoneInlet_OperationMode As String = "SysPar_ZoneInlet_OperationMode"
    Public Const SysPar_ZoneInlet_Compensation As String = "SysPar_ZoneInlet_Compensation"
    ''' <summary>
    ''' SysPar_ZoneInlet_Compensation is a prefix of SysPar_ZoneInlet_CompensationDelay, so a
    ''' StartsWith on it returns both. Compare whole strings to select one.
    ''' </summary>
    Public Const SysPar_ZoneInlet_CompensationDelay As String = "SysPar_ZoneInlet_CompensationDelay"
    Public Const SysPar_ZoneInlet_MaxCompnsationOpening As String = "SysPar_ZoneInlet_MaxCompnsationOpening"
    Public Const SysPar_ZoneInlet_Hysteresis As String = "SysPar_ZoneInlet_Hysteresis"
    Public Const SysPar_ZoneInlet_AbsMinPosition As String = "SysPar_ZoneInlet_AbsMinPosition"
#End Region

#Region "SysParVentLvls_tbl"
    ''' <summary>
    ''' Twelve keys start with "SysPar_VentLvls_". A StartsWith on "SysPar_VentLvls_TunExit" returns
    ''' three, and one on "SysPar_VentLvls_Max" returns two.
    ''' </summary>
    Public Const SysPar_VentLvls_MaxLvlVent As String = "SysPar_VentLvls_MaxLvlVent"
    Public Const SysPar_VentLvls_FirstTunLvl As String = "SysPar_VentLvls_FirstTunLvl"
    Public Const SysPar_VentLvls_MaxFansSwTun As String = "SysPar_VentLvls_MaxFansSwTun"
    Public Const SysPar_VentLvls_EnableWindChill As String = "SysPar_VentLvls_EnableWindChill"
    Public Const SysPar_VentLvls_IncLvlDelayTime As String = "SysPar_VentLvls_IncLvlDelayTime"
    Public Const SysPar_VentLvls_DecLvlDelayTime As String = "SysPar_VentLvls_DecLvlDelayTime"
    Public Const SysPar_VentLvls_FanCycleTime As String = "SysPar_VentLvls_FanCycleTime"
    Public Const SysPar_VentLvls_TunExitDelay As String = "SysPar_VentLvls_TunExitDelay"
    Public Const SysPar_VentLvls_TunExitDifBelowTun As String = "SysPar_VentLvls_TunExitDifBelowTun"
    Public Const SysPar_VentLvls_TunExitOutDifFromTun As String = "SysPar_VentLvls_TunExitOutDifFromTun"
    Public Const SysPar_VentLvls_WindChillLimit As String = "SysPar_VentLvls_WindChillLimit"
    Public Const SysPar_VentLvls_RHEffect As String = "SysPar_VentLvls_RHEffect"
#End Region

#Region "TB_WATER_FEED_BIRD"
    ''' <summary>
    ''' This block mixes two prefixes, SysPar_WaterFeed_ and WaterAndFeed_. Both sets are read
    ''' through their own strings.
    ''' </summary>
    Public Const SysPar_WaterFeed_DayCycle As String = "SysPar_WaterFeed_DayCycle"
    ''' <summary>
    ''' A Contains match on "WaterFeed_" returns thirteen keys: these two and the eleven WaterFeed_
    ''' keys. WaterAndFeed_ has "And" in the middle and does not match. Contains("WaterFeed_Day")
    ''' returns WaterFeed_Day and SysPar_WaterFeed_DayCycle.
    ''' </summary>
    Public Const SysPar_WaterFeed_Quantity As String = "SysPar_WaterFeed_Quantity"
    Public Const WaterAndFeed_Day1 As String = "WaterAndFeed_Day1"
    Public Const WaterAndFeed_Day2 As String = "WaterAndFeed_Day2"
    Public Const WaterAndFeed_Day3 As String = "WaterAndFeed_Day3"
    Public Const WaterAndFeed_Day4 As String = "WaterAndFeed_Day4"
    Public Const WaterAndFeed_Day5 As String = "WaterAndFeed_Day5"
    Public Const WaterAndFeed_Day6 As String = "WaterAndFeed_Day6"
    ''' <summary>
    ''' Day keys run 1 to 6 and week keys 1 to 7.
    ''' </summary>
    Public Const WaterAndFeed_Week1 As String = "WaterAndFeed_Week1"
    Public Const WaterAndFeed_Week2 As String = "WaterAndFeed_Week2"
    Public Const WaterAndFeed_Week3 As String = "WaterAndFeed_Week3"
    Public Const WaterAndFeed_Week4 As String = "WaterAndFeed_Week4"
    Public Const WaterAndFeed_Week5 As String = "WaterAndFeed_Week5"
    Public Const WaterAndFeed_Week6 As String = "WaterAndFeed_Week6"
    Public Const WaterAndFeed_Week7 As String = "WaterAndFeed_Week7"
    ''' <summary>
    ''' Start and Stop keys are built as "WaterAndFeed_Start" or "WaterAndFeed_Stop" &amp; n for n =
    ''' 1 or 2.
    ''' </summary>
    Public Const WaterAndFeed_Start1 As String = "WaterAndFeed_Start1"
    Public Const WaterAndFeed_Stop1 As String = "WaterAndFeed_Stop1"
    Public Const WaterAndFeed_Start2 As String = "WaterAndFeed_Start2"
    Public Const WaterAndFeed_Stop2 As String = "WaterAndFeed_Stop2"
    ''' <summary>
    ''' A StartsWith on "WaterAndFeed_Target" returns From, To and Offset.
    ''' </summary>
    Public Const WaterAndFeed_TargetFrom As String = "WaterAndFeed_TargetFrom"
    Public Const WaterAndFeed_TargetTo As String = "WaterAndFeed_TargetTo"
    Public Const WaterAndFeed_TargetOffset As String = "WaterAndFeed_TargetOffset"
    ''' <summary>
    ''' Line keys are built as "WaterAndFeed_Line_" &amp; n &amp; "_Down" or "_Up" for n = 1 or 2. A
    ''' StartsWith on "WaterAndFeed_Line_1" returns two keys.
    ''' </summary>
    Public Const WaterAndFeed_Line_1_Down As String = "WaterAndFeed_Line_1_Down"
    Public Const WaterAndFeed_Line_1_Up As String = "WaterAndFeed_Line_1_Up"
    Public Const WaterAndFeed_Line_2_Down As String = "WaterAndFeed_Line_2_Down"
    Public Const WaterAndFeed_Line_2_Up As String = "WaterAndFeed_Line_2_Up"
    ''' <summary>
    ''' "WaterAndFeed_" &amp; "Water", "Feeder" or "Auger" &amp; "_Cycle_" &amp; "On" or "Off"
    ''' yields all six cycle keys.
    ''' </summary>
    Public Const WaterAndFeed_Water_Cycle_On As String = "WaterAndFeed_Water_Cycle_On"
    Public Const WaterAndFeed_Water_Cycle_Off As String = "WaterAndFeed_Water_Cycle_Off"
    Public Const WaterAndFeed_Feeder_Cycle_On As String = "WaterAndFeed_Feeder_Cycle_On"
    Public Const WaterAndFeed_Feeder_Cycle_Off As String = "WaterAndFeed_Feeder_Cycle_Off"
    Public Const WaterAndFeed_Auger_Cycle_On As String = "WaterAndFeed_Auger_Cycle_On"
    Public Const WaterAndFeed_Auger_Cycle_Off As String = "WaterAndFeed_Auger_Cycle_Off"
#End Region

#Region "SysParWaterOnDemand_tbl"
    ''' <summary>
    ''' A Contains match on "WaterOnDemand_" returns ten keys: these two and the eight
    ''' WaterOnDemand_ keys.
    ''' </summary>
    Public Const SysPar_WaterOnDemand_FlushPressure As String = "SysPar_WaterOnDemand_FlushPressure"
    Public Const SysPar_WaterOnDemand_DeviceId As String = "SysPar_WaterOnDemand_DeviceId"
#End Region

#Region "TBSystemMessageInfoData"
    ''' <summary>
    ''' A StartsWith on "SystemMessage_Event" returns EventDate and EventMsg.
    ''' </summary>
    Public Const SystemMessage_IdxNum As String = "SystemMessage_IdxNum"
    Public Const SystemMessage_EventDate As String = "SystemMessage_EventDate"
    Public Const SystemMessage_GrowthDay As String = "SystemMessage_GrowthDay"
    Public Const SystemMessage_ControllerID As String = "SystemMessage_ControllerID"
    Public Const SystemMessage_TblName As String = "SystemMessage_TblName"
    Public Const SystemMessage_EventMsg As String = "SystemMessage_EventMsg"
    Public Const SystemMessage_ErrorMsg As String = "SystemMessage_ErrorMsg"
#End Region

#Region "SysParHumTreatment"
    ''' <summary>
    ''' Different strings from Humidity_STD_Delay and Humidity_STD_CycleMinOffTime.
    ''' </summary>
    Public Const SysPar_Hum_DelayBeforTreatment As String = "SysPar_Hum_DelayBeforTreatment"
    ''' <summary>
    ''' These two keys bring the SysPar_Hum_ count to nine. SysPar_Hum_CycleMinOffTime and
    ''' Humidity_STD_CycleMinOffTime share their suffix.
    ''' </summary>
    Public Const SysPar_Hum_CycleMinOffTime As String = "SysPar_Hum_CycleMinOffTime"
#End Region

#Region "SysPar_SP_STD_MinTunLevel"
    ''' <summary>
    ''' See the SysPressure keys above; the similar names do not share a key.
    ''' </summary>
    Public Const SysPar_SP_STD_MinTunLevel As String = "SysPar_SP_STD_MinTunLevel"
    Public Const SysPar_SP_STD_TRStartFan As String = "SysPar_SP_STD_TRStartFan"
    Public Const SysPar_SP_SecondPressureFan As String = "SysPar_SP_SecondPressureFan"
#End Region

#Region "SYSPAR_TIMETEMPDIALIN"
    ''' <summary>
    ''' The three SysPar_TimeTemp_ keys differ from the unprefixed Min_Tunnel_Fans_On,
    ''' Tunnel_Exit_Delay and Non_Brood_Area_Diff.
    ''' </summary>
    Public Const SysPar_TimeTemp_MinTunFanOn As String = "SysPar_TimeTemp_MinTunFanOn"
    Public Const SysPar_TimeTemp_TunExitDelay As String = "SysPar_TimeTemp_TunExitDelay"
    Public Const SysPar_TimeTemp_NonBroodDiff As String = "SysPar_TimeTemp_NonBroodDiff"

#End Region

#Region "SysPar_StirFan"
    ''' <summary>
    ''' A StartsWith on "SysPar_StirFan_On" returns OnTime and OnTemp_Output, so compare whole
    ''' strings to select one.
    ''' </summary>
    Public Const SysPar_StirFan_DelayTime As String = "SysPar_StirFan_DelayTime"
    Public Const SysPar_StirFan_OnTime As String = "SysPar_StirFan_OnTime"
    Public Const SysPar_StirFan_OnTemp_Output As String = "SysPar_StirFan_OnTemp_Output"
    Public Const SysPar_StirFan_VarStirOutput As String = "SysPar_StirFan_VarStirOutput"
#End Region

#Region "sys_parameters_curtains_table"
    ''' <summary>
    ''' FromTime and ToTime here share their suffix with the CurtainCalib_ pair. Prox2_Edge and
    ''' Close_Below_Out_Temp carry underscores that the CurtainCalib_ keys lack.
    ''' </summary>
    Public Const SysPar_Curts_FromTime As String = "SysPar_Curts_FromTime"
    Public Const SysPar_Curts_ToTime As String = "SysPar_Curts_ToTime"
    Public Const SysPar_Curts_Prox2_Edge As String = "SysPar_Curts_Prox2_Edge"
    Public Const SysPar_Curts_Close_Below_Out_Temp As String = "SysPar_Curts_Close_Below_Out_Temp"
#End Region

#Region "tbSysParCurtains"
    ''' <summary>
    ''' A StartsWith on "SysPar_Curt" returns thirteen keys: these three and the ten SysPar_Curts_
    ''' keys.
    ''' </summary>
    Public Const SysPar_Curtain_MinPosition As String = "SysPar_Curtain_MinPosition"
    Public Const SysPar_Curtain_StepsDelay As String = "SysPar_Curtain_StepsDelay"
    Public Const SysPar_Curtain_StepSizePercent As String = "SysPar_Curtain_StepSizePercent"
#End Region

#Region "tbSysParAttVent"
    ''' <summary>
    ''' SysPar_Att_StopFanNew and SysPar_Att_Ventilation_By both fall within the six SysPar_Att_
    ''' keys. An EndsWith on "Ventilation_By" also returns Attic_Ventilation_By.
    ''' </summary>
    Public Const SysPar_Att_StopFanNew As String = "SysPar_Att_StopFanNew"
    Public Const SysPar_Att_Ventilation_By As String = "SysPar_Att_Ventilation_By"
#End Region

#Region "TB_New_Feed_Inventory_Template"
    ''' <summary>
    ''' Keys exist for silo templates 1 to 8; the block is split by a blank line after 5 but forms
    ''' one series.
    ''' </summary>
    Public Const Sys_NewFeedInventory_SiloTemplate_1 As String = "Sys_NewFeedInventory_SiloTemplate_1"
    ''' <summary>
    ''' For n = 5, "Sys_NewFeedInventory_SiloTemplate_" &amp; n gives the key before the blank line.
    ''' Single-digit silo numbers mean no numbered template key is a prefix of another.
    ''' </summary>
    Public Const Sys_NewFeedInventory_SiloTemplate_2 As String = "Sys_NewFeedInventory_SiloTemplate_2"
    Public Const Sys_NewFeedInventory_SiloTemplate_3 As String = "Sys_NewFeedInventory_SiloTemplate_3"
    Public Const Sys_NewFeedInventory_SiloTemplate_4 As String = "Sys_NewFeedInventory_SiloTemplate_4"
    Public Const Sys_NewFeedInventory_SiloTemplate_5 As String = "Sys_NewFeedInventory_SiloTemplate_5"

    Public Const Sys_NewFeedInventory_SiloTemplate_6 As String = "Sys_NewFeedInventory_SiloTemplate_6"
    Public Const Sys_NewFeedInventory_SiloTemplate_7 As String = "Sys_NewFeedInventory_SiloTemplate_7"
    Public Const Sys_NewFeedInventory_SiloTemplate_8 As String = "Sys_NewFeedInventory_SiloTemplate_8"
#End Region

#Region "SysPar_STDVar_speed"
    ''' <summary>
    ''' These two keys are the SysPar_STDVar_Speed_ twins of Sys_SpeedFan_struct_MV_Off and
    ''' Sys_SpeedFan_struct_MV_Day.
    ''' </summary>
    Public Const SysPar_STDVar_Speed_MV_Off As String = "SysPar_STDVar_Speed_MV_Off"
    Public Const SysPar_STDVar_Speed_MV_Day As String = "SysPar_STDVar_Speed_MV_Day"
#End Region

#Region "TABLESys_ZoneInlet"
    ''' <summary>
    ''' SysPar_ZoneInlet_Operation is a prefix of SysPar_ZoneInlet_OperationMode, and
    ''' SysPar_ZoneInlet_Max is a prefix of SysPar_ZoneInlet_MaxCompnsationOpening. A StartsWith on
    ''' either shorter key returns two keys. With the first block, ten keys start with
    ''' "SysPar_ZoneInlet_".
    ''' </summary>
    Public Const SysPar_ZoneInlet_Operation As String = "SysPar_ZoneInlet_Operation"
    ''' <summary>
    ''' Different strings from SysPar_ZoneInlet_CompensationDelay and
    ''' SysPar_ZoneInlet_MaxCompnsationOpening above.
    ''' </summary>
    Public Const SysPar_ZoneInlet_Delay As String = "SysPar_ZoneInlet_Delay"
    Public Const SysPar_ZoneInlet_Max As String = "SysPar_ZoneInlet_Max"
    Public Const SysPar_ZoneInlet_Temperature As String = "SysPar_ZoneInlet_Temperature"
#End Region

#Region "TempDefinitionData"
    ''' <summary>
    ''' TempDefinition_DevID and TempDefinition_TemperatureDevice share no start beyond the prefix.
    ''' </summary>
    Public Const TempDefinition_DevID As String = "TempDefinition_DevID"
    Public Const TempDefinition_TemperatureDevice As String = "TempDefinition_TemperatureDevice"
#End Region

#Region "tb_TemperatureCurve_tbl"
    ''' <summary>
    ''' Nine keys start with "TemperatureCurve_": these seven and the two FloorHeat keys in the
    ''' speed fan block. TemperatureCurve_Tunnel is a prefix of TemperatureCurve_Tunnel_Hi, so a
    ''' StartsWith on it returns both.
    ''' </summary>
    Public Const TemperatureCurve_Day As String = "TemperatureCurve_Day"
    Public Const TemperatureCurve_Target As String = "TemperatureCurve_Target"
    Public Const TemperatureCurve_Heat As String = "TemperatureCurve_Heat"
    Public Const TemperatureCurve_Tunnel As String = "TemperatureCurve_Tunnel"
    Public Const TemperatureCurve_Lo_Alarm As String = "TemperatureCurve_Lo_Alarm"
    Public Const TemperatureCurve_Hi_Alarm As String = "TemperatureCurve_Hi_Alarm"
    Public Const TemperatureCurve_Tunnel_Hi As String = "TemperatureCurve_Tunnel_Hi"
#End Region

#Region "TB_Temperature_Timer_Data"
    ''' <summary>
    ''' TempTimerSetting_Device is a prefix of TempTimerSetting_DeviceType, so a StartsWith on it
    ''' returns two keys. A StartsWith on "TempTimerSetting_Temp_O" returns three: Temp_On, Temp_Off
    ''' and Temp_Option.
    ''' </summary>
    Public Const TempTimerSetting_DeviceType As String = "TempTimerSetting_DeviceType"
    Public Const TempTimerSetting_Device As String = "TempTimerSetting_Device"
    Public Const TempTimerSetting_Temp_On As String = "TempTimerSetting_Temp_On"
    Public Const TempTimerSetting_Temp_Off As String = "TempTimerSetting_Temp_Off"
    Public Const TempTimerSetting_Temp_MinVent As String = "TempTimerSetting_Temp_MinVent"
    Public Const TempTimerSetting_Temp_Tunnel As String = "TempTimerSetting_Temp_Tunnel"
    Public Const TempTimerSetting_Temp_Natural As String = "TempTimerSetting_Temp_Natural"
    Public Const TempTimerSetting_Temp_Option As String = "TempTimerSetting_Temp_Option"
#End Region

#Region "tbTimeAndDateSettings"
    ''' <summary>
    ''' The three TimeAndDate_ keys share no start beyond the prefix.
    ''' </summary>
    Public Const TimeAndDate_Time As String = "TimeAndDate_Time"
    Public Const TimeAndDate_Date As String = "TimeAndDate_Date"
    Public Const TimeAndDate_DayOfWeek As String = "TimeAndDate_DayOfWeek"
#End Region

#Region "tbTimerSettingsData"
    ''' <summary>
    ''' TimerSettings_On and TimerSettings_Off follow the same On/Off ending as MinimumVentTimer_On
    ''' and MinimumVentTimer_Off.
    ''' </summary>
    Public Const TimerSettings_Timer As String = "TimerSettings_Timer"
    Public Const TimerSettings_On As String = "TimerSettings_On"
    Public Const TimerSettings_Off As String = "TimerSettings_Off"
#End Region

#Region "TB_VENT_CURTAIN_BROILER_DATA"
    ''' <summary>
    ''' "VentAndCurtainLevelsBro_" &amp; "ZoneInlet", "Tunnel" or "Curtain" &amp; "OpenDevice"
    ''' yields three keys. These are the only three keys in the class ending in "OpenDevice".
    ''' </summary>
    Public Const VentAndCurtainLevelsBro_Level As String = "VentAndCurtainLevelsBro_Level"
    Public Const VentAndCurtainLevelsBro_IsTunnelLevel As String = "VentAndCurtainLevelsBro_IsTunnelLevel"
    Public Const VentAndCurtainLevelsBro_InletAvg As String = "VentAndCurtainLevelsBro_InletAvg"
    Public Const VentAndCurtainLevelsBro_ZoneInletOpenDevice As String = "VentAndCurtainLevelsBro_ZoneInletOpenDevice"
    Public Const VentAndCurtainLevelsBro_Attic As String = "VentAndCurtainLevelsBro_Attic"
    Public Const VentAndCurtainLevelsBro_Vent As String = "VentAndCurtainLevelsBro_Vent"
    Public Const VentAndCurtainLevelsBro_TunnelOpenDevice As String = "VentAndCurtainLevelsBro_TunnelOpenDevice"
    Public Const VentAndCurtainLevelsBro_CurtainOpenDevice As String = "VentAndCurtainLevelsBro_CurtainOpenDevice"
#End Region

#Region "tbVersionInfo"
    ''' <summary>
    ''' The three VersionInfo_ keys are distinct from TimeAndDate_Date and GoldPlug_Date, which
    ''' share only the word Date.
    ''' </summary>
    Public Const VersionInfo_Name As String = "VersionInfo_Name"
    Public Const VersionInfo_Ver As String = "VersionInfo_Ver"
    Public Const VersionInfo_Date As String = "VersionInfo_Date"
#End Region

#Region "tbWaterFeedSettingsData"
    ''' <summary>
    ''' "WaterFeed_" &amp; "Water", "Feed" or "Auger" &amp; "Device" yields three keys. Silo keys
    ''' are built as "WaterFeed_Silo" &amp; n for n from 1 to 4.
    ''' </summary>
    Public Const WaterFeed_Day As String = "WaterFeed_Day"
    Public Const WaterFeed_Time As String = "WaterFeed_Time"
    Public Const WaterFeed_WaterDevice As String = "WaterFeed_WaterDevice"
    Public Const WaterFeed_FeedDevice As String = "WaterFeed_FeedDevice"
    Public Const WaterFeed_AugerDevice As String = "WaterFeed_AugerDevice"
    Public Const WaterFeed_StartTime As String = "WaterFeed_StartTime"
    Public Const WaterFeed_EndTime As String = "WaterFeed_EndTime"
    Public Const WaterFeed_Silo1 As String = "WaterFeed_Silo1"
    Public Const WaterFeed_Silo2 As String = "WaterFeed_Silo2"
    Public Const WaterFeed_Silo3 As String = "WaterFeed_Silo3"
    Public Const WaterFeed_Silo4 As String = "WaterFeed_Silo4"
#End Region

#Region "water_calibration"
    ''' <summary>
    ''' Swapping "water" for "feed" gives the feed_calibration_ key with the same suffix in all four
    ''' cases. water_calibration_sensor is a prefix of water_calibration_sensor_no.
    ''' </summary>
    Public Const water_calibration_sensor As String = "water_calibration_sensor"
    Public Const water_calibration_sensor_no As String = "water_calibration_sensor_no"
    Public Const water_calibration_method As String = "water_calibration_method"
    Public Const water_calibration_factor As String = "water_calibration_factor"
#End Region

#Region "WaterOnDemandData"
    ''' <summary>
    ''' A StartsWith on "WaterOnDemand_WOD" returns three keys: WOD, WODDevicePressure and
    ''' WODPressure. Compare whole strings to select the plain WOD key.
    ''' </summary>
    Public Const WaterOnDemand_Day As String = "WaterOnDemand_Day"
    Public Const WaterOnDemand_FromTime As String = "WaterOnDemand_FromTime"
    Public Const WaterOnDemand_ToTime As String = "WaterOnDemand_ToTime"
    Public Const WaterOnDemand_WOD As String = "WaterOnDemand_WOD"
    Public Const WaterOnDemand_WaterOnDemandDevice As String = "WaterOnDemand_WaterOnDemandDevice"
    Public Const WaterOnDemand_WODDevicePressure As String = "WaterOnDemand_WODDevicePressure"
    Public Const WaterOnDemand_Time As String = "WaterOnDemand_Time"
    Public Const WaterOnDemand_WODPressure As String = "WaterOnDemand_WODPressure"
#End Region

#Region "WaterCalibrationData"
    ''' <summary>
    ''' water_calib_ keys differ from the water_calibration_ keys above in prefix and casing.
    ''' </summary>
    Public Const water_calib_DeviceID As String = "water_calib_DeviceID"
    ''' <summary>
    ''' A StartsWith on "water_calib_" returns these three only, since the longer family has "r"
    ''' where these have "_". A StartsWith on "water_calib" returns seven.
    ''' </summary>
    Public Const water_calib_Direction As String = "water_calib_Direction"
    Public Const water_calib_Factor As String = "water_calib_Factor"
#End Region

#Region "TB_NESTS_DATA"
    ''' <summary>
    ''' A StartsWith on "Nests_Open" returns OpenTime and OpenDuration. "Nests_Close" returns the
    ''' close pair.
    ''' </summary>
    Public Const Nests_Number As String = "Nests_Number"
    Public Const Nests_OpenTime As String = "Nests_OpenTime"
    Public Const Nests_OpenDuration As String = "Nests_OpenDuration"
    Public Const Nests_CloseTime As String = "Nests_CloseTime"
    Public Const Nests_CloseDuration As String = "Nests_CloseDuration"
#End Region

#Region "TB_FeedScaleProgram_DATA"
    ''' <summary>
    ''' Seven keys start with "FeedScaleProgram_". A StartsWith on "FeedScaleProgram", without the
    ''' underscore, returns thirteen, because the six FeedScaleProgramAdvBreeder keys match too.
    ''' </summary>
    Public Const FeedScaleProgram_day As String = "FeedScaleProgram_day"
    Public Const FeedScaleProgram_feed_per_bird As String = "FeedScaleProgram_feed_per_bird"
    ''' <summary>
    ''' These silo keys use a lower-case "silo", while WaterFeed_Silo1 to WaterFeed_Silo4 use
    ''' "Silo". An ordinal comparison treats the two families as unrelated strings. Both families
    ''' stop at 4.
    ''' </summary>
    Public Const FeedScaleProgram_silo1 As String = "FeedScaleProgram_silo1"
    Public Const FeedScaleProgram_silo2 As String = "FeedScaleProgram_silo2"
    Public Const FeedScaleProgram_silo3 As String = "FeedScaleProgram_silo3"
    Public Const FeedScaleProgram_silo4 As String = "FeedScaleProgram_silo4"
    Public Const FeedScaleProgram_total_feed As String = "FeedScaleProgram_total_feed"
#End Region

#Region "TB_FeedScaleProgramParameters_DATA"
    ''' <summary>
    ''' Eleven keys start with "SysPar_FeedScaleProgram_". Stop weights are built as
    ''' "SysPar_FeedScaleProgram_StopDiff" &amp; n &amp; "Weight" for n from 1 to 4, the number
    ''' sitting in the middle.
    ''' </summary>
    Public Const SysPar_FeedScaleProgram_Time As String = "SysPar_FeedScaleProgram_Time"
    Public Const SysPar_FeedScaleProgram_MaxPortionWeight As String = "SysPar_FeedScaleProgram_MaxPortionWeight"
    Public Const SysPar_FeedScaleProgram_MaxAugerTime As String = "SysPar_FeedScaleProgram_MaxAugerTime"
    Public Const SysPar_FeedScaleProgram_NotEmptyTime As String = "SysPar_FeedScaleProgram_NotEmptyTime"
    Public Const SysPar_FeedScaleProgram_StopDiff1Weight As String = "SysPar_FeedScaleProgram_StopDiff1Weight"
    Public Const SysPar_FeedScaleProgram_StopDiff2Weight As String = "SysPar_FeedScaleProgram_StopDiff2Weight"
    Public Const SysPar_FeedScaleProgram_StopDiff3Weight As String = "SysPar_FeedScaleProgram_StopDiff3Weight"
    Public Const SysPar_FeedScaleProgram_StopDiff4Weight As String = "SysPar_FeedScaleProgram_StopDiff4Weight"
    Public Const SysPar_FeedScaleProgram_Optimizer As String = "SysPar_FeedScaleProgram_Optimizer"
    Public Const SysPar_FeedScaleProgram_ValveCloseTime As String = "SysPar_FeedScaleProgram_ValveCloseTime"
    Public Const SysPar_FeedScaleProgram_FeedTare As String = "SysPar_FeedScaleProgram_FeedTare"
#End Region

#Region "Bird_Curve_DATA"
    ''' <summary>
    ''' BirdCurve_FemaleWeight and BirdCurve_MaleWeight follow the same Female/Male casing as the
    ''' scale keys. A case-sensitive EndsWith("MaleWeight") returns only the male key.
    ''' </summary>
    Public Const BirdCurve_Day As String = "BirdCurve_Day"
    Public Const BirdCurve_FemaleWeight As String = "BirdCurve_FemaleWeight"
    Public Const BirdCurve_MaleWeight As String = "BirdCurve_MaleWeight"
#End Region

#Region "HK_Scale_Feed"
    ''' <summary>
    ''' Ten keys start with "HK_ScaleFeed". A StartsWith on "HK_ScaleFeedAuger_" returns the four
    ''' auger keys. The line hoppers template key further down is not among them, because its value
    ''' starts with "HKZ".
    ''' </summary>
    Public Const HK_ScaleFeedStatus As String = "HK_ScaleFeedStatus"
    Public Const HK_ScaleFeedWeight As String = "HK_ScaleFeedWeight"
    ''' <summary>
    ''' Auger keys run from 1 to 4.
    ''' </summary>
    Public Const HK_ScaleFeedAuger_1 As String = "HK_ScaleFeedAuger_1"
    Public Const HK_ScaleFeedAuger_2 As String = "HK_ScaleFeedAuger_2"
    Public Const HK_ScaleFeedAuger_3 As String = "HK_ScaleFeedAuger_3"
    Public Const HK_ScaleFeedAuger_4 As String = "HK_ScaleFeedAuger_4"
    Public Const HK_ScaleFeedValue As String = "HK_ScaleFeedValue"
    Public Const HK_ScaleFeedHopper As String = "HK_ScaleFeedHopper"
    Public Const HK_ScaleFeedIntermediate As String = "HK_ScaleFeedIntermediate"
    Public Const HK_ScaleFeedAlarm As String = "HK_ScaleFeedAlarm"
#End Region

#Region "Sys_VarFloorHeat"
    ''' <summary>
    ''' This key, SysPar_VarHeat_ResponseTime and SysPar_VarHeat_Floor_ResponseTime are the three
    ''' keys ending in "ResponseTime".
    ''' </summary>
    Public Const SysPar_VarFloorHeat_ResponseTime As String = "SysPar_VarFloorHeat_ResponseTime"
#End Region

#Region "tbFeedScaleProgramAdvBreederData"
    ''' <summary>
    ''' The two template keys and the four per-row keys share the FeedScaleProgramAdvBreeder start.
    ''' A prefix match on the shortest of them also returns its longer siblings.
    ''' </summary>
    Public Const FeedScaleProgramAdvBreederLineHopperValves_Template As String = "FeedScaleProgramAdvBreederLineHopperValves_Template"
    Public Const FeedScaleProgramAdvBreederSilo_Template As String = "FeedScaleProgramAdvBreederSilo_Template"
    ''' <summary>
    ''' A StartsWith on "FeedScaleProgramAdvBreeder_" returns the four per-row keys only, since the
    ''' two template keys continue with LineHopperValves or Silo. A StartsWith on
    ''' "FeedScaleProgramAdvBreeder" returns all six. None of the six keys is a prefix of another.
    ''' </summary>
    Public Const FeedScaleProgramAdvBreeder_Type As String = "FeedScaleProgramAdvBreeder_Type"
    Public Const FeedScaleProgramAdvBreeder_StartTime As String = "FeedScaleProgramAdvBreeder_StartTime"
    Public Const FeedScaleProgramAdvBreeder_Line As String = "FeedScaleProgramAdvBreeder_Line"
    Public Const FeedScaleProgramAdvBreeder_HopperAuger As String = "FeedScaleProgramAdvBreeder_HopperAuger"
#End Region

#Region "live field"
    ''' <summary>
    ''' This value does not repeat the identifier: it reads "HKZScaleFeedLineHoppers_Template".
    ''' Readers must use this constant rather than build the key from its name. A StartsWith on
    ''' "HK_" or "HK_ScaleFeed" does not return it.
    ''' </summary>
    Public Const HK_ScaleFeedLineHoppers_Template As String = "HKZScaleFeedLineHoppers_Template"
#End Region


#Region "other"
    ''' <summary>
    ''' A Contains match on "LightDimmer" returns three keys: this one and the LightDimmerDevice
    ''' keys of the two light-per-day blocks.
    ''' </summary>
    Public Const Rled_LightDimmer As String = "Rled_LightDimmer"
#End Region

    ''' <summary>
    ''' Const members are implicitly Shared, so callers reach every key through the class name. This
    ''' constructor sets nothing, and no instance is needed to read a key.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
