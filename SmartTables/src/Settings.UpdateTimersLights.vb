' Copies edited values from column 1 of a settings grid into the matching fields of
' m_structSettings, reading one row per field. Each method advances the shared ByRef indexRow
' cursor, so it starts where the previous call stopped, and the order of calls must match the
' order of rows in the table. A section reads rows only when its device, analog output function or
' the AllowNatural flag is present. Otherwise it consumes no rows, so the grid must have been
' built under the same conditions or every later field would read the wrong row.
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable
    ''' <summary>
    ''' Fills the second curtain entry, CurtainSetting(1), and only when the curtain device is
    ''' listed. Without it, no rows are consumed and the cursor is unchanged. Example: analog output
    ''' 1 set to ventilation, output 2 not, fan present, and no light, alarm or CO2 units, with
    ''' AllowNatural not yes. Four rows are read, into Min_Vent_Pos1, Pos2, Pos3 and Pos6, and
    ''' indexRow ends four higher than it started.
    ''' </summary>
    Private Sub UpdateCurtain2Struct(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e404_Curtain) Then
            m_structSettings.CurtainSetting(1).Min_Vent_Pos1 = dg_table(indexRow, 1)
            indexRow += 1
            ' Analog outputs 1 and 2 each add two position rows only when their configured
            ' function is Ventilation. The checks use fixed list positions, so the list must hold
            ' at least three entries.
            If m_listEnumAnalogOutputsFunctions(1) = DalnoMex.Analog_Outputs.Ventilation Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos2 = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).Min_Vent_Pos3 = dg_table(indexRow, 1)
                indexRow += 1
            End If

            If m_listEnumAnalogOutputsFunctions(2) = DalnoMex.Analog_Outputs.Ventilation Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos4 = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).Min_Vent_Pos5 = dg_table(indexRow, 1)
                indexRow += 1
            End If

            ' Pos6 and Pos7 depend on the fan and light devices rather than on analog outputs.
            ' Their rows sit after any ventilation-output rows.
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e403_Fan) Then

                m_structSettings.CurtainSetting(1).Min_Vent_Pos6 = dg_table(indexRow, 1)
                indexRow += 1
            End If

            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e404_Light) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos7 = dg_table(indexRow, 1)
                indexRow += 1
            End If

            ' Each Min_Vent_Pos_ForFan slot from 2 to 6 is tied to one device, not to how many
            ' rows came before. A slot whose device is absent keeps whatever value it already
            ' held.
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e408_alarm) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos_ForFan(2) = dg_table(indexRow, 1)
                indexRow += 1
            End If
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e1_CO2_unit) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos_ForFan(3) = dg_table(indexRow, 1)
                indexRow += 1
            End If
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e2_CO2_unit) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos_ForFan(4) = dg_table(indexRow, 1)
                indexRow += 1
            End If
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e3_CO2_unit) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos_ForFan(5) = dg_table(indexRow, 1)
                indexRow += 1
            End If
            If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e4_CO2_unit) Then
                m_structSettings.CurtainSetting(1).Min_Vent_Pos_ForFan(6) = dg_table(indexRow, 1)
                indexRow += 1
            End If

            ' The natural-ventilation block reads eleven consecutive rows. Only OpenDiff and
            ' CloseDiff go through DiffToTransmit; the rest are assigned from the cell as is.
            If AllowNatural = DalnoMex.YES_NO.yes Then
                m_structSettings.CurtainSetting(1).OpenDiff = DiffToTransmit(dg_table(indexRow, 1))
                indexRow += 1

                m_structSettings.CurtainSetting(1).CloseDiff = DiffToTransmit(dg_table(indexRow, 1))
                indexRow += 1

                m_structSettings.CurtainSetting(1).delay = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).MinOpen = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).MaxOpen = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).Step_Size = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).WindDirFrom = dg_table(indexRow, 1)
                indexRow += 1

                m_structSettings.CurtainSetting(1).WindDirTo = dg_table(indexRow, 1)
                indexRow += 1
                m_structSettings.CurtainSetting(1).CloseWindSpeed = dg_table(indexRow, 1)
                indexRow += 1
                m_structSettings.CurtainSetting(1).MinOpenWindSpeedIn = dg_table(indexRow, 1)
                indexRow += 1
                m_structSettings.CurtainSetting(1).MinOpenWindSpeedOut = dg_table(indexRow, 1)
                indexRow += 1

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles up to three timers, each taking four rows when its device is present. The slot is
    ''' fixed per device. For example, if only e6_Timer exists, four rows fill TimerSetting(1) and
    ''' TimerSetting(0) and (2) are left untouched.
    ''' </summary>
    Private Sub UpdateTimerStruct(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e5_Timer) Then

            ' The from and to times are converted by FromTimeToNum before storing. TimeOn and
            ' TimeOff are copied without conversion.
            m_structSettings.TimerSetting(0).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(0).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(0).TimeOn = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.TimerSetting(0).TimeOff = dg_table(indexRow, 1)
            indexRow += 1

        End If
        ' Because the same cursor is shared, this timer's rows directly follow the previous
        ' timer's rows when both devices exist.
        If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e6_Timer) Then

            m_structSettings.TimerSetting(1).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(1).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(1).TimeOn = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.TimerSetting(1).TimeOff = dg_table(indexRow, 1)
            indexRow += 1

        End If
        If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e7_Timer) Then

            m_structSettings.TimerSetting(2).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(2).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.TimerSetting(2).TimeOn = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.TimerSetting(2).TimeOff = dg_table(indexRow, 1)
            indexRow += 1

        End If
    End Sub
    ''' <summary>
    ''' Reads ten rows as five From/To pairs into LightSetting(0) through (4), all or nothing on the
    ''' single lights device. Every value passes through FromTimeToNum.
    ''' </summary>
    Private Sub UpdateLightStruct(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridTable, ByRef indexRow As Integer)
        If m_listDevices.ContainsKey(DalnoMex.SmartExtendedRelay.e405_lights) Then
            m_structSettings.LightSetting(0).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(0).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(1).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(1).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(2).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(2).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(3).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(3).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(4).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
            m_structSettings.LightSetting(4).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1
        End If
    End Sub
    ''' <summary>
    ''' Gated by the same AllowNatural flag as the curtain's natural-ventilation block, so both
    ''' sections are read or skipped together. When enabled, this method consumes eleven rows.
    ''' </summary>
    Private Sub UpdateNaturalStruct(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridTable, ByRef indexRow As Integer)
        If AllowNatural = DalnoMex.YES_NO.yes Then

            ' FromDay and ToDay are stored as read from the cell, with no time conversion, unlike
            ' the two time fields below them.
            m_structSettings.NaturalSeeting.FromDay = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.NaturalSeeting.ToDay = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.NaturalSeeting.FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(indexRow, 1))
            indexRow += 1

            ' The five temperature differentials and the band are passed through DiffToTransmit.
            ' The two wind speeds are not.
            m_structSettings.NaturalSeeting.LoTemperatureDiff = DiffToTransmit(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.HiTemperatureDiff = DiffToTransmit(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.LoOutTemperatureDiff = DiffToTransmit(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.HiOutTemperatureDiff = DiffToTransmit(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.TemperatureBand = DiffToTransmit(dg_table(indexRow, 1))
            indexRow += 1

            m_structSettings.NaturalSeeting.MaxWindSpeedEnter = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.NaturalSeeting.ExitWindSpeed = dg_table(indexRow, 1)
            indexRow += 1


        End If
    End Sub


    ''' <summary>
    ''' Uses Contains over the whole analog-output list rather than a fixed position. Any output set
    ''' to set_Inlet enables the section, and a duplicate still reads only one set of rows.
    ''' </summary>
    Private Sub UpdateInletStruct(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridTable, ByRef indexRow As Integer)

        If m_listEnumAnalogOutputsFunctions.Contains(DalnoMex.Analog_Outputs.set_Inlet) Then
            ' Five rows are read in a fixed order: min and max opening, fan-2 position, then the
            ' two voltage limits.
            m_structSettings.InletSetting.Min_Open = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.InletSetting.Max_Open = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.InletSetting.Fan2_Pos = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.InletSetting.Volt_Min = dg_table(indexRow, 1)
            indexRow += 1

            m_structSettings.InletSetting.Volt_Max = dg_table(indexRow, 1)
            indexRow += 1

        End If

    End Sub

End Class
