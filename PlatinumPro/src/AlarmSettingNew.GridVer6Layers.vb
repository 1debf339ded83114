' Fills column 1 of a data grid table from the stored alarm setting list, one row per displayed
' entry, converting each value to display form by its title kind and, for plain values, by its
' setting type. Header entries take no row of their own; their row index goes into the header row
' list. Each displayed non-header entry gets its assigned row written back into the list. The help
' array is then rebuilt from the filled table.
Imports DalnoMex
Imports SolnoLio
Imports DevicesGroupsManager

Imports ControllerConfiguration

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Only column 1 is written; entries whose IsDisplay is not 1 take no row and keep their stored
    ''' row. Any exception is logged and ends the loop, leaving the rows already filled in place.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer6Layers(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The next grid row to fill; it advances only for displayed non-header entries, so it can
        ' fall behind the list index.
        Dim rowindex_table = 0
        ' Set by a header entry so that the step after the Select neither assigns a row nor
        ' advances the counter.
        Dim isheader As Boolean = False
        Try

            With dg_table
                For Ind As Short = 0 To MListStructAlarmSetting.Count - 1
                    _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(CShort(Ind))
                    If MListStructAlarmSetting.Item(Ind).IsDisplay = 1 Then
                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(Ind).Type
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_ANALOG_SENSOR_START_ALARM, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_ANALOG_SENSOR_START_FAIL
                                        ' Start alarm and start fail values go through the weight
                                        ' conversion; the True argument is passed only here.
                                        .Item(rowindex_table, 1) = WeightToView(MListStructAlarmSetting.Item(Ind).Value, True)
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_AIR_VOL_TIME_TO_AIR_VOL_ALARM
                                        ' Rounds to a whole number, so 12.6 shows as "13".
                                        .Item(rowindex_table, 1) = String.Format("{0:0}", MListStructAlarmSetting.Item(Ind).Value)
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_STATUS_SET_PERCENT, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_SET_DIFF_SETTING, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_DEFROST_TIME, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_DEFROST_STEP_2_TIME, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_DEFROST_MINIMUM_TIME
                                        ' These percent, PID and defrost values keep one decimal,
                                        ' so 12.34 shows as "12.3".
                                        .Item(rowindex_table, 1) = String.Format("{0:0.0}", MListStructAlarmSetting.Item(Ind).Value)
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_AIR_PRESSURE_SETTINGS, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_DO_SET
                                        .Item(rowindex_table, 1) = PsiToView(MListStructAlarmSetting.Item(Ind).Value)
                                    Case Else
                                        .Item(rowindex_table, 1) = String.Format("{0:0}", MListStructAlarmSetting.Item(Ind).Value)
                                End Select
                            Case DEVICE_TITLE.HEADER
                                ' Records the row index the next displayed entry will fill, for
                                ' example 1 after one value row, at the position given by the
                                ' header counter.
                                _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), rowindex_table)
                                isheader = True
                            ' Only the listed combo types write their raw value; any other combo
                            ' type leaves the cell unchanged but still takes a row.
                            Case DEVICE_TITLE.COMBO
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_DIGITAL_STATUS_FAILOVER_AFTER_INDEX
                                        .Item(rowindex_table, 1) = _mObjAlarmSettingParameters.Value
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_MASTER_3WV_START, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_MASTER_MASTER_AIR_VOL
                                        .Item(rowindex_table, 1) = _mObjAlarmSettingParameters.Value
                                    Case DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_SET_DIFF_REFRENCE, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_SAFETY_LIMIT, DalnoMex.EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_PID_MODE
                                        .Item(rowindex_table, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer6_Layers.ALARM_SET_STATUS_SENSOR_FROST_PROTECTION_START_ENABLE
                                        .Item(rowindex_table, 1) = _mObjAlarmSettingParameters.Value
                                End Select
                            Case DEVICE_TITLE.TIME
                                ' Time values are stored as numbers and converted to time text for
                                ' the grid.
                                .Item(rowindex_table, 1) = Utilities.FromNumToTime(MListStructAlarmSetting.Item(Ind).Value)
                            Case DEVICE_TITLE.TEMP
                                .Item(rowindex_table, 1) = TempToView(MListStructAlarmSetting.Item(Ind).Value, False)
                            Case DEVICE_TITLE.DIFF
                                .Item(rowindex_table, 1) = DiffToView(MListStructAlarmSetting.Item(Ind).Value)
                        End Select


                        ' A header clears the flag here so only that one entry is skipped; the
                        ' following entry then fills the same row index the header recorded.
                        If Not isheader Then
                            _mObjAlarmSettingParameters.row = rowindex_table
                            rowindex_table += 1
                        Else
                            isheader = False
                        End If
                        ' Stores the updated parameters back at the same index so the assigned row
                        ' stays with its entry.
                        MListStructAlarmSetting.Item(Ind) = _mObjAlarmSettingParameters
                    End If
                Next
            End With

            ' Runs only after every entry has been placed, so the help data is built from the
            ' finished rows.
            UpdateHelpArray(dg_table)
        Catch ex As Exception

            ' Logs the failure with the controller id; the error is not raised to the caller.
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try
    End Sub

End Class
