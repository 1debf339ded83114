' Copies alarm-setting values edited in a grid back into the class's list of setting entries, with
' one method for each table layout version: 8, 9 and 10. Each method walks MListStructAlarmSetting
' in order and loads each entry into the class-level _mObjAlarmSettingParameters field. For
' displayed entries it reads the grid cell at the entry's row, converts it by title with
' WeightToTransmit, PsiToTransmit, TempToTransmit, DiffToTransmit or Utilities.FromTimeToNum, and
' stores the entry back. The caller picks the method that matches the table version. All three
' share that one working field.
Imports DalnoMex
Imports System
Imports System.Collections.Generic

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Copies each displayed grid value into its entry, converted to controller units by title or
    ''' type. Any exception stops the loop, is logged and sets AbortTransmit, so entries already
    ''' processed keep their new values and the rest keep their old ones.
    ''' </summary>
    Public Sub UpdateStructVer8(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False) ''  ver8
        Dim _mTmpInt As Short
        Try
            For _mTmpInt = 0 To MListStructAlarmSetting.Count - 1
                ' The working copy lives in a class field, so after the loop it still holds the
                ' last entry processed.
                _mObjAlarmSettingParameters = MListStructAlarmSetting(_mTmpInt)
                If MListStructAlarmSetting(_mTmpInt).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            ' For TYPE rows the conversion depends on which setting the entry is,
                            ' matched against the version 8 enum: a Type equal to
                            ' InletFilterWeight goes through WeightToTransmit, and any Type not
                            ' named here gets the raw cell value.
                            Select Case MListStructAlarmSetting(_mTmpInt).Type
                                Case EnumAlarmSettingTableVer8.InletFilterWeight, EnumAlarmSettingTableVer8.losTempForDefPurge ''  Alarm Setting 
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case EnumAlarmSettingTableVer8.cmbPreasureloadunload, EnumAlarmSettingTableVer8.cmdPreasureoilalarm
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                            End Select
                        ' HEADER rows carry no editable value, so this empty case keeps the old
                        ' Value. Titles not listed at all behave the same way.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                        Case DEVICE_TITLE.TIME
                            ' Time cells are turned into the numeric form the entry stores.
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                    End Select
                End If
                ' List elements are read as copies when the entry type is a value type, so only
                ' this write-back puts the edited Value into the list.
                MListStructAlarmSetting(_mTmpInt) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' This is only ever set to True and never reset, so the caller must pass False to
            ' detect a failure in this call.
            AbortTransmit = True
            ' The same source and method names are logged by all three versions, so the log does
            ' not show which version failed.
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString(),,,,,)
        End Try
    End Sub
    ''' <summary>
    ''' Same steps and failure behaviour as UpdateStructVer8, but TYPE rows are matched against
    ''' EnumAlarmSettingTableVer9 members, so the converted settings follow that enum's values.
    ''' </summary>
    Public Sub UpdateStructVer9(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False) ''  ver9
        Dim _mTmpInt As Short
        Try
            For _mTmpInt = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(_mTmpInt)
                If MListStructAlarmSetting(_mTmpInt).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(_mTmpInt).Type
                                ' If a member has a different numeric value in the version 9 enum,
                                ' a different entry Type gets weight conversion here than in
                                ' version 8.
                                Case EnumAlarmSettingTableVer9.InletFilterWeight, EnumAlarmSettingTableVer9.losTempForDefPurge ''  Alarm Setting 
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case EnumAlarmSettingTableVer9.cmbPreasureloadunload, EnumAlarmSettingTableVer9.cmdPreasureoilalarm
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                        Case DEVICE_TITLE.TIME
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                    End Select
                End If
                ' Writes back every entry, including hidden and HEADER entries, which keep their
                ' old Value.
                MListStructAlarmSetting(_mTmpInt) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' A thrown exception leaves earlier entries updated and later ones untouched.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString(),,,,,)
        End Try

    End Sub
    ''' <summary>
    ''' Version 10 variant, identical to the others except that TYPE rows are matched against
    ''' EnumAlarmSettingTableVer10 members.
    ''' </summary>
    Public Sub UpdateStructVer10(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim _mTmpInt As Short
        Try
            For _mTmpInt = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(_mTmpInt)
                If MListStructAlarmSetting(_mTmpInt).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(_mTmpInt).Type
                                ' A Type not named in either case below falls through to the raw
                                ' grid value with no unit conversion.
                                Case EnumAlarmSettingTableVer10.InletFilterWeight, EnumAlarmSettingTableVer10.losTempForDefPurge ''  Alarm Setting 
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case EnumAlarmSettingTableVer10.cmbPreasureloadunload, EnumAlarmSettingTableVer10.cmdPreasureoilalarm
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table.Item(_mObjAlarmSettingParameters.row)
                        Case DEVICE_TITLE.TIME
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(_mObjAlarmSettingParameters.row))
                    End Select
                End If
                ' Stores the edited copy, as in the earlier versions.
                MListStructAlarmSetting(_mTmpInt) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' Flags the failure so the caller can skip sending a partly updated list.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString(),,,,,)
        End Try

    End Sub

End Class
