' Copies the settings a user edited in a grid table into the controller settings structure
' m_structSettings, walking the grid's rows from top to bottom with one shared row counter.
' UpdateStruct first sets NUM_OF_ROW_FOR_CYCLE_AND_CURVE from the fan mode and curve type. It then
' calls one update routine per device group in a fixed order, passing indexRow ByRef so each
' routine starts where the previous one stopped. Each routine reads column 1 of a row only for
' devices or analog outputs that are configured, so the grid must list groups and fields in this
' same order and under the same conditions. Any exception during the walk is logged and reported
' to the caller through AbortTransmit.
Option Strict On

Imports SolnoLio.cSmartTable
Imports SolnoLio.cSmartTable.eIO
Imports SolnoLio.cSmartTable.eAnalogType
Imports SolnoLio.cSmartTable.eDigitalType

Imports System.Runtime.InteropServices 'For [Optional] 

Partial Public Class Settings
    Inherits SolnoLio.cSmartTable


#Region "Declarations"

   
#End Region 'Declarations


#Region "Update Devices from datagridTable"


#End Region 'Update Devices from datagridTable

#Region "Get Devices from Controller"

#Region "Settings "
    ''' <summary>
    '''     Handles the Refresh Of Settings
    ''' </summary>
    ''' <param name="dg_table">to hold The existing Items from VelvonoDataTable</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Row cursor into dg_table, shared by every update routine below; it starts at the first
        ' row and moves forward by one for each value read.
        Dim indexRow As Integer = 0
        Try

            ' ### Var Fan Setting ###
            Select Case VarFanBy
                ' NUM_OF_ROW_FOR_CYCLE_AND_CURVE is the number of min/max pairs the variable fan
                ' routines read: 1 when VarFanBy is NOTHING, otherwise 1, 2 or 4 for no, linear or
                ' exponential curve. A curve value not listed here leaves the count as it was.
                Case DalnoMex.VAR_FAN_BY.NOTHING
                    NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
                Case Else
                    Select Case m_enumSmartCurve
                        Case DalnoMex.Smart_Curve.Nothing
                            NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
                        Case DalnoMex.Smart_Curve.Linear
                            NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 2
                        Case DalnoMex.Smart_Curve.Exponential
                            NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 4
                    End Select

            End Select

            'Ok('): m_enumSmartType, m_listEnumAnalogOutputsFunctions, m_listDevices, m_enumSmartCurve, (Mode== manualAuto)  
            UpdateVarHeatStruct(dg_table, dg_table, indexRow)
            ' The variable fan routines depend on the pair count set just above, so they must run
            ' after the Select Case.
            UpdateVarFanStructBySpeed(dg_table, dg_table, indexRow)
            UpdateVarFan2StructBySpeed(dg_table, dg_table, indexRow)
            UpdateFloorHeatStruct(dg_table, dg_table, indexRow)
            UpdateRoomHeatStruct(dg_table, dg_table, indexRow)
            UpdateMVFanStruct(dg_table, dg_table, indexRow)
            UpdateOnOffFavStruct(dg_table, dg_table, indexRow)
            UpdateCoolingStruct(dg_table, dg_table, indexRow)
            ' For every house type except ChickHouse the light rows come here, before the timer;
            ' for ChickHouse they are read after the curtains instead, so where the light rows sit
            ' in the grid depends on m_enumSmartType.
            If m_enumSmartType <> DalnoMex.SmartType.ChickHouse Then
                UpdateLightStruct(dg_table, dg_table, indexRow)     'Not in Chick House!!!!!!!!
            End If

            'Warning('): for timer assume only 1 line. i.e. this code must be after all values   'Actually cheaders handle this issue.
            UpdateTimerStruct(dg_table, dg_table, indexRow)

            ' Curtain rows follow the timer rows; curtain 1 also depends on which fans and natural
            ' ventilation are set, so its row count varies.
            UpdateCurtain1Struct(dg_table, dg_table, indexRow)
            UpdateCurtain2Struct(dg_table, dg_table, indexRow)

            ' ChickHouse position of the light rows, after both curtains; the earlier call was
            ' skipped, so the lights are read exactly once.
            If m_enumSmartType = DalnoMex.SmartType.ChickHouse Then
                UpdateLightStruct(dg_table, dg_table, indexRow)     '!!!!!!!!Only In Chick House!!!!!!!!
            End If
            ' Natural ventilation and inlet rows are the last groups in the table.
            UpdateNaturalStruct(dg_table, dg_table, indexRow)
            UpdateInletStruct(dg_table, dg_table, indexRow)

        Catch ex As Exception
            ' A cell that CSng or CShort cannot convert, or an analog output list shorter than an
            ' index used below, ends up here. Values already assigned to m_structSettings before
            ' the failure stay assigned, and AbortTransmit is set so the caller can see the update
            ' did not finish.
            DalnoMex.Utilities.WriteErrorToFile("", "", CByte(Me.m_intControllerID), Me.m_intTableCommandID, ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)
            AbortTransmit = True
        Finally


        End Try

    End Sub
    ''' <summary>
    ''' Reads eight rows when any analog output is assigned eVar_Heat; Contains checks the whole
    ''' list, not one slot. The three differentials go through DiffToTransmit, min, max and sensor
    ''' are converted with CShort, and the two voltages stay Single. dg_display is not used here.
    ''' </summary>
    Private Sub UpdateVarHeatStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                    ByRef indexRow As Integer)
        If m_listEnumAnalogOutputsFunctions.Contains(eAnalog.eVar_Heat) Then
            m_structSettings.VariableHeatsetting.Diff_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VariableHeatsetting.Diff_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VariableHeatsetting.Band_Width = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VariableHeatsetting.min = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VariableHeatsetting.max = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VariableHeatsetting.Sensor = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VariableHeatsetting.Volt_Min = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VariableHeatsetting.Volt_Max = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1

        End If
    End Sub





    ''' <summary>
    ''' Reads the first variable fan only when analog output slot 1 is eFan, so the list must have
    ''' at least two entries. Six fixed rows come first, then NUM_OF_ROW_FOR_CYCLE_AND_CURVE min/max
    ''' pairs; for example, an exponential curve gives a count of 4, so 6 + 4 * 2 = 14 rows are
    ''' read.
    ''' </summary>
    Private Sub UpdateVarFanStructBySpeed(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                          ByRef indexRow As Integer)
        If m_listEnumAnalogOutputsFunctions(1) = eAnalog.eFan Then
            m_structSettings.VarFanSettingBySpeed.Diff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFanSettingBySpeed.Band_Width = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFanSettingBySpeed.MV_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFanSettingBySpeed.MV_FromDay = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VarFanSettingBySpeed.Volt_Min = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VarFanSettingBySpeed.Volt_Max = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            ' Each pass reads min then max for curve point I, so the grid interleaves them row by
            ' row; min and max must each hold at least NUM_OF_ROW_FOR_CYCLE_AND_CURVE elements.
            For I = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                m_structSettings.VarFanSettingBySpeed.min(I) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.VarFanSettingBySpeed.max(I) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            Next 'I

        End If
    End Sub



    ''' <summary>
    ''' Same layout as the first fan, driven by analog output slot 2, whose rows follow the first
    ''' fan's. With both fans present and a linear curve (count 2), each fan reads 6 + 2 * 2 = 10
    ''' rows, 20 in all.
    ''' </summary>
    Private Sub UpdateVarFan2StructBySpeed(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                           ByRef indexRow As Integer)

        If m_listEnumAnalogOutputsFunctions(2) = eAnalog.eFan Then
            m_structSettings.VarFan2SettingBySpeed.Diff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFan2SettingBySpeed.Band_Width = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFan2SettingBySpeed.MV_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.VarFan2SettingBySpeed.MV_FromDay = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VarFan2SettingBySpeed.Volt_Min = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.VarFan2SettingBySpeed.Volt_Max = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            For I = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                m_structSettings.VarFan2SettingBySpeed.min(I) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.VarFan2SettingBySpeed.max(I) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            Next 'I
        End If

    End Sub


    Private Sub UpdateFloorHeatStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                      ByRef indexRow As Integer)

        ' Three rows when a floor heater is configured; the two temperatures go through
        ' DiffToTransmit.
        If m_listDevices.ContainsKey(eSX.Floor_Heat) Then

            m_structSettings.FloorHeatSetting.Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.FloorHeatSetting.Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            ' The sensor is read from dg_display, but UpdateStruct passes the same table for both
            ' arguments, so this is the same cell dg_table would give.
            m_structSettings.FloorHeatSetting.Sensor = CShort(dg_display(indexRow, 1, -1)) : indexRow += 1
        End If

    End Sub


    Private Sub UpdateRoomHeatStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                     ByRef indexRow As Integer)

        ' Two rows, on and off temperature, both through DiffToTransmit.
        If m_listDevices.ContainsKey(eSX.Room_Heat) Then
            m_structSettings.RoomHeatSetting.Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.RoomHeatSetting.Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
        End If

    End Sub


    Private Sub UpdateMVFanStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                  ByRef indexRow As Integer)
        ' Each MV fan group is checked on its own and reads four rows when present. MV_Off is
        ' taken as a plain Single without DiffToTransmit, and FromDay as a Short. If only MV_Fans2
        ' is configured, its rows start where fan 1's would have started.
        If m_listDevices.ContainsKey(eSX.MV_Fans) Then
            'fan 1
            m_structSettings.MvFanSetting(0).TemperatureOn = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.MvFanSetting(0).TemperatureOff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.MvFanSetting(0).MV_Off = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.MvFanSetting(0).FromDay = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1

        End If

        If m_listDevices.ContainsKey(eSX.MV_Fans2) Then
            'fan 2
            m_structSettings.MvFanSetting(1).TemperatureOn = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.MvFanSetting(1).TemperatureOff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.MvFanSetting(1).MV_Off = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.MvFanSetting(1).FromDay = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
        End If

    End Sub


    ''' <summary>
    ''' Each of the seven on/off fan types that is present reads two rows, on then off temperature,
    ''' into its fixed slot of OnOffFanSetting as mapped below; absent types read no rows. For
    ''' example, vent and pads fans alone read four rows, filling slots 0 and 3.
    ''' </summary>
    Private Sub UpdateOnOffFavStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                     ByRef indexRow As Integer)

        'in extended
        'Vent_Fan = FanOnOff(0) 
        'Move_Fan = FanOnOff(1)
        'Flow_In_Out_Fan = FanOnOff(2)
        'PadsFans = FanOnOff(3)
        'ColosFans = FanOnOff(4) 
        'NebulaFans = FanOnOff(5)
        'CirculaireFans = FanOnOff(6)

        If m_listDevices.ContainsKey(eSX.VentFanOnOff) Then
            m_structSettings.OnOffFanSetting(0).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(0).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1

        End If

        If m_listDevices.ContainsKey(eSX.MoveFanOnOff) Then
            m_structSettings.OnOffFanSetting(1).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(1).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
        End If

        If m_listDevices.ContainsKey(eSX.FlowIOFanOnOff) Then
            m_structSettings.OnOffFanSetting(2).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(2).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1

        End If

        If m_listDevices.ContainsKey(eSX.PadsFanOnOff) Then
            m_structSettings.OnOffFanSetting(3).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(3).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
        End If

        If m_listDevices.ContainsKey(eSX.ColosFanOnOff) Then
            m_structSettings.OnOffFanSetting(4).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(4).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1

        End If

        If m_listDevices.ContainsKey(eSX.NebulaFanOnOff) Then
            m_structSettings.OnOffFanSetting(5).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(5).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1

        End If

        If m_listDevices.ContainsKey(eSX.CirculationFanOnOff) Then
            m_structSettings.OnOffFanSetting(6).Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.OnOffFanSetting(6).Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
        End If


    End Sub


    Private Sub UpdateCoolingStruct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                    ByRef indexRow As Integer)

        ' Five rows: the two temperatures go through DiffToTransmit, while To_Hum, On_Sec and
        ' Off_Sec are plain Short values.
        If m_listDevices.ContainsKey(eSX.Cooling) Then
            m_structSettings.CoolingSetting.Temp_On = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.CoolingSetting.Temp_Off = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
            m_structSettings.CoolingSetting.To_Hum = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.CoolingSetting.On_Sec = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            m_structSettings.CoolingSetting.Off_Sec = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1

        End If

    End Sub


    Private Sub UpdateCurtain1Struct(ByRef dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable,
                                     ByRef indexRow As Integer)

        ' Nothing is read without winches. Otherwise curtain 1 starts with one minimum vent
        ' position per ventilation stage that exists, in the same device order the fan routines
        ' above use, and ends with the natural ventilation block.
        If m_listDevices.ContainsKey(eSX.Winchs) Then

            ' The first position is always read once winches exist, whatever fans are configured.
            m_structSettings.CurtainSetting(0).Min_Vent_Pos1 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1

            ' A variable fan on analog slot 1 adds Pos2 and Pos3, and one on slot 2 adds Pos4 and
            ' Pos5, matching the same slot checks used by the variable fan routines.
            If m_listEnumAnalogOutputsFunctions(1) = eAnalog.eFan Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos2 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).Min_Vent_Pos3 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If
            If m_listEnumAnalogOutputsFunctions(2) = eAnalog.eFan Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos4 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).Min_Vent_Pos5 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1

            End If

            ' Each MV fan group adds one position row, Pos6 for the first group and Pos7 for the
            ' second.
            If m_listDevices.ContainsKey(eSX.MV_Fans) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos6 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If
            If m_listDevices.ContainsKey(eSX.MV_Fans2) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos7 = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If

            ''NOTICE (!): these are numbers not index. i.e. in table visually is starting from row Number 1(and not 0)

            If m_listDevices.ContainsKey(eSX.VentFanOnOff) Then
                ' Per-fan positions use the OnOffFanSetting slot numbers. Only slots 0, 1, 2, 5
                ' and 6 are read, so pads and colos fans read no row here even when configured.
                m_structSettings.CurtainSetting(0).Min_Vent_Pos_ForFan(0) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If
            If m_listDevices.ContainsKey(eSX.MoveFanOnOff) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos_ForFan(1) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If
            If m_listDevices.ContainsKey(eSX.FlowIOFanOnOff) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos_ForFan(2) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If

            If m_listDevices.ContainsKey(eSX.NebulaFanOnOff) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos_ForFan(5) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If

            If m_listDevices.ContainsKey(eSX.CirculationFanOnOff) Then
                m_structSettings.CurtainSetting(0).Min_Vent_Pos_ForFan(6) = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If

            ' When natural ventilation is allowed, eleven more rows follow: the two differentials
            ' go through DiffToTransmit, CloseWindSpeed stays Single, and the rest are Short.
            ' Example: winches, a fan on analog slot 1, MV_Fans only, a vent on/off fan and
            ' natural ventilation allowed give 1 + 2 + 1 + 1 + 11 = 16 rows.
            If AllowNatural = DalnoMex.YES_NO.YES Then
                m_structSettings.CurtainSetting(0).OpenDiff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
                m_structSettings.CurtainSetting(0).CloseDiff = DiffToTransmit(CSng(dg_table(indexRow, 1, -1))) : indexRow += 1
                m_structSettings.CurtainSetting(0).delay = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).MinOpen = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).MaxOpen = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).Step_Size = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).WindDirFrom = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).WindDirTo = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).CloseWindSpeed = CSng(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).MinOpenWindSpeedIn = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
                m_structSettings.CurtainSetting(0).MinOpenWindSpeedOut = CShort(dg_table(indexRow, 1, -1)) : indexRow += 1
            End If
        End If


    End Sub

#End Region 'Settings

#End Region 'Get Devices from Controller


End Class
