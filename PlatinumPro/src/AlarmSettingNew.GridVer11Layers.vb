' Fills the value column of a grid table from the alarm-setting list, one table row per displayed
' parameter. Each displayed item is formatted according to its Title and, within some titles, its
' Type. Header items are recorded in _headerRowsList instead of taking a row of their own. Each
' item's row field is updated and written back into MListStructAlarmSetting, and UpdateHelpArray
' runs after all rows are filled.
Imports DalnoMex
Imports ControllerConfiguration


Partial Public Class AlarmSettingNew

    Inherits cPlatinumProTable

#Region "Variables"

#End Region


#Region "Update Send and read columns "

    '*******************************************************************
    'For View
    'Convert Data From Structure To DataTable
    '*******************************************************************
    Public Sub ConvertDataFromStructureToDataTableVer11Layers(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Next table row to fill; it advances only for non-header items, so hidden items and
        ' headers never use up a row.
        Dim intRowIndexDataTable As Integer = 0
        ' Set by a header item so the row counter is not advanced for it; cleared again right
        ' after that check.
        Dim CheckIfHeaderWasInserted As Boolean = False

        Try
            With dg_table
                'Looping the List and set the data from the List to the Data table
                For intIndex As Short = 0 To MListStructAlarmSetting.Count - 1

                    'Set Alarm setting detial

                    _mObjAlarmSettingParameters = MListStructAlarmSetting(intIndex)

                    'Searching only the parameters that show to the user
                    If MListStructAlarmSetting(intIndex).IsDisplay = 1 Then


                        ' Only column 1 is written here; a Title not matched below leaves the cell
                        ' as it was but still takes a row.
                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Dim temp_AlarmSetting_Type = MListStructAlarmSetting(intIndex).Type

                                ' Within TYPE, the Type picks the conversion; a Type with no
                                ' branch of its own falls to the final Else and is shown as a
                                ' whole number.
                                If temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.CO2_LOW_SENSOR_Layers _
                                    OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.CO2_HIGH_SENSOR_Layers Then
                                    .Item(intRowIndexDataTable, 1) = WeightToView(MListStructAlarmSetting(intIndex).Value, True)

                                ElseIf temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.HUMIDITY_AVERAGE_sens_layers Then

                                    ' "{0:0}" rounds to a whole number, so a value of 55.6 shows
                                    ' as "56".
                                    .Item(intRowIndexDataTable, 1, ) = (String.Format("{0:0}", MListStructAlarmSetting(intIndex).Value))

                                ElseIf temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.TEMP_AVERAGE_sens_layers _
                                        OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.TEMP_AVERAGE_sens_ROD_layers _
                                        OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.TEMP_AVERAGE_sens_CO2_layers _
                                        OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.DIFF_Insensitivity_layers Then

                                    ' One decimal place, so 21.36 shows as "21.4".
                                    .Item(intRowIndexDataTable, 1, ) = (String.Format("{0:0.0}", MListStructAlarmSetting(intIndex).Value))

                                ElseIf temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.Pressure_100_Low_Alarm _
                                     OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.Pressure_100_High_Alarm Then
                                    ' Both pressure alarm limits are converted through PsiToView
                                    ' rather than shown as raw numbers.
                                    .Item(intRowIndexDataTable, 1) = PsiToView(MListStructAlarmSetting(intIndex).Value)

                                ElseIf temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.COMP_REQUEST_SPLIT_Layers _
                                       OrElse temp_AlarmSetting_Type = EnumAlarmSettingTableVer11_Layers.COMP_REQUEST_LINEAR_layers Then

                                    ' The cell is written only for these two m_enumPlatinumType
                                    ' values; for any other value the row keeps whatever text it
                                    ' already had.
                                    Select Case m_enumPlatinumType
                                        Case 1115, 1119
                                            .Item(intRowIndexDataTable, 1, ) = (String.Format("{0:0}", MListStructAlarmSetting(intIndex).Value))
                                    End Select

                                Else
                                    .Item(intRowIndexDataTable, 1, ) = (String.Format("{0:0}", MListStructAlarmSetting(intIndex).Value))
                                End If

                            ' A header records the current row index but does not consume it. For
                            ' the items header, temp, time, the header is stored at 0, the temp
                            ' value also goes to row 0, and the time value goes to row 1.
                            Case DEVICE_TITLE.HEADER
                                'Mark the header rows
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), intRowIndexDataTable)
                                CheckIfHeaderWasInserted = True

                            Case DEVICE_TITLE.COMBO

                                ' Every listed combo Type stores the raw Value without formatting;
                                ' any other combo Type leaves the cell untouched.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer11_Layers.ON_OFF_LAYERS,
                                         EnumAlarmSettingTableVer11_Layers.NO_YES_LAYERS

                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value
                                        'case low,high
                                    Case EnumAlarmSettingTableVer11_Layers.LOW_HIGH_LAYERS,
                                        EnumAlarmSettingTableVer11_Layers.HIGH_LOW_LAYERS
                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer11_Layers.ORIGIN_Layers,
                                         EnumAlarmSettingTableVer11_Layers.RETURN_Layers,
                                         EnumAlarmSettingTableVer11_Layers.ChanelCooling_Layers,
                                         EnumAlarmSettingTableVer11_Layers.TEMP_SENSITIVITY_layers

                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer11_Layers.FIRING_TEMP_TYPE
                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer11_Layers.Language_Combo
                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer11_Layers.UNIT_TYPE_Layers
                                        .Item(intRowIndexDataTable, 1) = _mObjAlarmSettingParameters.Value
                                End Select

                            Case DEVICE_TITLE.TIME
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer11_Layers.COMP_STOP_MIN_TIME_Layers,
                                        EnumAlarmSettingTableVer11_Layers.COMP_STOP_MIN_TIME_LINEAR_Layers

                                        ' The compressor minimum stop times are written only for
                                        ' the same two m_enumPlatinumType values checked in the
                                        ' TYPE branch above.
                                        Select Case m_enumPlatinumType
                                            Case 1115, 1119
                                                .Item(intRowIndexDataTable, 1) = FromNumToTime(MListStructAlarmSetting(intIndex).Value)
                                        End Select
                                    ' Every other time Type is converted with FromNumToTime.
                                    Case Else
                                        .Item(intRowIndexDataTable, 1) = FromNumToTime(MListStructAlarmSetting(intIndex).Value)

                                End Select

                            ' Temperatures and differentials go through their own view
                            ' conversions, with the extra flag passed to TempToView.
                            Case DEVICE_TITLE.TEMP
                                .Item(intRowIndexDataTable, 1) = TempToView(MListStructAlarmSetting(intIndex).Value, True)

                            Case DEVICE_TITLE.DIFF
                                .Item(intRowIndexDataTable, 1) = DiffToView(MListStructAlarmSetting(intIndex).Value)

                        End Select

                        'If header was inserted before don't add 1 to the row index
                        'Else add 1
                        If Not CheckIfHeaderWasInserted Then
                            ' Storing the row lets each list item be linked to its grid row later;
                            ' header items keep their previous row value.
                            _mObjAlarmSettingParameters.row = intRowIndexDataTable
                            intRowIndexDataTable += 1
                        Else
                            CheckIfHeaderWasInserted = False
                        End If

                        ' The edited working copy is stored back so the updated row reaches the
                        ' list entry.
                        MListStructAlarmSetting(intIndex) = _mObjAlarmSettingParameters

                    End If

                Next

            End With
            ' Runs only after every item has been placed; an exception skips it along with all
            ' remaining rows.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            ' Errors are logged rather than rethrown, so the caller gets a partly filled table
            ' with no exception.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub


#End Region

End Class
