' Copies edited alarm settings from a grid table back into MListStructAlarmSetting before
' transmission, with one method per table version (2, 3 and 4). Each method walks the list by
' index and stages each entry in the shared field _mObjAlarmSettingParameters. For displayed
' entries it reads the grid cell at the entry's row and converts it according to the entry's
' Title. TYPE entries are further split by Type, using the enum that matches the method's version.
' The staged entry is then written back to the list. Any exception stops the walk, sets
' AbortTransmit and logs the error, so the caller can skip sending.
Imports DalnoMex
Imports SolnoLio


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Uses the version-2 enum EnumAlarmSetting to pick weight and PSI conversions. AbortTransmit
    ''' is only ever set to True here, so a caller that reuses the flag must reset it beforehand.
    ''' </summary>
    Public Sub UpdateStructVer2(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' An empty list gives an upper bound of -1, so the body never runs and nothing
            ' changes.
            For i As Short = 0 To MListStructAlarmSetting.Count - 1
                ' The entry is staged in a class field rather than a local, so any other member
                ' reading _mObjAlarmSettingParameters sees the last entry processed.
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)

                ' Entries whose IsDisplay is not 1 skip conversion but are still written back
                ' below, unchanged.
                If MListStructAlarmSetting(i).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            ' Selects on the list entry's Type rather than the staged copy. The
                            ' two hold the same value because nothing between the staging and this
                            ' line modifies either.
                            Select Case MListStructAlarmSetting(i).Type
                                Case EnumAlarmSetting.U_AS_WEIGHT_1
                                    ' Weight rows go through WeightToTransmit instead of being
                                    ' copied raw.
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                                'Kodem From Psi
                                Case EnumAlarmSetting.U_AS_PSI_1, EnumAlarmSetting.U_AS_PSI_2
                                    ' Both PSI alarm types share one conversion.
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                                Case Else
                                    ' Any other TYPE entry takes the grid cell as it stands.
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)
                            End Select


                        ' Header rows have no case body, so their Value keeps whatever the list
                        ' already held.
                        Case modConsts.DEVICE_TITLE.HEADER

                        Case modConsts.DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)


                        ' Time cells are turned into a number by Utilities.FromTimeToNum before
                        ' storing.
                        Case modConsts.DEVICE_TITLE.TIME
                            'Kodem From Time
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row))

                        Case modConsts.DEVICE_TITLE.TEMP
                            'Kodem From Temp
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                        ' DIFF rows use a separate conversion from TEMP rows.
                        Case modConsts.DEVICE_TITLE.DIFF
                            'Kodem From TempD
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row))


                    End Select
                End If

                ' Runs for every index, including hidden rows and Titles that match no case. This
                ' keeps the list and the staged entry aligned at each step.
                MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Entries written back before the failing index keep their converted values; later
            ' entries are left as they were.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as UpdateStructVer2. The only difference is that weight and PSI types are matched
    ''' against EnumAlarmSettingTableVer3.
    ''' </summary>
    Public Sub UpdateStructVer3(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i As Short = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)

                If MListStructAlarmSetting(i).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(i).Type
                                ' The enum member names match those of the other versions, but the
                                ' underlying Type values compared here are those of
                                ' EnumAlarmSettingTableVer3.
                                Case EnumAlarmSettingTableVer3.U_AS_WEIGHT_1
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                                'Kodem From Psi
                                Case EnumAlarmSettingTableVer3.U_AS_PSI_1, EnumAlarmSettingTableVer3.U_AS_PSI_2
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)
                            End Select


                        Case modConsts.DEVICE_TITLE.HEADER

                        Case modConsts.DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)


                        Case modConsts.DEVICE_TITLE.TIME
                            'Kodem From Time
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row))

                        Case modConsts.DEVICE_TITLE.TEMP
                            'Kodem From Temp
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                        Case modConsts.DEVICE_TITLE.DIFF
                            'Kodem From TempD
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row))


                    End Select
                End If

                MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the other two methods, with TYPE entries matched against
    ''' EnumAlarmSettingTableVer4.
    ''' </summary>
    Public Sub UpdateStructVer4(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i As Short = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)

                If MListStructAlarmSetting(i).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(i).Type
                                ' Only these enum comparisons differ from the version 2 and 3
                                ' methods; the Title dispatch and write-back are the same.
                                Case EnumAlarmSettingTableVer4.U_AS_WEIGHT_1
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                                'Kodem From Psi
                                Case EnumAlarmSettingTableVer4.U_AS_PSI_1, EnumAlarmSettingTableVer4.U_AS_PSI_2
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)
                            End Select


                        Case modConsts.DEVICE_TITLE.HEADER

                        Case modConsts.DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)


                        Case modConsts.DEVICE_TITLE.TIME
                            'Kodem From Time
                            _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row))

                        Case modConsts.DEVICE_TITLE.TEMP
                            'Kodem From Temp
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                        Case modConsts.DEVICE_TITLE.DIFF
                            'Kodem From TempD
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row))


                    End Select
                End If

                MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
            Next
        Catch ex As Exception
            AbortTransmit = True
            ' All three methods log with the same module and method labels plus m_intControllerID,
            ' so the log entry records which controller failed.
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0)
        End Try
    End Sub

End Class
