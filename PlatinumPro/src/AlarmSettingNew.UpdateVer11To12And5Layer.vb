' Copies the values a user edited in a grid back into the shared alarm-setting list before it is
' sent, with one method per table layout: version 11, version 12 and five-layer. Each method walks
' MListStructAlarmSetting in order and loads each element into the shared
' _mObjAlarmSettingParameters field. For displayed elements it reads column 1 of the grid row the
' element points to and converts that value to its transmit form by the element's Title and Type.
' It then stores the element back. Any exception logs the error and sets AbortTransmit so the
' caller can stop sending.
Imports DalnoMex


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

#Region "Update Struct"

    ''' <summary>
    ''' Types come from EnumAlarmSettingTableVer11. Aspiration and dispense limits go through
    ''' WeightToTransmit, nozzle-clean pressures go through PsiToTransmit, and every other type is
    ''' copied from the cell as it stands. AbortTransmit is only ever set to True here and never
    ''' back to False, so the caller has to start it at False.
    ''' </summary>
    Public Sub UpdateStructVer11(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' An empty list skips the loop, so nothing is changed and nothing is flagged.
            For Irow As Int16 = 0 To MListStructAlarmSetting.Count - 1
                ' The element is worked on in the shared field and assigned back at the end of
                ' each pass. This means every element is reassigned, including hidden ones, which
                ' keep their old values.
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(Irow)
                ' Only elements whose IsDisplay is exactly 1 take a value from the grid.
                If MListStructAlarmSetting.Item(Irow).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(Irow).Type
                                Case EnumAlarmSettingTableVer11.ASPIRATION_LIMIT, EnumAlarmSettingTableVer11.DISPENCE_LIMIT
                                    ' The row index comes from the element's own row field, so the
                                    ' list and the grid have to agree on row positions. If the
                                    ' cell text cannot be converted by CSng, the code jumps to the
                                    ' Catch block.
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case EnumAlarmSettingTableVer11.NOZZLE_CLEAN_FIRST_PRESSURE, EnumAlarmSettingTableVer11.NOZZLE_CLEAN_SECOND_PRESSURE
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                            End Select
                        ' Header rows carry no value and are left as they are.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                        Case DEVICE_TITLE.TIME
                            ' The time cell is read as text and converted to a number by
                            ' FromTimeToNum.
                            _mObjAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                    End Select
                End If
                ' Reassigning the element here is what makes the converted Value show up in the
                ' list.
                MListStructAlarmSetting.Item(Irow) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            ' An exception ends the loop at once. Elements before the failing one already hold new
            ' values, while that element and the ones after it keep their old values. All three
            ' methods log under the same "UpdateStruct" name.
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            AbortTransmit = True
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as UpdateStructVer11, but the type cases are matched against
    ''' EnumAlarmSettingTableVer12. Here AbortTransmit is set before the error is written to the
    ''' log.
    ''' </summary>
    Public Sub UpdateStructVer12(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For Irow As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(Irow)
                If MListStructAlarmSetting.Item(Irow).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(Irow).Type
                                Case EnumAlarmSettingTableVer12.ASPIRATION_LIMIT, EnumAlarmSettingTableVer12.DISPENCE_LIMIT
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case EnumAlarmSettingTableVer12.NOZZLE_CLEAN_FIRST_PRESSURE, EnumAlarmSettingTableVer12.NOZZLE_CLEAN_SECOND_PRESSURE
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                        Case DEVICE_TITLE.TIME
                            _mObjAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                    End Select
                End If
                MListStructAlarmSetting.Item(Irow) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The five-layer table converts only the dispense limit by weight. Nozzle-clean pressures
    ''' still go through PsiToTransmit, and any other type, aspiration included, is copied without
    ''' conversion.
    ''' </summary>
    Public Sub UpdateStructVer5Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For Irow As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(Irow)
                If MListStructAlarmSetting.Item(Irow).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(Irow).Type
                                Case EnumAlarmSettingTableVer5_Layers.DISPENCE_LIMIT
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case EnumAlarmSettingTableVer5_Layers.NOZZLE_CLEAN_FIRST_PRESSURE, EnumAlarmSettingTableVer5_Layers.NOZZLE_CLEAN_SECOND_PRESSURE
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)
                        Case DEVICE_TITLE.TIME
                            ' Both branches call FromTimeToNum in the same way. As a result, the
                            ' blinking-time types end up with the same conversion as every other
                            ' time row.
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer5_Layers.NOZZLE_CLEAN_BLINKING_TIME, EnumAlarmSettingTableVer5_Layers.NOZZLE_ADN_CHECK_BLINKING_TIME

                                    _mObjAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(CSng(dg_table.Item(_mObjAlarmSettingParameters.row, 1, -1)))
                    End Select
                End If
                ' As in the other two methods, each element is written back whether or not it was
                ' displayed.
                MListStructAlarmSetting.Item(Irow) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            ' The logging and abort behaviour matches UpdateStructVer11: after a failure, the list
            ' is left partly updated.
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            AbortTransmit = True
        End Try
    End Sub
#End Region


End Class
