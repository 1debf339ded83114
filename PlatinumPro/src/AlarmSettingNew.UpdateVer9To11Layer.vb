' Copies edited values from column 1 of a settings grid back into the alarm-setting entries, in
' three near-identical variants for layer tables of versions 9, 10 and 11. Each method walks
' MListStructAlarmSetting in order and loads each entry into the shared field
' _mObjAlarmSettingParameters. For displayed entries it converts the grid cell in that entry's row
' according to the entry's Title, and for TYPE entries also its Type, then stores the entry back
' at the same index. Any exception ends the walk, is logged, and sets AbortTransmit for the
' caller.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports DalnoMex


Partial Public Class AlarmSettingNew : Inherits cPlatinumProTable

#Region "Private"


    ''' <summary>
    ''' Only sets AbortTransmit to True and never resets it, so a caller must pass False to learn
    ''' whether this call failed. On failure, entries before the failing one already hold converted
    ''' values, while later ones keep their old values.
    ''' </summary>
    Public Sub UpdateStructVer9Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' An empty list gives an upper bound of -1, so the loop body never runs. The Short
            ' index overflows past 32767 entries, and that exception is caught as an abort like
            ' any other.
            For b As Short = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(b)
                ' Entries whose IsDisplay is anything but 1 skip all conversion but are still
                ' written back unchanged below.
                If MListStructAlarmSetting.Item(b).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(b).Type
                                ' The Type is matched against the version 9 enum members, so the
                                ' comparison depends on those members' numeric values lining up
                                ' with the stored Type.
                                Case EnumAlarmSettingTableVer9_Layers.WEIGHT_700, EnumAlarmSettingTableVer9_Layers.WEIGHT_800
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer9_Layers.PSI_2000, EnumAlarmSettingTableVer9_Layers.PSI_2001
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                ' Any other TYPE entry takes the cell value as is, without a unit
                                ' conversion.
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        ' HEADER rows have no editable value, so their Value is left untouched.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            ' Both branches make the same FromTimeToNum call, so every TIME entry
                            ' gets the same conversion whatever its Type.
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer9_Layers.TIME_2005, EnumAlarmSettingTableVer9_Layers.TIME_2403
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            ' A Title that matches none of these cases leaves the entry's Value as
                            ' it was.
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                ' The write-back runs for every entry, displayed or not, storing the working copy
                ' from the shared field at index b.
                MListStructAlarmSetting.Item(b) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            ' The same module and method names are logged by all three variants, so the log does
            ' not show which version failed. CByte throws if the controller ID is outside 0 to
            ' 255, and that exception would escape this handler.
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the version 9 method, matching Type against the version 10 enum members
    ''' instead.
    ''' </summary>
    Public Sub UpdateStructVer10Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For b As Short = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(b)
                If MListStructAlarmSetting.Item(b).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(b).Type
                                ' Weight entries go through WeightToTransmit, and PSI entries
                                ' through PsiToTransmit below.
                                Case EnumAlarmSettingTableVer10_Layers.WEIGHT_700, EnumAlarmSettingTableVer10_Layers.WEIGHT_800
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer10_Layers.PSI_2000, EnumAlarmSettingTableVer10_Layers.PSI_2001
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        ' Both TIME branches below make the same call.
                        Case DEVICE_TITLE.TIME
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer10_Layers.TIME_2005, EnumAlarmSettingTableVer10_Layers.TIME_2403
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                MListStructAlarmSetting.Item(b) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Flags the caller to skip transmission. The entries already updated are not rolled
            ' back.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Same steps as the version 9 method, matching Type against the version 11 enum members
    ''' instead.
    ''' </summary>
    Public Sub UpdateStructVer11Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For b As Short = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(b)
                If MListStructAlarmSetting.Item(b).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting.Item(b).Type
                                ' The version 11 enum members are used here, so a Type value is
                                ' classed as weight or PSI only if it equals one of these members.
                                Case EnumAlarmSettingTableVer11_Layers.WEIGHT_700, EnumAlarmSettingTableVer11_Layers.WEIGHT_800
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer11_Layers.PSI_2000, EnumAlarmSettingTableVer11_Layers.PSI_2001
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            ' Both TIME branches below make the same FromTimeToNum call.
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer11_Layers.TIME_2005, EnumAlarmSettingTableVer11_Layers.TIME_2403
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                ' Stores the working entry back into the list so the caller sees the converted
                ' value.
                MListStructAlarmSetting.Item(b) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Sets the abort flag before logging, so the caller is still flagged if the logging
            ' call itself throws.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub

#End Region


End Class
