''' <summary>
''' Fixed text names for the Smart controller's settings and history entries, grouped by device:
''' target temperature curves, MinVent, alarms, variable heat, two fan-by-speed sets, floor and room
''' heat, MV fans and fans 3 to 9, cooling, light and timer windows, natural ventilation, inlet and
''' two curtains. Each entry is a Const String, so its text is compiled into every caller, and any
''' lookup or comparison against it depends on the exact spelling, case and spacing. Most values
''' repeat the constant's own name, but the HistorySmart entries differ and several hold spaces. The
''' class has no state and no order of use.
''' </summary>
Public Class SMART_MDT
    ''' <summary>
    ''' Target temperature curve entries: one None entry, then 2Point1 to 2Point4 (four entries) and
    ''' 4Point1 to 4Point8 (eight entries); the digits are part of the names as they stand.
    ''' </summary>
    Public Const TargetTempCurveNone As String = "TargetTempCurveNone"
    Public Const TargetTempCurve2Point1 As String = "TargetTempCurve2Point1"
    Public Const TargetTempCurve2Point2 As String = "TargetTempCurve2Point2"
    Public Const TargetTempCurve2Point3 As String = "TargetTempCurve2Point3"
    Public Const TargetTempCurve2Point4 As String = "TargetTempCurve2Point4"
    Public Const TargetTempCurve4Point1 As String = "TargetTempCurve4Point1"
    Public Const TargetTempCurve4Point2 As String = "TargetTempCurve4Point2"
    Public Const TargetTempCurve4Point3 As String = "TargetTempCurve4Point3"
    Public Const TargetTempCurve4Point4 As String = "TargetTempCurve4Point4"
    Public Const TargetTempCurve4Point5 As String = "TargetTempCurve4Point5"
    Public Const TargetTempCurve4Point6 As String = "TargetTempCurve4Point6"
    Public Const TargetTempCurve4Point7 As String = "TargetTempCurve4Point7"
    Public Const TargetTempCurve4Point8 As String = "TargetTempCurve4Point8"
    ''' <summary>
    ''' MinVent has a base on/off time pair, then an on/off pair for each of four day steps: First,
    ''' Secondt, Third and Last. The Secondt spelling is in both the name and the value, so any text
    ''' matched against it must use that spelling.
    ''' </summary>
    Public Const MinVentOnTime As String = "MinVentOnTime"
    Public Const MinVentOffTime As String = "MinVentOffTime"
    Public Const MinVentFirstDayOn As String = "MinVentFirstDayOn"
    Public Const MinVentFirstDayOff As String = "MinVentFirstDayOff"
    Public Const MinVentSecondtDayOn As String = "MinVentSecondtDayOn"
    Public Const MinVentSecondtDayOff As String = "MinVentSecondtDayOff"
    Public Const MinVentThirdDayOn As String = "MinVentThirdDayOn"
    Public Const MinVentThirdDayOff As String = "MinVentThirdDayOff"
    Public Const MinVentLastDayOn As String = "MinVentLastDayOn"
    Public Const MinVentLastDayOff As String = "MinVentLastDayOff"
    ''' <summary>
    ''' Three alarm entries, a delay plus high and low temperature limits, each value equal to its
    ''' name.
    ''' </summary>
    Public Const AlarmDelay As String = "AlarmDelay"
    Public Const AlarmHiTemp As String = "AlarmHiTemp"
    Public Const AlarmLowTemp As String = "AlarmLowTemp"
    ''' <summary>
    ''' History entries break the name-equals-value pattern: HistorySmart_Day holds "GrowthDay",
    ''' HistorySmart_Time holds "Time", and the temperature entries carry spaces, for example "Avg
    ''' Temp" for HistorySmart_TempAvg, so text matched against them must include that space.
    ''' </summary>
    Public Const HistorySmart_Day As String = "GrowthDay"
    Public Const HistorySmart_Time As String = "Time"
    Public Const HistorySmart_Hum As String = "Hum"
    Public Const HistorySmart_TempAvg As String = "Avg Temp"
    Public Const HistorySmart_TempTarget As String = "Target Temp"
    Public Const HistorySmart_TempMax As String = "Max Temp"
    Public Const HistorySmart_TempMin As String = "Min Temp"
    ''' <summary>
    ''' Temp1 to Temp3 have no space while the outside entry is "Out Temp", so entries in one group
    ''' differ in form and each must be used exactly as written.
    ''' </summary>
    Public Const HistorySmart_Temp1 As String = "Temp1"
    Public Const HistorySmart_Temp2 As String = "Temp2"
    Public Const HistorySmart_Temp3 As String = "Temp3"
    Public Const HistorySmart_TempOut As String = "Out Temp"
    Public Const HistorySmart_Water As String = "Water"
    Public Const HistorySmart_Feed As String = "Feed"
    ''' <summary>
    ''' Variable heat uses eight entries: on and off temperatures, a band, a Min and Max pair, a
    ''' sensor choice and a MinVolt and MaxVolt pair.
    ''' </summary>
    Public Const SetVarHeatTempOn As String = "SetVarHeatTempOn"
    Public Const SetVarHeatTempOff As String = "SetVarHeatTempOff"
    Public Const SetVarHeatTempBand As String = "SetVarHeatTempBand"
    Public Const SetVarHeatMin As String = "SetVarHeatMin"
    Public Const SetVarHeatMax As String = "SetVarHeatMax"
    Public Const SetVarHeatSensor As String = "SetVarHeatSensor"
    Public Const SetVarHeatMinVolt As String = "SetVarHeatMinVolt"
    Public Const SetVarHeatMaxVolt As String = "SetVarHeatMaxVolt"
    ''' <summary>
    ''' System entries come in two forms. The Smart10D set has Tunnel and Relay 2, 8, 9 and 10,
    ''' while the plain set has only Tunnel and Relay 2 and 8, so no plain SystemRelay9 or
    ''' SystemRelay10 exists here.
    ''' </summary>
    Public Const SystemTunnelSmart10D As String = "SystemTunnelSmart10D"
    Public Const SystemRelay2Smart10D As String = "SystemRelay2Smart10D"
    Public Const SystemRelay8Smart10D As String = "SystemRelay8Smart10D"
    Public Const SystemRelay9Smart10D As String = "SystemRelay9Smart10D"
    Public Const SystemRelay10Smart10D As String = "SystemRelay10Smart10D"
    Public Const SystemTunnel As String = "SystemTunnel"
    Public Const SystemRelay2 As String = "SystemRelay2"
    Public Const SystemRelay8 As String = "SystemRelay8"
    ''' <summary>
    ''' The first fan-by-speed set has sixteen entries: Diff, TempBand, MVOff, MVDay, a
    ''' MinVolt/MaxVolt pair, a MinSpeed/MaxSpeed pair, and a min/max speed pair for each of First,
    ''' Second, Third and Last.
    ''' </summary>
    Public Const SetVarFanBySpeedDiff As String = "SetVarFanBySpeedDiff"
    Public Const SetVarFanBySpeedTempBand As String = "SetVarFanBySpeedTempBand"
    Public Const SetVarFanBySpeed_MVOff As String = "SetVarFanBySpeed_MVOff"
    Public Const SetVarFanBySpeed_MVDay As String = "SetVarFanBySpeed_MVDay"
    Public Const SetVarFanBySpeedMinVolt As String = "SetVarFanBySpeedMinVolt"
    Public Const SetVarFanBySpeedMaxVolt As String = "SetVarFanBySpeedMaxVolt"
    Public Const SetVarFanBySpeedMinSpeed As String = "SetVarFanBySpeedMinSpeed"
    Public Const SetVarFanBySpeedMaxSpeed As String = "SetVarFanBySpeedMaxSpeed"
    Public Const SetVarFanBySpeedFirstMinSpeed As String = "SetVarFanBySpeedFirstMinSpeed"
    Public Const SetVarFanBySpeedFirstMaxSpeed As String = "SetVarFanBySpeedFirstMaxSpeed"
    Public Const SetVarFanBySpeedSecondMinSpeed As String = "SetVarFanBySpeedSecondMinSpeed"
    Public Const SetVarFanBySpeedSecondMaxSpeed As String = "SetVarFanBySpeedSecondMaxSpeed"
    Public Const SetVarFanBySpeedThirdMinSpeed As String = "SetVarFanBySpeedThirdMinSpeed"
    Public Const SetVarFanBySpeedThirdMaxSpeed As String = "SetVarFanBySpeedThirdMaxSpeed"
    Public Const SetVarFanBySpeedLastMinSpeed As String = "SetVarFanBySpeedLastMinSpeed"
    Public Const SetVarFanBySpeedLastMaxSpeed As String = "SetVarFanBySpeedLastMaxSpeed"
    ''' <summary>
    ''' The SetVar2 set uses the same sixteen suffixes as the SetVarFanBySpeed set, but in a
    ''' different order, with TempBand and Diff last. The order carries no meaning, because each
    ''' entry is a separate constant.
    ''' </summary>
    Public Const SetVar2FanBySpeed_MVOff As String = "SetVar2FanBySpeed_MVOff"
    Public Const SetVar2FanBySpeed_MVDay As String = "SetVar2FanBySpeed_MVDay"
    Public Const SetVar2FanBySpeedMinVolt As String = "SetVar2FanBySpeedMinVolt"
    Public Const SetVar2FanBySpeedMaxVolt As String = "SetVar2FanBySpeedMaxVolt"
    Public Const SetVar2FanBySpeedMinSpeed As String = "SetVar2FanBySpeedMinSpeed"
    Public Const SetVar2FanBySpeedMaxSpeed As String = "SetVar2FanBySpeedMaxSpeed"
    Public Const SetVar2FanBySpeedFirstMinSpeed As String = "SetVar2FanBySpeedFirstMinSpeed"
    Public Const SetVar2FanBySpeedFirstMaxSpeed As String = "SetVar2FanBySpeedFirstMaxSpeed"
    Public Const SetVar2FanBySpeedSecondMinSpeed As String = "SetVar2FanBySpeedSecondMinSpeed"
    Public Const SetVar2FanBySpeedSecondMaxSpeed As String = "SetVar2FanBySpeedSecondMaxSpeed"
    Public Const SetVar2FanBySpeedThirdMinSpeed As String = "SetVar2FanBySpeedThirdMinSpeed"
    Public Const SetVar2FanBySpeedThirdMaxSpeed As String = "SetVar2FanBySpeedThirdMaxSpeed"
    Public Const SetVar2FanBySpeedLastMinSpeed As String = "SetVar2FanBySpeedLastMinSpeed"
    Public Const SetVar2FanBySpeedLastMaxSpeed As String = "SetVar2FanBySpeedLastMaxSpeed"
    Public Const SetVar2FanBySpeedTempBand As String = "SetVar2FanBySpeedTempBand"
    Public Const SetVar2FanBySpeedDiff As String = "SetVar2FanBySpeedDiff"
    ''' <summary>
    ''' Floor heat has on and off temperatures plus a sensor entry. Room heat, further down, has
    ''' only the on and off temperatures and no sensor entry.
    ''' </summary>
    Public Const SetFloorHeatTempOn As String = "SetFloorHeatTempOn"
    Public Const SetFloorHeatTempOff As String = "SetFloorHeatTempOff"
    Public Const SetFloorHeatSensor As String = "SetFloorHeatSensor"
    ''' <summary>
    ''' MVFan1 and MVFan2 each have an MVDay, an MVOff and an on/off temperature pair. The room heat
    ''' entries sit between the two fan groups.
    ''' </summary>
    Public Const SetMVFan1MVDay As String = "SetMVFan1MVDay"
    Public Const SetMVFan1MVOff As String = "SetMVFan1MVOff"
    Public Const SetMVFan1TempOff As String = "SetMVFan1TempOff"
    Public Const SetMVFan1TempOn As String = "SetMVFan1TempOn"
    Public Const SetRoomHeatTempOn As String = "SetRoomHeatTempOn"
    Public Const SetRoomHeatTempOff As String = "SetRoomHeatTempOff"
    Public Const SetMVFan2MVDay As String = "SetMVFan2MVDay"
    Public Const SetMVFan2MVOff As String = "SetMVFan2MVOff"
    Public Const SetMVFan2TempOff As String = "SetMVFan2TempOff"
    Public Const SetMVFan2TempOn As String = "SetMVFan2TempOn"
    ''' <summary>
    ''' Fans 3 to 9 have only an on and an off temperature each, fourteen entries in all, with no MV
    ''' entries, unlike fans 1 and 2.
    ''' </summary>
    Public Const SetFan3TempOn As String = "SetFan3TempOn"
    Public Const SetFan3TempOff As String = "SetFan3TempOff"
    Public Const SetFan4TempOn As String = "SetFan4TempOn"
    Public Const SetFan4TempOff As String = "SetFan4TempOff"
    Public Const SetFan5TempOn As String = "SetFan5TempOn"
    Public Const SetFan5TempOff As String = "SetFan5TempOff"
    Public Const SetFan6TempOn As String = "SetFan6TempOn"
    Public Const SetFan6TempOff As String = "SetFan6TempOff"
    Public Const SetFan7TempOn As String = "SetFan7TempOn"
    Public Const SetFan7TempOff As String = "SetFan7TempOff"
    Public Const SetFan8TempOn As String = "SetFan8TempOn"
    Public Const SetFan8TempOff As String = "SetFan8TempOff"
    Public Const SetFan9TempOn As String = "SetFan9TempOn"
    Public Const SetFan9TempOff As String = "SetFan9TempOff"
    ''' <summary>
    ''' Cooling has on and off temperatures, a TempHum entry, and separate On and Off entries
    ''' without Temp in their names, five entries in all.
    ''' </summary>
    Public Const SetCoolTempOn As String = "SetCoolTempOn"
    Public Const SetCoolTempOff As String = "SetCoolTempOff"
    Public Const SetCoolTempHum As String = "SetCoolTempHum"
    Public Const SetCoolOn As String = "SetCoolOn"
    Public Const SetCoolOff As String = "SetCoolOff"
    ''' <summary>
    ''' Light has five From/To windows numbered 1 to 5. The timers below have three windows, each
    ''' with From, To, On and Off, which makes twelve timer entries.
    ''' </summary>
    Public Const SetLightFrom1 As String = "SetLightFrom1"
    Public Const SetLightTo1 As String = "SetLightTo1"
    Public Const SetLightFrom2 As String = "SetLightFrom2"
    Public Const SetLightTo2 As String = "SetLightTo2"
    Public Const SetLightFrom3 As String = "SetLightFrom3"
    Public Const SetLightTo3 As String = "SetLightTo3"
    Public Const SetLightFrom4 As String = "SetLightFrom4"
    Public Const SetLightTo4 As String = "SetLightTo4"
    Public Const SetLightFrom5 As String = "SetLightFrom5"
    Public Const SetLightTo5 As String = "SetLightTo5"
    Public Const SetTimerFrom1 As String = "SetTimerFrom1"
    Public Const SetTimerTo1 As String = "SetTimerTo1"
    Public Const SetTimerOn1 As String = "SetTimerOn1"
    Public Const SetTimerOff1 As String = "SetTimerOff1"
    Public Const SetTimerFrom2 As String = "SetTimerFrom2"
    Public Const SetTimerTo2 As String = "SetTimerTo2"
    Public Const SetTimerOn2 As String = "SetTimerOn2"
    Public Const SetTimerOff2 As String = "SetTimerOff2"
    Public Const SetTimerFrom3 As String = "SetTimerFrom3"
    Public Const SetTimerTo3 As String = "SetTimerTo3"
    Public Const SetTimerOn3 As String = "SetTimerOn3"
    Public Const SetTimerOff3 As String = "SetTimerOff3"
    ''' <summary>
    ''' Natural ventilation uses a day range and a time range, low and high differences for the
    ''' inside and outside temperature, a band, and two wind entries, MaxWind and ExitWind.
    ''' </summary>
    Public Const SetNaturalFromDay As String = "SetNaturalFromDay"
    Public Const SetNaturalToDay As String = "SetNaturalToDay"
    Public Const SetNaturalFromTime As String = "SetNaturalFromTime"
    Public Const SetNaturalToTime As String = "SetNaturalToTime"
    Public Const SetNaturalLowTempDiff As String = "SetNaturalLowTempDiff"
    Public Const SetNaturalHiTempDiff As String = "SetNaturalHiTempDiff"
    Public Const SetNaturalLowTempOutDiff As String = "SetNaturalLowTempOutDiff"
    Public Const SetNaturalHiTempOutDiff As String = "SetNaturalHiTempOutDiff"
    Public Const SetNaturalTempBand As String = "SetNaturalTempBand"
    Public Const SetNaturalMaxWind As String = "SetNaturalMaxWind"
    Public Const SetNaturalExitWind As String = "SetNaturalExitWind"
    ''' <summary>
    ''' Inlet has a MinVolt/MaxVolt pair, a fan position entry and a MinOpen/MaxOpen pair.
    ''' </summary>
    Public Const SetInletMaxVolt As String = "SetInletMaxVolt"
    Public Const SetInletMinVolt As String = "SetInletMinVolt"
    Public Const SetInletPositionFan As String = "SetInletPositionFan"
    Public Const SetInletMaxOpen As String = "SetInletMaxOpen"
    Public Const SetInletMinOpen As String = "SetInletMinOpen"
    ''' <summary>
    ''' Curtain 1 has Min_Vent positions 1 to 7, then per-fan entries for fans 0, 1, 2, 5 and 6.
    ''' Curtain 2 has positions 1 to 7 and per-fan entries for fans 3, 4, 2, 5 and 6, in that order,
    ''' so only fans 2, 5 and 6 appear for both curtains.
    ''' </summary>
    Public Const Curt1_Min_Vent_Pos1 As String = "Curt1_Min_Vent_Pos1"
    Public Const Curt1_Min_Vent_Pos2 As String = "Curt1_Min_Vent_Pos2"
    Public Const Curt1_Min_Vent_Pos3 As String = "Curt1_Min_Vent_Pos3"
    Public Const Curt1_Min_Vent_Pos4 As String = "Curt1_Min_Vent_Pos4"
    Public Const Curt1_Min_Vent_Pos5 As String = "Curt1_Min_Vent_Pos5"
    Public Const Curt1_Min_Vent_Pos6 As String = "Curt1_Min_Vent_Pos6"
    Public Const Curt1_Min_Vent_Pos7 As String = "Curt1_Min_Vent_Pos7"
    Public Const Curt1_Min_Vent_Pos_ForFan0 As String = "Curt1_Min_Vent_Pos_ForFan0"
    Public Const Curt1_Min_Vent_Pos_ForFan1 As String = "Curt1_Min_Vent_Pos_ForFan1"
    Public Const Curt1_Min_Vent_Pos_ForFan2 As String = "Curt1_Min_Vent_Pos_ForFan2"
    Public Const Curt1_Min_Vent_Pos_ForFan5 As String = "Curt1_Min_Vent_Pos_ForFan5"
    Public Const Curt1_Min_Vent_Pos_ForFan6 As String = "Curt1_Min_Vent_Pos_ForFan6"
    Public Const Curt2_Min_Vent_Pos1 As String = "Curt2_Min_Vent_Pos1"
    Public Const Curt2_Min_Vent_Pos2 As String = "Curt2_Min_Vent_Pos2"
    Public Const Curt2_Min_Vent_Pos3 As String = "Curt2_Min_Vent_Pos3"
    Public Const Curt2_Min_Vent_Pos4 As String = "Curt2_Min_Vent_Pos4"
    Public Const Curt2_Min_Vent_Pos5 As String = "Curt2_Min_Vent_Pos5"
    Public Const Curt2_Min_Vent_Pos6 As String = "Curt2_Min_Vent_Pos6"
    Public Const Curt2_Min_Vent_Pos7 As String = "Curt2_Min_Vent_Pos7"
    Public Const Curt2_Min_Vent_Pos_ForFan3 As String = "Curt2_Min_Vent_Pos_ForFan3"
    Public Const Curt2_Min_Vent_Pos_ForFan4 As String = "Curt2_Min_Vent_Pos_ForFan4"
    Public Const Curt2_Min_Vent_Pos_ForFan2 As String = "Curt2_Min_Vent_Pos_ForFan2"
    Public Const Curt2_Min_Vent_Pos_ForFan5 As String = "Curt2_Min_Vent_Pos_ForFan5"
    Public Const Curt2_Min_Vent_Pos_ForFan6 As String = "Curt2_Min_Vent_Pos_ForFan6"
    ''' <summary>
    ''' Each curtain has eleven natural entries with the same suffixes. The wind-speed pair is
    ''' spelled unevenly: NaturalMinOpenWindSpeedIn has no underscore after Natural, but
    ''' Natural_MinOpenWindSpeedOut has one, in both name and value. Callers must match each form
    ''' exactly as written.
    ''' </summary>
    Public Const Curt1_Natural_OpenDiff As String = "Curt1_Natural_OpenDiff"
    Public Const Curt1_Natural_CloseDiff As String = "Curt1_Natural_CloseDiff"
    Public Const Curt1_Natural_delay As String = "Curt1_Natural_delay"
    Public Const Curt1_Natural_MinOpen As String = "Curt1_Natural_MinOpen"
    Public Const Curt1_Natural_MaxOpen As String = "Curt1_Natural_MaxOpen"
    Public Const Curt1_Natural_Step_Size As String = "Curt1_Natural_Step_Size"
    Public Const Curt1_Natural_WindDirFrom As String = "Curt1_Natural_WindDirFrom"
    Public Const Curt1_Natural_WindDirTo As String = "Curt1_Natural_WindDirTo"
    Public Const Curt1_Natural_CloseWindSpeed As String = "Curt1_Natural_CloseWindSpeed"
    Public Const Curt1_NaturalMinOpenWindSpeedIn As String = "Curt1_NaturalMinOpenWindSpeedIn"
    Public Const Curt1_Natural_MinOpenWindSpeedOut As String = "Curt1_Natural_MinOpenWindSpeedOut"
    Public Const Curt2_Natural_OpenDiff As String = "Curt2_Natural_OpenDiff"
    Public Const Curt2_Natural_CloseDiff As String = "Curt2_Natural_CloseDiff"
    Public Const Curt2_Natural_delay As String = "Curt2_Natural_delay"
    Public Const Curt2_Natural_MinOpen As String = "Curt2_Natural_MinOpen"
    Public Const Curt2_Natural_MaxOpen As String = "Curt2_Natural_MaxOpen"
    Public Const Curt2_Natural_Step_Size As String = "Curt2_Natural_Step_Size"
    Public Const Curt2_Natural_WindDirFrom As String = "Curt2_Natural_WindDirFrom"
    Public Const Curt2_Natural_WindDirTo As String = "Curt2_Natural_WindDirTo"
    Public Const Curt2_Natural_CloseWindSpeed As String = "Curt2_Natural_CloseWindSpeed"
    Public Const Curt2_NaturalMinOpenWindSpeedIn As String = "Curt2_NaturalMinOpenWindSpeedIn"
    Public Const Curt2_Natural_MinOpenWindSpeedOut As String = "Curt2_Natural_MinOpenWindSpeedOut"
End Class
