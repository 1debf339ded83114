' Fills column 1 of a grid table with display text for each visible alarm setting in
' MListStructAlarmSetting. The conversion is chosen first by the entry's Title and then by its
' Type. A running row counter gives each visible non-header entry its own grid row, and that row
' number is stored on the entry and written back to the list. Header entries record the current
' row index in _headerRowsList without using up a row. UpdateHelpArray then runs on the filled
' table, while any exception is logged to file instead of being raised.
Imports DalnoMex
Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

#Region "Members"

#End Region
#Region "Public Functions"

    Public Sub ConvertDataFromStructureToDataTableVer8Layers(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Separate from the list index. If entry 0 is hidden, entry 1 is a header and entry 2 is a
        ' value, the header records 0 and entry 2 is written to grid row 0.
        Dim iRowIndx As Integer = 0
        ' Set by a header entry so the row-advance step below is skipped once, then reset for the
        ' next entry.
        Dim bIsNewHeader As Boolean = False
        Try
            With dg_table
                ' With an Int16 counter, a list of more than 32768 entries overflows the loop
                ' bound, and the Catch below handles that.
                Dim iRowCount As Int16
                For iRowCount = 0 To ((MListStructAlarmSetting.Count - 1))
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(iRowCount)
                    ' Only entries with IsDisplay = 1 take part; the others keep their existing
                    ' row value and never reach the table.
                    If (CType(MListStructAlarmSetting(iRowCount), Object).IsDisplay = 1) Then
                        Dim programGroup As Object = _mObjAlarmSettingParameters.Title
                        Select Case programGroup
                            Case DEVICE_TITLE.TYPE
                                Select Case CType(MListStructAlarmSetting(iRowCount), Object).Type
                                    Case EnumAlarmSettingTableVer8_Layers.FULL_POSITION_IN_STEPS,
                     EnumAlarmSettingTableVer8_Layers.STEP_SIZE_AFTER_HOMING_IN_STEPS
                                        .Item(iRowIndx, 1) = WeightToView(CType(MListStructAlarmSetting(iRowCount), Object).Value, True)
                                    Case EnumAlarmSettingTableVer8_Layers.ALARMS_SPEED_TYPE
                                        ' "{0:0}" rounds to a whole number, so 2.6 is shown as
                                        ' "3".
                                        .Item(iRowIndx, 1) = String.Format("{0:0}", MListStructAlarmSetting(iRowCount).Value)
                                    Case EnumAlarmSettingTableVer8_Layers.RATIO,
                     EnumAlarmSettingTableVer8_Layers.PRESSURE_COEFF_A_CCC,
                     EnumAlarmSettingTableVer8_Layers.PRESSURE_COEFF_B_VCC,
                     EnumAlarmSettingTableVer8_Layers.PRESSURE_COEFF_C_DCC,
                     EnumAlarmSettingTableVer8_Layers.PRESSURE_CALIBRATION_NOMINAL_READING_IN_PSIA
                                        ' One decimal place, so a value of 3.456 is shown as
                                        ' "3.5".
                                        .Item(iRowIndx, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(iRowCount).Value)
                                    Case EnumAlarmSettingTableVer8_Layers.PRESSURE_LIMITS_LEVELS,
                     EnumAlarmSettingTableVer8_Layers.PRESSURE_RANGE_IN_PSIA
                                        .Item(iRowIndx, 1) = PsiToView(CType(MListStructAlarmSetting(iRowCount), Object).Value)
                                    Case EnumAlarmSettingTableVer8_Layers.ALARMS_WEIGHT_IN_ENTITY,
                     EnumAlarmSettingTableVer8_Layers.ALARMS_WEIGHT_REFERENCE_TYPE
                                        ' For any other controller type these two entries get no
                                        ' text written, and the cell keeps whatever it held
                                        ' before.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.ControllerCC, ControllerType.ControllerCCPlus
                                                .Item(iRowIndx, 1) = String.Format("{0:0}", MListStructAlarmSetting(iRowCount).Value)
                                        End Select
                                    Case Else
                                        .Item(iRowIndx, 1) = String.Format("{0:0}", MListStructAlarmSetting(iRowCount).Value)
                                End Select
                            Case DEVICE_TITLE.HEADER
                                ' The position in the list comes from Utilities.increase on
                                ' _mIntRowIndexForHeader. The stored row is the one the next
                                ' visible entry will fill, because headers do not take a row
                                ' themselves.
                                _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), iRowIndx)
                                bIsNewHeader = True
                            Case DEVICE_TITLE.COMBO
                                ' Combo entries copy the raw Value into the cell without
                                ' formatting. Combo types not listed here leave the cell
                                ' unwritten.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer8_Layers.STATE_0_0V_OPEN,
                     EnumAlarmSettingTableVer8_Layers.ALARM_1_GROUPS
                                        .Item(iRowIndx, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8_Layers.STATE_1_10V_OPEN,
                     EnumAlarmSettingTableVer8_Layers.STATE_1_23V_OPEN
                                        .Item(iRowIndx, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8_Layers.STATE_1_5_18mA_4_20mA,
                     EnumAlarmSettingTableVer8_Layers.ALARMS_AWP_PROCESS,
                     EnumAlarmSettingTableVer8_Layers.VALUE_OF_VOLTAGE_WHEN_ALARM_TRIPS
                                        .Item(iRowIndx, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8_Layers.SAFE_LIMIT
                                        .Item(iRowIndx, 1) = _mObjAlarmSettingParameters.Value
                                End Select
                            Case DEVICE_TITLE.TIME
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer8_Layers.STARTUP_DELAY_IN_SEC,
                     EnumAlarmSettingTableVer8_Layers.ALARMS_ONE_SHOT_TIME_DELAY_SEC
                                        ' As with the weight entries above, only CC and CC Plus
                                        ' controllers get these two delays written. Every other
                                        ' time entry is converted through FromNumToTime.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.ControllerCC, ControllerType.ControllerCCPlus
                                                .Item(iRowIndx, 1) = Utilities.FromNumToTime(MListStructAlarmSetting(iRowCount).Value)
                                        End Select
                                    Case Else
                                        .Item(iRowIndx, 1) = Utilities.FromNumToTime(MListStructAlarmSetting(iRowCount).Value)
                                End Select
                            Case DEVICE_TITLE.TEMP
                                .Item(iRowIndx, 1) = TempToView(MListStructAlarmSetting(iRowCount).Value, False)
                            Case DEVICE_TITLE.DIFF
                                .Item(iRowIndx, 1) = DiffToView(MListStructAlarmSetting(iRowCount).Value)
                        End Select
                        ' Header entries neither set row nor advance iRowIndx.
                        If Not bIsNewHeader Then
                            _mObjAlarmSettingParameters.row = iRowIndx
                            iRowIndx += 1
                        Else
                            bIsNewHeader = False
                        End If

                        ' Writes the entry back so the list holds the row number assigned above.
                        MListStructAlarmSetting(iRowCount) = _mObjAlarmSettingParameters
                    End If

                Next

            End With
            ' Runs only when the whole loop finished without an exception.
            UpdateHelpArray(dg_table)
        Catch Ex As Exception
            ' The error is logged with the controller ID and not rethrown, so callers see a normal
            ' return with a partly filled table.
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, Ex.ToString)
        End Try

    End Sub

#End Region
End Class
