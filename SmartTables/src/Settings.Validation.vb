' Validates a single edited cell of the settings table and returns a result object holding an
' error code, a message and a copy of the table with any accepted or adjusted values. The setting
' name in the row's first column picks the rule: fixed bounds, bounds passed through DiffToView,
' bounds read from the neighbouring row, or a pass-through with no range check. Some settings also
' push their neighbour row so that a linked pair stays ordered. The copy and help_array are
' written together, and help_array supplies the value to restore when a check fails, so every path
' that stores a value updates both.
Partial Public Class Settings
    Inherits SolnoLio.cSmartTable
    ''' <summary>
    ''' Overrides the base table check. row_num and col_num index the edited cell in
    ''' TableDataBeforeChange, and value is the raw text entered. Results go into the shared
    ''' m_objCheckValidationResult, so each call resets its fields first and callers receive the
    ''' same object every time.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        ' Both bounds start at 0, so a setting name that no case matches is checked against 0 and
        ' 0.
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim Setting As String
        ' one_diff is the gap forced between linked on/off temperatures further down. It passes
        ' through DiffToView like the other temperature bounds.
        Dim one_diff As Object = DiffToView(0.2)
        ' Work happens on a copy, so the caller's table stays untouched. Every change, including
        ' neighbour adjustments, lands in this copy.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""
        ' A nonzero default check ends the call before any cell is written, so the copy stays
        ' equal to the table as it was before the change.
        If CheckDefaultValidation(value) <> 0 Then
            Return m_objCheckValidationResult
        End If
        ' The key is the first-column text up to the first dot, so "SetVarHeatMin.x" and
        ' "SetVarHeatMin" select the same case. Text without a dot is used whole.
        Setting = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split("."c)(0)
        Select Case Setting
            Case "SetVarHeatTempOn"
                ' Temperature bounds are written as literals and passed through DiffToView before
                ' comparison, so the accepted range follows what DiffToView returns, not the
                ' literals themselves.
                min_val = DiffToView(-9.9)
                max_val = DiffToView(19.8)
            Case "SetVarHeatTempOff"
                min_val = DiffToView(-9.7)
                max_val = DiffToView(20)
            Case "SetVarHeatTempBand"
                min_val = DiffToView(0)
                max_val = DiffToView(20)
            Case "SetVarHeatMin"
                min_val = 0
                ' The upper bound is the value in the row directly below, so this case relies on
                ' the matching maximum sitting next in the table. For example, with 60 below, the
                ' entry is checked against 0 and 60.
                max_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)
            Case "SetVarHeatMax"
                ' This mirrors the minimum: the row above supplies the lower bound, so a maximum
                ' is checked against its minimum.
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "SetVarHeatMinVolt", "SetVarHeatMaxVolt", "SetVarFanBySpeedMinVolt", "SetVarFanBySpeedMaxVolt", "SetVar2FanBySpeedMinVolt", "SetVar2FanBySpeedMaxVolt"
                min_val = 0
                max_val = 10
            Case "SetVarFanBySpeedDiff", "SetVar2FanBySpeedDiff"
                min_val = DiffToView(-9.9)
                max_val = DiffToView(20)
            Case "SetVarFanBySpeedTempBand", "SetVar2FanBySpeedTempBand"
                min_val = DiffToView(0)
                max_val = DiffToView(20)
            Case "SetVarFanBySpeed_MVOff", "SetVar2FanBySpeed_MVOff"
                min_val = DiffToView(-20)
                max_val = DiffToView(1)
            Case "SetVarFanBySpeed_MVDay", "SetVar2FanBySpeed_MVDay"
                min_val = 0
                max_val = 999
            ' Each of the five fan speed steps pairs a minimum with the maximum in the row below
            ' it. The pair is checked the same way as the heat minimum and maximum.
            Case "SetVarFanBySpeedMinSpeed", "SetVarFanBySpeedFirstMinSpeed", "SetVarFanBySpeedSecondMinSpeed", "SetVarFanBySpeedThirdMinSpeed", "SetVarFanBySpeedLastMinSpeed"
                min_val = 0
                max_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)
            Case "SetVarFanBySpeedMaxSpeed", "SetVarFanBySpeedFirstMaxSpeed", "SetVarFanBySpeedSecondMaxSpeed", "SetVarFanBySpeedThirdMaxSpeed", "SetVarFanBySpeedLastMaxSpeed"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "SetVar2FanBySpeedMinSpeed", "SetVar2FanBySpeedFirstMinSpeed", "SetVar2FanBySpeedSecondMinSpeed", "SetVar2FanBySpeedThirdMinSpeed", "SetVar2FanBySpeedLastMinSpeed"
                min_val = 0
                max_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)
            Case "SetVar2FanBySpeedMaxSpeed", "SetVar2FanBySpeedFirstMaxSpeed", "SetVar2FanBySpeedSecondMaxSpeed", "SetVar2FanBySpeedThirdMaxSpeed", "SetVar2FanBySpeedLastMaxSpeed"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "SetFloorHeatTempOn"
                min_val = DiffToView(-9.9)
                max_val = DiffToView(9.7)
                ' When the new on value is in range and not below the row beneath, that row is
                ' raised to value plus one_diff. For example, entering 6 while the row below holds
                ' 5 sets it to 6 + one_diff. This happens before the final range check but under
                ' the same check, so it only occurs when the edit itself is accepted.
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value >= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = Val(value) + one_diff
                    help_array(row_num + 1, col_num) = Val(value) + one_diff
                End If
            Case "SetFloorHeatTempOff"
                min_val = DiffToView(-9.7)
                max_val = DiffToView(9.9)
                ' The off value works the other way. If it is at or below the row above, that row
                ' is set to value minus one_diff, so the pair stays one_diff apart.
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value <= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = value - one_diff
                    help_array(row_num - 1, col_num) = value - one_diff
                End If
            Case "SetRoomHeatTempOn"
                min_val = DiffToView(-9.9)
                max_val = DiffToView(9.7)
                ' The room pair follows the same rule as the floor on value, including the push of
                ' the row below by one_diff.
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value >= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = Val(value) + one_diff
                    help_array(row_num + 1, col_num) = Val(value) + one_diff
                End If
            Case "SetRoomHeatTempOff"
                min_val = DiffToView(-9.7)
                max_val = DiffToView(9.9)
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value <= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = value - one_diff
                    help_array(row_num - 1, col_num) = value - one_diff
                End If
            Case "SetMVFan1TempOn", "SetMVFan1TempOff"
                min_val = DiffToView(-20)
                max_val = DiffToView(20)
            Case "SetMVFan1MVOff", "SetMVFan2MVOff"
                min_val = DiffToView(-20)
                max_val = DiffToView(1.5)
            Case "SetMVFan1MVDay", "SetMVFan2MVDay"
                min_val = 0
                max_val = 999
            Case "SetMVFan2TempOn", "SetMVFan2TempOff"
                min_val = DiffToView(-20)
                max_val = DiffToView(20)
            Case "SetFan3TempOn", "SetFan3TempOff", "SetFan4TempOn", "SetFan4TempOff", "SetFan5TempOn", "SetFan5TempOff", "SetFan6TempOn", "SetFan6TempOff", "SetFan7TempOn", "SetFan7TempOff", "SetFan8TempOn", "SetFan8TempOff", "SetFan9TempOn", "SetFan9TempOff"
                min_val = DiffToView(-9.9)
                max_val = DiffToView(20)
            Case "SetCoolTempOn"
                min_val = DiffToView(0)
                max_val = DiffToView(20)
            Case "SetCoolTempOff"
                min_val = DiffToView(-0.2)
                max_val = DiffToView(19.8)
            Case "SetCoolTempHum"
                min_val = 0
                max_val = 100
            Case "SetCoolOn", "SetCoolOff"
                min_val = 0
                max_val = 999
            ' Light periods are stored as typed with no range check and return at once with error
            ' code 0. The timer periods, natural times and sensors below do the same.
            Case "SetLightFrom1", "SetLightTo1", "SetLightFrom2", "SetLightTo2", "SetLightFrom3", "SetLightTo3", "SetLightFrom4", "SetLightTo4", "SetLightFrom5", "SetLightTo5"
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
            Case "SetTimerFrom1", "SetTimerTo1", "SetTimerFrom2", "SetTimerTo2", "SetTimerFrom3", "SetTimerTo3"
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
            Case "SetTimerOn1", "SetTimerOff1", "SetTimerOn2", "SetTimerOff2", "SetTimerOn3", "SetTimerOff3"
                min_val = 0
                max_val = 9999
            Case "Curt1_Min_Vent_Pos1", "Curt1_Min_Vent_Pos6", "Curt1_Min_Vent_Pos7"
                min_val = 0
                max_val = 100
            Case "Curt1_Min_Vent_Pos2", "Curt1_Min_Vent_Pos4"
                min_val = 0
                max_val = 100
                ' Positions 2 and 4 drag the next row up to the same value when they meet or pass
                ' it. Positions 3 and 5 are then bounded below by the row above, so each pair
                ' stays non-decreasing.
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value >= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                    help_array(row_num + 1, col_num) = value
                End If
            Case "Curt1_Min_Vent_Pos3", "Curt1_Min_Vent_Pos5"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "Curt1_Min_Vent_Pos_ForFan0", "Curt1_Min_Vent_Pos_ForFan1", "Curt1_Min_Vent_Pos_ForFan2", "Curt1_Min_Vent_Pos_ForFan5"
                min_val = 0
                max_val = 100
            Case "Curt1_Natural_OpenDiff"
                min_val = DiffToView(-19.5)
                max_val = DiffToView(20)
            Case "Curt1_Natural_CloseDiff"
                min_val = DiffToView(-20)
                max_val = DiffToView(19.5)
            Case "Curt1_Natural_delay"
                ' The natural delay is checked with a lower bound of 10 rather than 0.
                min_val = 10
                max_val = 999
            Case "Curt1_Natural_MinOpen"
                min_val = 0
                max_val = 100
            Case "Curt1_Natural_MaxOpen"
                ' Max open is bounded below by min open in the row above.
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "Curt1_Natural_Step_Size", "Curt1_NaturalMinOpenWindSpeedIn", "Curt1_Natural_MinOpenWindSpeedOut"
                min_val = 0
                max_val = 100
            Case "Curt1_Natural_WindDirFrom", "Curt1_Natural_WindDirTo"
                min_val = 0
                max_val = 360
            Case "Curt1_Natural_CloseWindSpeed"
                min_val = 0
                max_val = 99
            Case "Curt2_Min_Vent_Pos1", "Curt2_Min_Vent_Pos6", "Curt2_Min_Vent_Pos7"
                min_val = 0
                max_val = 100
            Case "Curt2_Min_Vent_Pos2", "Curt2_Min_Vent_Pos4"
                min_val = 0
                max_val = 100
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value >= Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                    help_array(row_num + 1, col_num) = value
                End If
            Case "Curt2_Min_Vent_Pos3", "Curt2_Min_Vent_Pos5"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "Curt2_Min_Vent_Pos_ForFan2", "Curt2_Min_Vent_Pos_ForFan3", "Curt2_Min_Vent_Pos_ForFan4", "Curt2_Min_Vent_Pos_ForFan5", "Curt2_Min_Vent_Pos_ForFan6"
                min_val = 0
                max_val = 100
            Case "Curt2_Natural_OpenDiff"
                min_val = DiffToView(-19.5)
                max_val = DiffToView(20)
            Case "Curt2_Natural_CloseDiff"
                min_val = DiffToView(-20)
                max_val = DiffToView(19.5)
            Case "Curt2_Natural_delay"
                min_val = 10
                max_val = 999
            Case "Curt2_Natural_MinOpen"
                min_val = 0
                max_val = 100
            Case "Curt2_Natural_MaxOpen"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "Curt2_Natural_Step_Size", "Curt2_NaturalMinOpenWindSpeedIn", "Curt2_Natural_MinOpenWindSpeedOut"
                min_val = 0
                max_val = 100
            Case "Curt2_Natural_WindDirFrom", "Curt2_Natural_WindDirTo"
                min_val = 0
                max_val = 360
            Case "Curt2_Natural_CloseWindSpeed"
                min_val = 0
                max_val = 99
            Case "SetNaturalFromDay"
                min_val = 1
                max_val = 999
            Case "SetNaturalToDay"
                ' The end day is bounded below by the start day in the row above. For example, a
                ' start day of 30 requires an end day of at least 30 to pass.
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 999
            Case "SetNaturalFromTime", "SetNaturalToTime"
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
            Case "SetNaturalLowTempDiff", "SetNaturalLowTempOutDiff"
                min_val = DiffToView(-30)
                max_val = DiffToView(0)
            Case "SetNaturalHiTempDiff", "SetNaturalHiTempOutDiff"
                min_val = DiffToView(0)
                max_val = DiffToView(30)
            Case "SetNaturalTempBand"
                min_val = DiffToView(0.3)
                max_val = DiffToView(20)
            Case "SetNaturalMaxWind"
                min_val = 0
                max_val = 99
            Case "SetNaturalExitWind"
                ' Exit wind is bounded below by the maximum wind in the row above.
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 99
            Case "SetInletMinOpen"
                min_val = 0
                ' Min open is capped by max open in the next row.
                max_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)
            Case "SetInletMaxOpen"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
                ' Max open sits between min open above and 100. If it exceeds the row below, that
                ' row is lifted to the same value, and that row's own case keeps it at or above
                ' max open, so the three rows stay ordered. The comparison is strict here, so an
                ' equal value leaves the row below unchanged.
                If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) AndAlso value > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                    help_array(row_num + 1, col_num) = value
                End If
            Case "SetInletPositionFan"
                min_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
                max_val = 100
            Case "SetInletMaxVolt", "SetInletMinVolt"
                min_val = 0
                max_val = 10
            Case "SetFloorHeatSensor", "SetVarHeatSensor"
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
        End Select
        ' Every case that did not return early ends here with the bounds chosen above.
        If DalnoMex.Utilities.CheckMinMaxValue(value, min_val, max_val) = False Then
            m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.CheckValidationFailed
            ' The message key receives min, "..." and max as its three fill-in values.
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String) From {min_val.ToString, "...", max_val.ToString})
            ' On failure the cell reverts to the value help_array holds for it, so the rejected
            ' text never stays in the copy. Any neighbour push above was skipped under the same
            ' check.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        Else
            ' On success the copy and help_array both take the new value. That value becomes the
            ' restore point for the next failed edit of this cell.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value
        End If
        Return m_objCheckValidationResult
    End Function
End Class
