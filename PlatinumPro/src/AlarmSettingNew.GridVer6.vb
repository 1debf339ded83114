' Fills column 1 of a grid table from the stored list of version 6 alarm-setting entries,
' formatting each value according to the entry's title and type. The list is walked in order, and
' each displayed entry gets the next grid row index. That index is written back into the list
' entry, and the running count is kept in m_intTableTotalRows. Header entries are recorded in
' _headerRowsList, and a set of types is left without a row for Platinum_IM and PlatinumPlus
' controllers. After the loop, the base class's UpdateHelpArray receives the filled table, and any
' exception is logged together with the index of the entry being processed.
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    'Alarm Settings For Ver. 6
    Public Sub ConvertDataFromStructureToDataTableVer6(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' intRowIndex counts grid rows actually taken, so it can lag behind i when entries are
        ' hidden. blnNextStepIsHeader tells the row-assignment step below that the current entry
        ' is a header.
        Dim i As Int16, intRowIndex As Integer = 0, blnNextStepIsHeader As Boolean = False

        Try

            With dg_table
                For i = 0 To MListStructAlarmSetting.Count - 1
                    ' The entry is worked on through _mObjAlarmSettingParameters and stored back
                    ' at the end of the iteration, so the row index set on it below reaches the
                    ' list.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(i)
                    ' Entries not marked YesList are skipped entirely: they get no cell, no row
                    ' index and no write-back.
                    If MListStructAlarmSetting(i).IsDisplay = enumDisplayList.YesList Then
                        ' Starts as True, and only the type check further down can set it to
                        ' False. Both inner controller checks in the TYPE branch leave it True.
                        Dim bln_ShowDataOnlyForNotPlatinumIM As Boolean = True

                        Select Case _mObjAlarmSettingParameters.Title

                            Case modConsts.DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(i).Type
                                    Case enumAlarmSettingTableVer6.CollingOffset_Weight, enumAlarmSettingTableVer6.WIM_Offset
                                        ' The two offset types are shown through the base class
                                        ' weight conversion. Every other TYPE entry is formatted
                                        ' as a plain number here.
                                        .Item(intRowIndex, 1, -1) = MyBase.WeightToView(MListStructAlarmSetting(i).Value, True)
                                    Case enumAlarmSettingTableVer6.PreTareMainHopper_Weight
                                        ' "{0:0}" rounds a numeric value to a whole number, so
                                        ' 12.6 is shown as "13".
                                        .Item(intRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                    Case enumAlarmSettingTableVer6.Lag_Time, enumAlarmSettingTableVer6.Ballance_Error_Delay, enumAlarmSettingTableVer6.Donnor_Time_Out, enumAlarmSettingTableVer6.Recipe_Weight_Compare_Inpulse,
                                         enumAlarmSettingTableVer6.Compare_Alarm_Delay, enumAlarmSettingTableVer6.SetTime
                                        ' For Platinum_IM and PlatinumPlus these timing types get
                                        ' no cell value here, and the type check below also keeps
                                        ' them from taking a row.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum_IM, ControllerType.PlatinumPlus
                                                bln_ShowDataOnlyForNotPlatinumIM = True
                                            Case Else
                                                bln_ShowDataOnlyForNotPlatinumIM = True
                                                .Item(intRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                        End Select
                                    Case enumAlarmSettingTableVer6.Short_Dosing_TimeOut,
                                         enumAlarmSettingTableVer6.Long_Dosing_TimeOut,
                                         enumAlarmSettingTableVer6.Gate_Sensor_Stuck_Time_Out,
                                         enumAlarmSettingTableVer6.Recipe_Dry_Material_Dosing_Time_Out,
                                         enumAlarmSettingTableVer6.Max_Batch_Time
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum_IM, ControllerType.PlatinumPlus
                                                bln_ShowDataOnlyForNotPlatinumIM = True
                                            Case Else
                                                bln_ShowDataOnlyForNotPlatinumIM = True
                                                ' Timeouts keep one decimal place, so 12.34 is shown
                                                ' as "12.3". As above, the value is written only for
                                                ' controllers other than Platinum_IM and
                                                ' PlatinumPlus.
                                                .Item(intRowIndex, 1, -1) = String.Format("{0:0.0}", MListStructAlarmSetting(i).Value)
                                        End Select
                                    Case enumAlarmSettingTableVer6.Max_Input_Pressure, enumAlarmSettingTableVer6.Min_Input_Pressure
                                        .Item(intRowIndex, 1, -1) = PsiToView(MListStructAlarmSetting(i).Value)
                                    Case Else
                                        .Item(intRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                End Select

                            Case modConsts.DEVICE_TITLE.HEADER
                                ' The header stores the current row index at the list position
                                ' given by increase(_mIntRowIndexForHeader). The flag then stops
                                ' the header from advancing intRowIndex, so the next shown entry
                                ' writes into the same index.
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), intRowIndex)
                                blnNextStepIsHeader = True
                            Case modConsts.DEVICE_TITLE.COMBO
                                ' Every listed combo type shows its raw Value unchanged. A combo
                                ' entry of any other type gets no cell value but still takes a
                                ' row. SetTime reaches this branch only when its title is COMBO;
                                ' with a TYPE title it is formatted in the timing branch above.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case enumAlarmSettingTableVer6.Silo_Name
                                        .Item(intRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                    Case enumAlarmSettingTableVer6.Fix_Inpulse_Count,
                                         enumAlarmSettingTableVer6.Compare_Alarm_Setting
                                        .Item(intRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                    Case enumAlarmSettingTableVer6.InitBoard,
                                         enumAlarmSettingTableVer6.TicketAndLabelSetup,
                                         enumAlarmSettingTableVer6.SetTime
                                        .Item(intRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value

                                    Case enumAlarmSettingTableVer6.Alternate_Discharge
                                        .Item(intRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value

                                End Select

                            Case modConsts.DEVICE_TITLE.TIME
                                ' TIME, TEMP and DIFF titles are converted by FromNumToTime and
                                ' the base class view helpers, with no per-type cases.
                                .Item(intRowIndex, 1, -1) = FromNumToTime(MListStructAlarmSetting(i).Value)
                            Case modConsts.DEVICE_TITLE.TEMP
                                .Item(intRowIndex, 1, -1) = MyBase.TempToView(MListStructAlarmSetting(i).Value, False)
                            Case modConsts.DEVICE_TITLE.DIFF
                                .Item(intRowIndex, 1, -1) = MyBase.DiffToView(MListStructAlarmSetting(i).Value)
                        End Select

                        ' Decides visibility per type, independent of title. For Platinum_IM and
                        ' PlatinumPlus the listed types do not advance intRowIndex, so any value
                        ' already written to the row is overwritten by the next shown entry.
                        Select Case MListStructAlarmSetting(i).Type
                            Case enumAlarmSettingTableVer6.CloseCorrectionDigitalInput_Weight,
                                 enumAlarmSettingTableVer6.InitialCorrectionCloseNumOfInpulse,
                                 enumAlarmSettingTableVer6.NoDosingWeight_Weight,
                                 enumAlarmSettingTableVer6.AntiIceStartForHydro_Temp,
                                 enumAlarmSettingTableVer6.OpenCorrectionDigitalInput_Weight,
                                 enumAlarmSettingTableVer6.InitBoard,
                                 enumAlarmSettingTableVer6.Lag_Time,
                                 enumAlarmSettingTableVer6.Short_Dosing_TimeOut,
                                 enumAlarmSettingTableVer6.Ballance_Error_Delay,
                                 enumAlarmSettingTableVer6.Long_Dosing_TimeOut,
                                 enumAlarmSettingTableVer6.Gate_Sensor_Stuck_Time_Out,
                                 enumAlarmSettingTableVer6.Donnor_Time_Out,
                                 enumAlarmSettingTableVer6.Recipe_Weight_Compare_Inpulse,
                                 enumAlarmSettingTableVer6.Recipe_Dry_Material_Dosing_Time_Out,
                                 enumAlarmSettingTableVer6.OpenCorrectionDigitalInputLoadCell_Weight,
                                 enumAlarmSettingTableVer6.CloseCorrectionDigitalInputLoadCell_Weight,
                                 enumAlarmSettingTableVer6.TicketAndLabelSetup,
                                 enumAlarmSettingTableVer6.Max_Batch_Time,
                                 enumAlarmSettingTableVer6.Compare_Alarm_Delay
                                Select Case m_enumPlatinumType
                                    Case ControllerType.Platinum_IM, ControllerType.PlatinumPlus
                                        bln_ShowDataOnlyForNotPlatinumIM = False
                                    Case Else
                                        bln_ShowDataOnlyForNotPlatinumIM = True
                                End Select

                            Case Else
                                bln_ShowDataOnlyForNotPlatinumIM = True
                        End Select
                        If bln_ShowDataOnlyForNotPlatinumIM Then

                            ' A header consumes the flag instead of a row. If a hidden entry
                            ' follows a header, the flag stays set and is consumed by the next
                            ' shown entry instead.
                            If Not blnNextStepIsHeader Then
                                _mObjAlarmSettingParameters.row = intRowIndex
                                intRowIndex += 1
                            Else
                                blnNextStepIsHeader = False
                            End If
                            ' Reassigned after every shown entry, so after the loop it equals the
                            ' number of rows used.
                            m_intTableTotalRows = intRowIndex

                            MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
                        End If
                    End If
                Next i
            End With
            ' This call is inside the Try, so it is skipped if any entry throws.
            MyBase.UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller gets a partly filled table.
            ' The second call records i, the list position of the entry that failed.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, "parameter number " & i, 0, False, "", Nothing, 0, Nothing)

        End Try
    End Sub


End Class
