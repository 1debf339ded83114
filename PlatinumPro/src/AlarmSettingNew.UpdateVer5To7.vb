' Copies values edited in a grid back into the controller's alarm-setting records before they are
' transmitted, with one method each for table layout versions 5, 6 and 7. Each method visits every
' record in MListStructAlarmSetting and loads it into the shared field
' _mObjAlarmSettingParameters. When the record is displayed, the method replaces its Value with
' column 1 of the grid row the record names, then stores the field back at the same index. The
' conversion applied to the cell depends on the record's Title and, for TYPE records, on its Type.
' The methods differ only in which enum they test, and versions 6 and 7 also treat
' BreathAccBridgeDuty as a weight.
Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' AbortTransmit is only ever set to True here, never reset, so on success it keeps whatever
    ''' the caller passed in. An empty list runs no iterations and leaves it untouched.
    ''' </summary>
    Public Sub UpdateStructVer5(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        'Updating the device Alarm Setting struct

        Dim Step_Update_ErrorNumber As Int32 = 0
        ' One failure ends the whole loop. Records before it keep their new values, records after
        ' it keep their old ones, and the error is logged and reported through AbortTransmit.
        Try
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1
                ' Step_Update_ErrorNumber is set before each statement that may throw, so the
                ' logged number names the last step started: 1 read, 2 display check, 3 title
                ' switch, 4 type switch, 5, 6 or 16 a type conversion, 12 to 15 the other titles,
                ' 17 write-back. For example, an unconvertible temperature cell logs 14.
                Step_Update_ErrorNumber = 1
                ' The working copy lives in a class-level field, not a local, so it is shared
                ' state of the class, and every change made before the write-back goes to this
                ' field only.
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(i)
                Step_Update_ErrorNumber = 2
                ' Records whose IsDisplay is anything other than 1 skip conversion but are still
                ' written back, unchanged, at step 17.
                If MListStructAlarmSetting.Item(i).IsDisplay = 1 Then
                    Step_Update_ErrorNumber = 3
                    ' Every branch reads column 1 of the grid row stored in the record's row
                    ' field. HEADER and any Title without a Case leave Value as it was.
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Step_Update_ErrorNumber = 4
                            Select Case MListStructAlarmSetting.Item(i).Type
                                ' The CO2 setpoint cell goes through WeightToTransmit,
                                ' pressure-switch high and low through PsiToTransmit, and any
                                ' other TYPE record takes the raw cell value.
                                Case DalnoMex.EnumAlarmSettingTableVer5.CO2Setpoint
                                    Step_Update_ErrorNumber = 5
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case DalnoMex.EnumAlarmSettingTableVer5.PSH, DalnoMex.EnumAlarmSettingTableVer5.PSL
                                    Step_Update_ErrorNumber = 6
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    Step_Update_ErrorNumber = 16
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        ' HEADER rows have no editable value, so the record passes through with
                        ' its stored Value.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            Step_Update_ErrorNumber = 12
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            Step_Update_ErrorNumber = 13
                            ' The cell is forced to a string with CStr before FromTimeToNum turns
                            ' the displayed time into the number the record holds.
                            _mObjAlarmSettingParameters.Value = DalnoMex.Utilities.FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1)))
                        Case DEVICE_TITLE.TEMP
                            Step_Update_ErrorNumber = 14
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            Step_Update_ErrorNumber = 15
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                Step_Update_ErrorNumber = 17
                ' Writing the working copy back at index i is what puts the new Value into the
                ' list. Each record, displayed or not, passes through this step.
                MListStructAlarmSetting.Item(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            ' The log labels are the same in all three versions, so an entry identifies the
            ' controller and the step but not which version method ran.
            DalnoMex.Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, Step_Update_ErrorNumber, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow and failure behaviour as UpdateStructVer5, but matches Type against
    ''' the version 6 enum.
    ''' </summary>
    Public Sub UpdateStructVer6(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        'Updating the device Alarm Setting struct

        Dim Step_Update_ErrorNumber As Int32 = 0
        Try
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1
                Step_Update_ErrorNumber = 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(i)
                Step_Update_ErrorNumber = 2
                ' As in version 5, only records with IsDisplay equal to 1 take a value from the
                ' grid.
                If MListStructAlarmSetting.Item(i).IsDisplay = 1 Then
                    Step_Update_ErrorNumber = 3
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Step_Update_ErrorNumber = 4
                            Select Case MListStructAlarmSetting.Item(i).Type
                                ' Version 6 also sends BreathAccBridgeDuty through
                                ' WeightToTransmit, the same conversion as the CO2 setpoint.
                                Case DalnoMex.EnumAlarmSettingTableVer6.CO2Setpoint, _
                                        DalnoMex.EnumAlarmSettingTableVer6.BreathAccBridgeDuty
                                    Step_Update_ErrorNumber = 5
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case DalnoMex.EnumAlarmSettingTableVer6.PSH, DalnoMex.EnumAlarmSettingTableVer6.PSL
                                    Step_Update_ErrorNumber = 6
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    Step_Update_ErrorNumber = 16
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            Step_Update_ErrorNumber = 12
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            Step_Update_ErrorNumber = 13
                            ' The time cell is converted as a string, as in version 5.
                            _mObjAlarmSettingParameters.Value = DalnoMex.Utilities.FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1)))
                        Case DEVICE_TITLE.TEMP
                            Step_Update_ErrorNumber = 14
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            Step_Update_ErrorNumber = 15
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                Step_Update_ErrorNumber = 17
                ' The write-back runs for every record, so a failure here logs step 17 and leaves
                ' later records with their previous values.
                MListStructAlarmSetting.Item(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            ' A caught exception stops the loop; records already written back keep their new
            ' values.
            DalnoMex.Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, Step_Update_ErrorNumber, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Identical to UpdateStructVer6 except that Type is compared with the version 7 enum; the
    ''' conversion mapping is the same.
    ''' </summary>
    Public Sub UpdateStructVer7(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        'Updating the device Alarm Setting struct

        Dim Step_Update_ErrorNumber As Int32 = 0
        Try
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1
                Step_Update_ErrorNumber = 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(i)
                Step_Update_ErrorNumber = 2
                If MListStructAlarmSetting.Item(i).IsDisplay = 1 Then
                    Step_Update_ErrorNumber = 3
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Step_Update_ErrorNumber = 4
                            Select Case MListStructAlarmSetting.Item(i).Type
                                ' Version 7 keeps the version 6 rule that BreathAccBridgeDuty is
                                ' converted as a weight alongside the CO2 setpoint.
                                Case DalnoMex.EnumAlarmSettingTableVer7.CO2Setpoint, _
                                        DalnoMex.EnumAlarmSettingTableVer7.BreathAccBridgeDuty
                                    Step_Update_ErrorNumber = 5
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case DalnoMex.EnumAlarmSettingTableVer7.PSH, _
                                        DalnoMex.EnumAlarmSettingTableVer7.PSL
                                    Step_Update_ErrorNumber = 6
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    Step_Update_ErrorNumber = 16
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            Step_Update_ErrorNumber = 12
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            Step_Update_ErrorNumber = 13
                            ' The time cell is turned into a number by FromTimeToNum after CStr,
                            ' as in the other versions.
                            _mObjAlarmSettingParameters.Value = DalnoMex.Utilities.FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1)))
                        Case DEVICE_TITLE.TEMP
                            Step_Update_ErrorNumber = 14
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            Step_Update_ErrorNumber = 15
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                Step_Update_ErrorNumber = 17
                ' The updated or unchanged record replaces the list entry at index i before the
                ' next iteration reloads the shared field.
                MListStructAlarmSetting.Item(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            ' On failure the logged step number and exception text are the only record of where
            ' the loop stopped.
            DalnoMex.Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, Step_Update_ErrorNumber, ex.ToString)
        End Try

    End Sub
End Class
