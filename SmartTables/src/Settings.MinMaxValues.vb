' Supplies the allowed numeric range for each editable setting row in the Settings smart table.
' GetMinMaxValue reads the setting name from the row, picks a case by that name, and fills the
' shared m_objNumricMinMaxValue field with a minimum and maximum. Many bounds are not fixed: they
' are read at call time from another row of the same DataTable through
' Utilities.GetValueFromGridByName. A change to one row therefore shifts the range offered for its
' partner row on the next call.
Imports DalnoMex
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable


    ''' <summary>
    ''' Overrides the base cSmartTable range lookup. Only row_num and dt_table decide the result.
    ''' The returned object always carries an empty Message, and a name matched by no case gets both
    ''' bounds at 0.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject


        ' Reset all three fields first, because the same field is written again on every call.
        ' Without this, a row with no matching case would return the previous row's bounds.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' Column 0 of the row holds the setting name. The Select Case below matches it exactly and
        ' case-sensitively, so a name with different spelling or spacing falls through to the 0..0
        ' default.
        Dim the_var_name As String = dt_table.Rows(row_num).Item(0)

        Select Case the_var_name

            ' The fan speed pairs bound each other. A min row runs from 0 up to its max row's
            ' current value, and a max row runs from its min row's value up to 100. For example,
            ' if SetVarFanBySpeedMaxSpeed holds 80 and SetVarFanBySpeedMinSpeed holds 20, the min
            ' row is limited to 0..80 and the max row to 20..100.
            Case "SetVarFanBySpeedMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedMaxSpeed", 0, 0, Nothing)

            Case "SetVarFanBySpeedMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVarFanBySpeedFirstMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedFirstMaxSpeed", 0, 0, Nothing)

            Case "SetVarFanBySpeedFirstMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedFirstMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVarFanBySpeedSecondMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedSecondMaxSpeed", 0, 0, Nothing)


            Case "SetVarFanBySpeedSecondMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedSecondMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVarFanBySpeedThirdMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedThirdMaxSpeed", 0, 0, Nothing)


            Case "SetVarFanBySpeedThirdMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedThirdMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVarFanBySpeedLastMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedLastMaxSpeed", 0, 0, Nothing)

            Case "SetVarFanBySpeedLastMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarFanBySpeedLastMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            ' The SetVar2 block repeats the same min/max pairing for the second fan group. It
            ' keeps the same 0 and 100 outer limits and ends with the same rule.
            Case "SetVar2FanBySpeedMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedMaxSpeed", 0, 0, Nothing)

            Case "SetVar2FanBySpeedMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVar2FanBySpeedLastMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedLastMaxSpeed", 0, 0, Nothing)

            Case "SetVar2FanBySpeedLastMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedLastMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVar2FanBySpeedFirstMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedFirstMaxSpeed", 0, 0, Nothing)

            Case "SetVar2FanBySpeedFirstMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedFirstMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVar2FanBySpeedSecondMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedSecondMaxSpeed", 0, 0, Nothing)

            Case "SetVar2FanBySpeedSecondMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedSecondMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "SetVar2FanBySpeedThirdMinSpeed"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedThirdMaxSpeed", 0, 0, Nothing)


            Case "SetVar2FanBySpeedThirdMaxSpeed"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVar2FanBySpeedThirdMinSpeed", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            ' The heat min/max pair follows the same mutual-bound pattern, using a 0..100 outer
            ' range.
            Case "SetVarHeatMin"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetVarHeatMax", 0, 0, Nothing)

            Case "SetVarHeatMax"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetVarHeatMin", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            ' For each curtain, position 3 cannot go below position 2, and position 5 cannot go
            ' below position 4. The natural max open cannot go below the natural min open, and
            ' each has a fixed ceiling of 100.
            Case "Curt1_Min_Vent_Pos3"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt1_Min_Vent_Pos2", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "Curt1_Min_Vent_Pos5"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt1_Min_Vent_Pos4", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "Curt1_Natural_MaxOpen"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt1_Natural_MinOpen", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "Curt2_Min_Vent_Pos3"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt2_Min_Vent_Pos2", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "Curt2_Min_Vent_Pos5"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt2_Min_Vent_Pos4", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            Case "Curt2_Natural_MaxOpen"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "Curt2_Natural_MinOpen", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            ' Here the upper limit is 999, not 100. This day row may not be set below the row it
            ' pairs with.
            Case "SetNaturalToDay"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetNaturalFromDay", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 999

            ' The lower bound comes from SetNaturalMaxWind and the ceiling is 99. With a max wind
            ' of 30, for example, this row accepts 30..99.
            Case "SetNaturalExitWind"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetNaturalMaxWind", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 99

            ' The inlet min/max pair uses the same cross-reference as the fan speeds, on a 0..100
            ' scale.
            Case "SetInletMinOpen"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = Utilities.GetValueFromGridByName(dt_table, "SetInletMaxOpen", 0, 0, Nothing)

            Case "SetInletMaxOpen"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetInletMinOpen", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

            ' This row's lower bound is the inlet max open, not the inlet min. If SetInletMaxOpen
            ' is 60, the allowed range is 60..100, and raising max open later narrows this range.
            Case "SetInletPositionFan"
                m_objNumricMinMaxValue.MinValue = Utilities.GetValueFromGridByName(dt_table, "SetInletMaxOpen", 0, 0, Nothing)
                m_objNumricMinMaxValue.MaxValue = 100

        End Select



        ' Return the field that was filled above. Rows whose names match no case come back with 0
        ' for both bounds and an empty Message.
        Return m_objNumricMinMaxValue




    End Function




End Class
