' Collects the Settings table's records in one private nested container, whose constructor sizes
' each curtain's fan-position array and initializes the three by-speed fan records.
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable

    Private Class structSettings
        Public TriacSetting As SM_VAR_FAN
        Public VarFanSetting As SM_VAR_FAN
        Public TriacSettingBySpeed As SM_VAR_FAN_BY_SPEED
        Public VarFanSettingBySpeed As SM_VAR_FAN_BY_SPEED
        Public VarFan2SettingBySpeed As SM_VAR_FAN_BY_SPEED

        Public VariableHeatsetting As SM_VAR_HEAT
        ''' <summary>
        ''' VB array bounds give the upper index, so this holds two entries (0 and 1) and
        ''' OnOffFanSetting holds eight.
        ''' </summary>
        Public MvFanSetting(1) As SM_MV_FAN
        Public OnOffFanSetting(7) As SM_ON_OFF_FAN
        Public CoolingSetting As SM_COOLING
        Public RoomHeatSetting As SM_ROOM_HEAT
        Public FloorHeatSetting As SM_FLOOR_HEAT


        Public CurtainSetting(1) As SM_SET_Curtain

        Public NaturalSeeting As SM_NATURAL_CON
        Public InletSetting As SM_INLET
        Public TimerSetting(2) As SM_TIMER
        Public LightSetting(4) As SM_LIGHT


        Public Sub New()
            For index = 0 To 1
                ' Short(6) makes seven entries, indexes 0 to 6. The loop bound 1 matches
                ' CurtainSetting's upper bound.
                CurtainSetting(index).Min_Vent_Pos_ForFan = New Short(6) {}
            Next
            ' Declaring these fields does not call initialize, so each one is called here.
            TriacSettingBySpeed.initialize()
            VarFanSettingBySpeed.initialize()
            VarFan2SettingBySpeed.initialize()
        End Sub
    End Class

End Class
