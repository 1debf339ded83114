' Copies the current values in m_structSettings into a datagridTable. Each value gets one AddRow
' followed by one AddData, with the constant 1 as the third argument, so the table grows strictly
' in the order the methods run. Before adding anything, each method checks whether its equipment
' or feature is configured. It checks m_listDevices keys, entries of
' m_listEnumAnalogOutputsFunctions, m_enumSmartType or AllowNatural, and adds nothing when the
' check fails, so the total row count depends on the installation. Temperature-style values pass
' through DiffToView and clock values through DalnoMex.Utilities.FromNumToTime before storage;
' everything else is stored as read, and indexRow is passed ByRef through every call so each
' caller sees the position the table calls leave it at.
Imports DalnoMex

Partial Public Class Settings
    Inherits SolnoLio.cSmartTable

#Region "structure and enum"


#End Region


#Region "private data members"
#End Region

#Region "Add Rows"

    ''' <summary>
    ''' Runs only when position 1 of m_listEnumAnalogOutputsFunctions is VAR_FAN_BY_SPEED; it checks
    ''' that one position, not the whole list. Rows are added in this order: Diff, Band_Width and
    ''' MV_Off through DiffToView, then MV_FromDay, Volt_Min and Volt_Max unconverted, then the
    ''' curve points. For example, with NUM_OF_ROW_FOR_CYCLE_AND_CURVE equal to 4 the method adds 6
    ''' + 2 × 4 = 14 rows.
    ''' </summary>
    Private Sub AddVarFanSettingRowsBySpeed(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        ' A Byte loop counter, so the loop range 0 to NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1 has to
        ' stay within 0 to 255.
        Dim i As Byte = 0
        If m_listEnumAnalogOutputsFunctions.Item(1) = Analog_Outputs.VAR_FAN_BY_SPEED Then
            ' Every value in this file comes right after its own AddRow, and the methods keep this
            ' one-row-per-value pairing throughout.
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFanSettingBySpeed.Diff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFanSettingBySpeed.Band_Width), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFanSettingBySpeed.MV_Off), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFanSettingBySpeed.MV_FromDay, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFanSettingBySpeed.Volt_Min, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFanSettingBySpeed.Volt_Max, indexRow, 1, indexRow)

            ' Curve points are interleaved as min(0), max(0), min(1), max(1) and so on, not all
            ' minimums followed by all maximums, so anything labelling these rows must follow the
            ' same pairing.
            For i = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.VarFanSettingBySpeed.min(i), indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.VarFanSettingBySpeed.max(i), indexRow, 1, indexRow)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same layout and row order as the first speed fan, but gated on position 2 of the
    ''' analog-output list and read from VarFan2SettingBySpeed. Both fan sections therefore give the
    ''' same number of rows for the same curve size.
    ''' </summary>
    Private Sub AddVarFan2SettingRowsBySpeed(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        Dim i As Byte = 0
        If m_listEnumAnalogOutputsFunctions.Item(2) = Analog_Outputs.VAR_FAN_BY_SPEED Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFan2SettingBySpeed.Diff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFan2SettingBySpeed.Band_Width), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VarFan2SettingBySpeed.MV_Off), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFan2SettingBySpeed.MV_FromDay, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFan2SettingBySpeed.Volt_Min, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VarFan2SettingBySpeed.Volt_Max, indexRow, 1, indexRow)

            ' Same min/max interleaving as the first fan's curve.
            For i = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.VarFan2SettingBySpeed.min(i), indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.VarFan2SettingBySpeed.max(i), indexRow, 1, indexRow)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Uses Contains, so these rows appear when VAR_HEAT is assigned to any analog output, and only
    ''' once even if several outputs carry it. It adds eight rows: Diff_On, Diff_Off and Band_Width
    ''' through DiffToView, then min, max, Sensor, Volt_Min and Volt_Max unconverted.
    ''' </summary>
    Private Sub AddVarHeatSettingRows(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_HEAT) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VariableHeatsetting.Diff_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VariableHeatsetting.Diff_Off), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.VariableHeatsetting.Band_Width), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VariableHeatsetting.min, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VariableHeatsetting.max, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VariableHeatsetting.Sensor, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VariableHeatsetting.Volt_Min, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.VariableHeatsetting.Volt_Max, indexRow, 1, indexRow)

        End If
    End Sub
    ''' <summary>
    ''' Adds five inlet rows, none of them converted, when any analog output carries the INLET
    ''' function.
    ''' </summary>
    Private Sub AddInletSettingRows(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.INLET) Then

            dg_table.AddRow()
            dg_table.AddData(m_structSettings.InletSetting.Min_Open, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.InletSetting.Max_Open, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.InletSetting.Fan2_Pos, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.InletSetting.Volt_Min, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.InletSetting.Volt_Max, indexRow, 1, indexRow)

        End If
    End Sub
    ''' <summary>
    ''' Runs the relay-driven sections in a fixed sequence; each section appends to the end of the
    ''' table, so this call order decides where each block sits. Any section whose device is absent
    ''' adds nothing, and the next one simply follows the last row written.
    ''' </summary>
    Private Sub AddDevicesSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)

        Me.AddFloorHeatSetting(dg_table, indexRow)
        Me.AddRoomHeatSetting(dg_table, indexRow)
        ' Fan1 is the base index AddMVFansSetting uses for both synchronized fans.
        Me.AddMVFansSetting(dg_table, modConst.MV_FAN.Fan1, indexRow)
        Me.AddOnOffFansSetting(dg_table, CType(0, modConst.ON_OFF_FAN), indexRow)
        Me.AddCoolingSetting(dg_table, indexRow)
        ' Light rows go before the timers for every smart type except TUNNEL. The two checks are
        ' complementary, so exactly one of the two AddLightSetting calls runs, and that call still
        ' depends on the LIGHT device.
        If m_enumSmartType <> SmartType.TUNNEL Then
            Me.AddLightSetting(dg_table, indexRow)
        End If

        Me.AddTimersSetting(dg_table, 1, indexRow)
        ' For TUNNEL the light rows come after the timer rows instead.
        If m_enumSmartType = SmartType.TUNNEL Then
            Me.AddLightSetting(dg_table, indexRow)
        End If

        ' Curtains come last, curtain 1 before curtain 2, and each may end with its own
        ' natural-ventilation block.
        Me.AddCurtainsSettingCurt1(dg_table, modConst.Curtains.Curtain1, indexRow)
        Me.AddCurtainsSettingCurt2(dg_table, modConst.Curtains.Curtain2, indexRow)

    End Sub
    ''' <summary>
    ''' Adds three rows when FLOOR_HEAT is a key of m_listDevices: Temp_On and Temp_Off through
    ''' DiffToView, then Sensor unconverted.
    ''' </summary>
    Private Sub AddFloorHeatSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.FLOOR_HEAT) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.FloorHeatSetting.Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.FloorHeatSetting.Temp_Off), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.FloorHeatSetting.Sensor, indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' Room heat adds only its two temperature rows, both through DiffToView.
    ''' </summary>
    Private Sub AddRoomHeatSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.ROOM_HEAT) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.RoomHeatSetting.Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.RoomHeatSetting.Temp_Off), indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' The two synchronized fans share one index base. The SYNC_FAN1 block reads
    ''' MvFanSetting(FanNumber - 1) and the SYNC_FAN2 block reads MvFanSetting(FanNumber), the next
    ''' entry; for example, FanNumber 1 reads entries 0 and 1. Each block adds four rows:
    ''' TemperatureOn and TemperatureOff through DiffToView, then MV_Off and FromDay unconverted.
    ''' Either block can appear without the other.
    ''' </summary>
    Private Sub AddMVFansSetting(ByRef dg_table As datagridTable, ByVal FanNumber As MV_FAN, ByRef indexRow As Integer)

        If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN1) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.MvFanSetting(FanNumber - 1).TemperatureOn), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.MvFanSetting(FanNumber - 1).TemperatureOff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.MvFanSetting(FanNumber - 1).MV_Off, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.MvFanSetting(FanNumber - 1).FromDay, indexRow, 1, indexRow)
        End If
        ' Reads index FanNumber, one past the entry the SYNC_FAN1 block used.
        If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN2) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.MvFanSetting(FanNumber).TemperatureOn), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.MvFanSetting(FanNumber).TemperatureOff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.MvFanSetting(FanNumber).MV_Off, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.MvFanSetting(FanNumber).FromDay, indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' Each configured pulse relay reads a fixed TimerSetting entry: PULSE_RELAY1 reads 0,
    ''' PULSE_RELAY2 reads 1 and PULSE_RELAY3 reads 2. Each adds four rows: the from and to times
    ''' through FromNumToTime, then TimeOn and TimeOff unconverted. That gives at most twelve rows,
    ''' and a missing relay skips its block without changing which entry the others read.
    ''' </summary>
    Private Sub AddTimersSetting(ByRef dg_table As datagridTable, ByVal TimerNumber As Integer, ByRef indexRow As Integer)


        If m_listDevices.ContainsKey(SmartExtendedRelay.PULSE_RELAY1) Then
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(0).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(0).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(0).TimeOn, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(0).TimeOff, indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.PULSE_RELAY2) Then
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(1).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(1).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(1).TimeOn, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(1).TimeOff, indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.PULSE_RELAY3) Then
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(2).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.TimerSetting(2).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(2).TimeOn, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.TimerSetting(2).TimeOff, indexRow, 1, indexRow)
        End If


    End Sub
    ''' <summary>
    ''' Cooling adds five rows: Temp_On and Temp_Off through DiffToView, then To_Hum, On_Sec and
    ''' Off_Sec unconverted.
    ''' </summary>
    Private Sub AddCoolingSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.COOLING) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.CoolingSetting.Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.CoolingSetting.Temp_Off), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CoolingSetting.To_Hum, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CoolingSetting.On_Sec, indexRow, 1, indexRow)
            dg_table.AddRow()

            dg_table.AddData(m_structSettings.CoolingSetting.Off_Sec, indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' Covers five time windows, LightSetting(0) to LightSetting(4), each giving a from row and a
    ''' to row through FromNumToTime. That makes ten rows whenever LIGHT is configured, placed
    ''' before or after the timers according to AddDevicesSetting.
    ''' </summary>
    Private Sub AddLightSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.LIGHT) Then
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(0).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(0).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(1).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(1).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(2).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(2).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(3).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(3).ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(4).FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.LightSetting(4).ToTime), indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' RELAY_FAN1 to RELAY_FAN7 each read the OnOffFanSetting entry one lower, so RELAY_FAN4 reads
    ''' entry 3. Each present fan adds Temp_On and Temp_Off through DiffToView, up to fourteen rows
    ''' in all, and absent fans are skipped without changing the others' entries.
    ''' </summary>
    Private Sub AddOnOffFansSetting(ByRef dg_table As datagridTable, ByVal FanNumber As ON_OFF_FAN, ByRef indexRow As Integer)

        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN1) Then

            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(0).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(0).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN2) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(1).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(1).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN3) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(2).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(2).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN4) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(3).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(3).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN5) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(4).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(4).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN6) Then
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(5).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(5).Temp_Off), indexRow, 1, indexRow)
        End If
        If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN7) Then

            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(6).Temp_On), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.OnOffFanSetting(6).Temp_Off), indexRow, 1, indexRow)

        End If
    End Sub
    ''' <summary>
    ''' Runs only when CURTAIN1_FULL is configured, and Min_Vent_Pos1 always comes first. The other
    ''' minimum-vent rows depend on which fans exist: Pos2 and Pos3 when analog output 1 is a speed
    ''' fan, Pos4 and Pos5 when output 2 is, and Min_Vent_Pos_ForFan entries for relay fans.
    ''' </summary>
    Private Sub AddCurtainsSettingCurt1(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.CURTAIN1_FULL) Then
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos1, indexRow, 1, indexRow)
            If m_listEnumAnalogOutputsFunctions.Item(1) = Analog_Outputs.VAR_FAN_BY_SPEED Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos2, indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos3, indexRow, 1, indexRow)
            End If

            If m_listEnumAnalogOutputsFunctions.Item(2) = Analog_Outputs.VAR_FAN_BY_SPEED Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos4, indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos5, indexRow, 1, indexRow)
            End If
            ' SYNC_FAN1 maps to Min_Vent_Pos6 and SYNC_FAN2 to Min_Vent_Pos7, in both curtain
            ' methods.
            If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN1) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos6, indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN2) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos7, indexRow, 1, indexRow)
            End If
            ' Curtain 1 has rows for relay fans 1, 2, 3, 6 and 7, reading Min_Vent_Pos_ForFan at
            ' fan number minus one (indices 0, 1, 2, 5 and 6). Relay fans 4 and 5 add no row here.
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN1) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(0), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN2) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(1), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN3) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(2), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN6) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(5), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN7) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(6), indexRow, 1, indexRow)
            End If

            ' Stays inside the CURTAIN1_FULL check, so natural-ventilation rows never appear for a
            ' curtain that is not installed, and they always follow that curtain's vent rows.
            AddCurtainsNaturalSetting(dg_table, CurtainNumber, indexRow)
        End If

    End Sub
    ''' <summary>
    ''' Same structure as the curtain 1 method, but gated on CURTAIN2_FULL and reading the
    ''' CurtainSetting entry for the Curtain2 value that AddDevicesSetting passes in.
    ''' </summary>
    Private Sub AddCurtainsSettingCurt2(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(SmartExtendedRelay.CURTAIN2_FULL) Then
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos1, indexRow, 1, indexRow)
            If m_listEnumAnalogOutputsFunctions.Item(1) = Analog_Outputs.VAR_FAN_BY_SPEED Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos2, indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos3, indexRow, 1, indexRow)
            End If

            If m_listEnumAnalogOutputsFunctions.Item(2) = Analog_Outputs.VAR_FAN_BY_SPEED Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos4, indexRow, 1, indexRow)
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos5, indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN1) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos6, indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.SYNC_FAN2) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos7, indexRow, 1, indexRow)
            End If
            ' Curtain 2 has rows for relay fans 3 to 7 (Min_Vent_Pos_ForFan indices 2 to 6). Relay
            ' fans 1 and 2 add no row here, unlike in the curtain 1 method.
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN3) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(2), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN4) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(3), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN5) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(4), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN6) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(5), indexRow, 1, indexRow)
            End If
            If m_listDevices.ContainsKey(SmartExtendedRelay.RELAY_FAN7) Then
                dg_table.AddRow()
                dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(6), indexRow, 1, indexRow)
            End If

            AddCurtainsNaturalSetting(dg_table, CurtainNumber, indexRow)
        End If

    End Sub
    ''' <summary>
    ''' Adds eleven rows per curtain when AllowNatural is YES_NO.YES: OpenDiff and CloseDiff through
    ''' DiffToView, then delay, MinOpen, MaxOpen, Step_Size, the wind direction range and three wind
    ''' speeds unconverted. Both curtain methods call it, so with both curtains installed the block
    ''' appears twice, each copy reading its own CurtainSetting entry.
    ''' </summary>
    Private Sub AddCurtainsNaturalSetting(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains, ByRef indexRow As Integer)

        If AllowNatural = YES_NO.YES Then

            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.CurtainSetting(CurtainNumber).OpenDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.CurtainSetting(CurtainNumber).CloseDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).delay, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).MinOpen, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).MaxOpen, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).Step_Size, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).WindDirFrom, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).WindDirTo, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).CloseWindSpeed, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).MinOpenWindSpeedIn, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.CurtainSetting(CurtainNumber).MinOpenWindSpeedOut, indexRow, 1, indexRow)
        End If
    End Sub
    ''' <summary>
    ''' A house-wide natural-ventilation block of eleven rows under the same AllowNatural flag:
    ''' FromDay and ToDay unconverted, FromTime and ToTime through FromNumToTime, and five
    ''' temperature values through DiffToView. The two wind speeds come last, also unconverted.
    ''' AddDevicesSetting does not include this block, so where it lands in the table depends on
    ''' when its caller invokes it.
    ''' </summary>
    Private Sub AddNaturalSetting(ByRef dg_table As datagridTable, ByRef indexRow As Integer)

        ' Uses the same flag as the per-curtain natural rows, so turning AllowNatural off removes
        ' both kinds of natural block together.
        If AllowNatural = YES_NO.YES Then
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.NaturalSeeting.FromDay, indexRow, 1, indexRow)

            dg_table.AddRow()
            dg_table.AddData(m_structSettings.NaturalSeeting.ToDay, indexRow, 1, indexRow)

            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.NaturalSeeting.FromTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structSettings.NaturalSeeting.ToTime), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.NaturalSeeting.LoTemperatureDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.NaturalSeeting.HiTemperatureDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.NaturalSeeting.LoOutTemperatureDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.NaturalSeeting.HiOutTemperatureDiff), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(DiffToView(m_structSettings.NaturalSeeting.TemperatureBand), indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.NaturalSeeting.MaxWindSpeedEnter, indexRow, 1, indexRow)
            dg_table.AddRow()
            dg_table.AddData(m_structSettings.NaturalSeeting.ExitWindSpeed, indexRow, 1, indexRow)
        End If
    End Sub


#End Region
End Class
