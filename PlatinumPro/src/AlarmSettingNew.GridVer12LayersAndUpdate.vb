' Formats the alarm-setting list into grid text for the Ver12 layer layout, and sends grid edits
' back to a versioned update routine chosen by controller memory version and model. The conversion
' walks MListStructAlarmSetting in list order and writes one display string into column 1 of each
' data row. It records header positions in _headerRowsList, stamps each item with its grid row,
' and then calls UpdateHelpArray. UpdateStruct picks exactly one versioned UpdateStruct routine
' per call.
Imports DalnoMex.Constants
Imports DalnoMex

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable



    Public Sub ConvertDataFromStructureToDataTableVer12Layers(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As Lang)
        ' Next grid row to fill. It advances only for displayed items that are not headers, so
        ' hidden items and headers use up no row.
        Dim i As Integer = 0
        ' Set by the header branch so the row counter is skipped for that item, then cleared
        ' before the next item.
        Dim isheader = False

        Try
            With dg_table

                ' List order is grid order: each displayed item lands on the row after the
                ' previous displayed non-header item.
                For ii As Short = 0 To MListStructAlarmSetting.Count - 1
                    ' The item is held in the shared field _mObjAlarmSettingParameters, which the
                    ' branches update and which is written back to the list at the end of the
                    ' iteration.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(ii)

                    ' display only parameters that have IsDisplay = 1
                    If MListStructAlarmSetting(ii).IsDisplay = 1 Then
                        ' A title not matched below leaves column 1 unchanged, but the item still
                        ' takes a row.
                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(ii).Type
                                    Case EnumAlarmSettingTableVer12_Layers.AL_PASS_HIGH_TEMP, EnumAlarmSettingTableVer12_Layers.AL_HIGH_TEMP
                                        ' These two temperature types pass False to TempToView,
                                        ' while items with the TEMP title pass True.
                                        .Item(i, 1) = TempToView(MListStructAlarmSetting(ii).Value, False)

                                    Case EnumAlarmSettingTableVer12_Layers.LOW_SUPER_HEAT

                                        ' Whole-number format with no decimal places.
                                        .Item(i, 1) = String.Format("{0:0}", MListStructAlarmSetting(ii).Value)

                                    Case EnumAlarmSettingTableVer12_Layers.HIGH_SUPER_HEAT, EnumAlarmSettingTableVer12_Layers.AL_SMART_DEFROST_MAX_TIME, EnumAlarmSettingTableVer12_Layers.AL_HEAD_PRESSURE_DIFF_MAX_TIME, EnumAlarmSettingTableVer12_Layers.AL_PASS_HEAD_PRESSURE_DIFF_MAX_TIME
                                        ' One decimal place, so a Value of 45 shows as 45.0.
                                        .Item(i, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(ii).Value)

                                    Case EnumAlarmSettingTableVer12_Layers.AL_AIR_DEFROST_MAX_TEMP, EnumAlarmSettingTableVer12_Layers.AL_AIR_DEFROST_RETURN_TEMP
                                        ' These two types go through PsiToView, not a temperature
                                        ' conversion.
                                        .Item(i, 1) = PsiToView(MListStructAlarmSetting(ii).Value)

                                    Case EnumAlarmSettingTableVer12_Layers.AL_FP_ALARM_PRESSURE, EnumAlarmSettingTableVer12_Layers.AL_FP_WARNING_PRESSURE
                                        ' Only the 4_Layer and 5_IP_Layer models get a value
                                        ' written. Other models keep whatever column 1 already
                                        ' held, yet the item still gets a row.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP_Layer
                                                .Item(i, 1) = String.Format("{0:0}", MListStructAlarmSetting(ii).Value)
                                        End Select

                                    Case Else
                                        .Item(i, 1) = String.Format("{0:0}", MListStructAlarmSetting(ii).Value)
                                End Select

                            Case DEVICE_TITLE.HEADER
                                ' A header stores the current i, which is the row of the next data
                                ' item it sits above. For example, with [header, temp, header,
                                ' time] all displayed, the headers record 0 and 1, and the data
                                ' items get rows 0 and 1.
                                _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), i)
                                isheader = True

                            Case DEVICE_TITLE.COMBO
                                Select Case _mObjAlarmSettingParameters.Type
                                    ' Every combo type listed here writes the raw Value
                                    ' unformatted. A combo type not listed leaves column 1
                                    ' unchanged.
                                    Case EnumAlarmSettingTableVer12_Layers.ROOM_SENSOR_TYPE, EnumAlarmSettingTableVer12_Layers.SUPER_HEAT_OFF_OV
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.COND_SENSOR_TYPE, EnumAlarmSettingTableVer12_Layers.OIL_SENSOR_TYPE
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.RETURN_SENSOR_TYPE, EnumAlarmSettingTableVer12_Layers.LiquidSensorType, EnumAlarmSettingTableVer12_Layers.OilLevelSensorType, EnumAlarmSettingTableVer12_Layers.PipeTemp2Sensortype
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.LEAK_DETECTOR_INSTALLED
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.CUT_IN_OUT_SENSOR_TYPE
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.DI4_SENSOR_TYPE
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer12_Layers.DI3_SENSOR_TYPE
                                        .Item(i, 1) = _mObjAlarmSettingParameters.Value
                                End Select

                            Case DEVICE_TITLE.TIME
                                Select Case _mObjAlarmSettingParameters.Type

                                    Case EnumAlarmSettingTableVer12_Layers.AL_LOW_DIFF_RUNTIME, EnumAlarmSettingTableVer12_Layers.AL_HIGH_DIFF_RUNTIME
                                        ' Same model filter as the pressure pair: other models
                                        ' leave the cell unchanged but still use up a row.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP_Layer
                                                .Item(i, 1) = FromNumToTime(MListStructAlarmSetting(ii).Value)
                                        End Select

                                    Case Else
                                        ' Every other TIME item is converted by FromNumToTime with
                                        ' no model check.
                                        .Item(i, 1) = FromNumToTime(MListStructAlarmSetting(ii).Value)

                                End Select

                            Case DEVICE_TITLE.TEMP
                                .Item(i, 1) = TempToView(MListStructAlarmSetting(ii).Value, True)

                            Case DEVICE_TITLE.DIFF
                                .Item(i, 1) = DiffToView(MListStructAlarmSetting(ii).Value)

                        End Select

                        ' Only non-header items get a row stamp and advance i. A header consumes
                        ' its flag here so that the next item is treated normally.
                        If Not isheader Then
                            _mObjAlarmSettingParameters.row = i
                            i += 1
                        Else
                            isheader = False
                        End If
                        ' Stores the updated item, including its row stamp, back at the same list
                        ' position.
                        MListStructAlarmSetting(ii) = _mObjAlarmSettingParameters
                    End If
                Next

            End With


            ' Runs once after every row is filled. It is skipped if an exception stops the loop.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged with the controller ID and not rethrown, so the grid may be left
            ' partly filled and the help array may not be updated.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, , ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Overrides the base table routine and only dispatches. AbortTransmit is passed ByRef to the
    ''' chosen routine, so any value it sets reaches the caller.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' The ranges rely on the numeric order of EnumMemoryVersion. For example, Ver10 falls in
        ' Ver4 To Ver15 and goes to UpdateStructVer2.
        Select Case m_intMemoryVersion
            Case EnumMemoryVersion.Ver4 To EnumMemoryVersion.Ver15
                UpdateStructVer2(dg_table, AbortTransmit)
            ' Up to Ver17, a single routine serves every controller model.
            Case EnumMemoryVersion.Ver16
                UpdateStructVer3(dg_table, AbortTransmit)
            Case EnumMemoryVersion.Ver17
                UpdateStructVer4(dg_table, AbortTransmit)
            Case EnumMemoryVersion.Ver18, EnumMemoryVersion.Ver19
                ' From Ver18 on, the four PlatinumPro_4 and PlatinumPro_5_IP models, layered or
                ' not, use the Layer variant and all other models use the plain one.
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer5Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer5(dg_table, AbortTransmit)
                End Select
            Case EnumMemoryVersion.Ver20, EnumMemoryVersion.Ver21
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer6Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer6(dg_table, AbortTransmit)
                End Select
            Case EnumMemoryVersion.Ver22
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer7Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer7(dg_table, AbortTransmit)
                End Select
            Case EnumMemoryVersion.Ver23
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer8Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer8(dg_table, AbortTransmit)
                End Select
            ' Ver24, Ver25 and Ver26 share UpdateStructVer9 and its Layer variant.
            Case EnumMemoryVersion.Ver24 To EnumMemoryVersion.Ver26
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer9Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer9(dg_table, AbortTransmit)
                End Select
            Case EnumMemoryVersion.Ver27 To EnumMemoryVersion.Ver28
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer10Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer10(dg_table, AbortTransmit)
                End Select
            ' Ver29 through Ver32 share UpdateStructVer11 and its Layer variant.
            Case EnumMemoryVersion.Ver29 To EnumMemoryVersion.Ver32
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer11Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer11(dg_table, AbortTransmit)
                End Select
            ' Any version not matched above goes to the Ver12 routines. That includes versions
            ' past Ver32 and any value below Ver4.
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPro_4, ControllerType.PlatinumPro_4_Layer, ControllerType.PlatinumPro_5_IP, ControllerType.PlatinumPro_5_IP_Layer
                        UpdateStructVer12Layer(dg_table, AbortTransmit)
                    Case Else
                        UpdateStructVer12(dg_table, AbortTransmit)
                End Select
        End Select
    End Sub



End Class
