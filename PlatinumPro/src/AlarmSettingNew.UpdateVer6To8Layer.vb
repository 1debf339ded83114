' Copies alarm-setting values edited in a data grid back into the shared list
' MListStructAlarmSetting, with one routine for each table layout (versions 6, 7 and 8). Each
' routine walks the list in order and loads each item into the shared field
' _mObjAlarmSettingParameters. It reads column 1 of the grid row that the item keeps in its row
' field, converts that cell by the item's Title and Type, and stores the item back at the same
' index. The three routines differ only in which layout enum supplies the weight and pressure Type
' members. Any exception ends the pass, is logged, and sets the caller's AbortTransmit flag.
Imports DalnoMex

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

	'--------------------------------------------------------------------------------------
    '	FUNCTION			:	UpdateStructVer6Layer
    '	DESCRIPTION			:   fill structure AlarmSetting values from Screen
    '	INPUT				: 	dg_table - datagridTable Class
    '	RETURN VALUE		: 	none  
    '	REMARKS				:   
    '---------------------------------------------------------------------------------------
    Sub UpdateStructVer6Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' An exception on any row ends the whole pass. Rows handled before it keep their new
        ' values and later rows keep their old ones, so the caller should act on AbortTransmit
        ' rather than on the list contents.
        Try
            ' An empty list gives an upper bound of -1, so the loop body never runs and nothing
            ' changes.
            For indexRows As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(indexRows)
                If MListStructAlarmSetting(indexRows).IsDisplay = 1 Then
                    ' Title picks the conversion. For example, a TEMP item passes its grid cell
                    ' through TempToTransmit, while a COMBO item stores the cell as it is.
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            ' Within TYPE items, the layout-6 LPcmtw2/LPcmtw3 members go through
                            ' WeightToTransmit and HPcmtw2/HPcmtw3 go through PsiToTransmit. Every
                            ' other TYPE item takes the raw cell value.
                            Select Case MListStructAlarmSetting(indexRows).Type
                                Case EnumAlarmSettingTableVer6_Layers.LPcmtw2, EnumAlarmSettingTableVer6_Layers.LPcmtw3    ' LPcmtw
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer6_Layers.HPcmtw2, EnumAlarmSettingTableVer6_Layers.HPcmtw3    ' HPcmtw
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        ' HEADER items carry no editable value, so no cell is read and the item
                        ' keeps its current Value.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            ' Both the listed period-time members and every other TIME item have
                            ' their cell converted with Utilities.FromTimeToNum before storing.
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer6_Layers.ControlPeriodTime, EnumAlarmSettingTableVer6_Layers.CutPeriodTime
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                ' This runs for every row, shown or not. Without it the edits made on the shared
                ' field would not reach the list.
                MListStructAlarmSetting(indexRows) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' The error is logged under the controller id, narrowed with CByte. AbortTransmit is
            ' then set so the caller can skip sending a partly updated table.
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString())
            AbortTransmit = True
        End Try
    End Sub
    '--------------------------------------------------------------------------------------
    '	FUNCTION			:	UpdateStructVer7Layer
    '	DESCRIPTION			:   fill structure AlarmSetting values from Screen
    '	INPUT				: 	dg_table - datagridTable Class
    '	RETURN VALUE		: 	none  
    '	REMARKS				:   
    '---------------------------------------------------------------------------------------
    Sub UpdateStructVer7Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Failure handling matches the version 6 routine. Rows before the failing one keep their
        ' new values and later rows keep their old ones.
        Try
            For indexRows As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(indexRows)
                If MListStructAlarmSetting(indexRows).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            ' In layout 7 the weight and pressure members are LPcmtw1/LPcmtw2 and
                            ' HPcmtw1/HPcmtw2, not the 2/3 members used by layouts 6 and 8.
                            Select Case MListStructAlarmSetting(indexRows).Type
                                Case EnumAlarmSettingTableVer7_Layers.LPcmtw1, EnumAlarmSettingTableVer7_Layers.LPcmtw2    ' LPcmtw
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer7_Layers.HPcmtw1, EnumAlarmSettingTableVer7_Layers.HPcmtw2    ' HPcmtw
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        ' HEADER items are left unchanged here as well.
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer7_Layers.ControlPeriodTime, EnumAlarmSettingTableVer7_Layers.CutPeriodTime
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                ' Stores the item back at the same index for every row, so edits on the shared
                ' field reach the list.
                MListStructAlarmSetting(indexRows) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' Here the flag is set before the error is written, the reverse of the version 6
            ' order. In both routines the caller receives AbortTransmit = True once the catch
            ' completes.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString())
        End Try
    End Sub
    '--------------------------------------------------------------------------------------
    '	FUNCTION			:	UpdateStructVer8Layer
    '	DESCRIPTION			:   fill structure AlarmSetting values from Screen
    '	INPUT				: 	dg_table - datagridTable Class
    '	RETURN VALUE		: 	none  
    '	REMARKS				:   
    '---------------------------------------------------------------------------------------
    Sub UpdateStructVer8Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Processing is the same as the version 6 routine apart from the enum used to test Type.
        Try
            For indexRows As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(indexRows)
                If MListStructAlarmSetting(indexRows).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case DEVICE_TITLE.TYPE
                            ' Layout 8 uses the same member pairs as layout 6: LPcmtw2/LPcmtw3 go
                            ' through WeightToTransmit and HPcmtw2/HPcmtw3 go through
                            ' PsiToTransmit.
                            Select Case MListStructAlarmSetting(indexRows).Type
                                Case EnumAlarmSettingTableVer8_Layers.LPcmtw2, EnumAlarmSettingTableVer8_Layers.LPcmtw3    ' LPcmtw
                                    _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case EnumAlarmSettingTableVer8_Layers.HPcmtw2, EnumAlarmSettingTableVer8_Layers.HPcmtw3    ' HPcmtw
                                    _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                            End Select
                        Case DEVICE_TITLE.HEADER
                        Case DEVICE_TITLE.COMBO
                            _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row, 1)
                        Case DEVICE_TITLE.TIME
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer8_Layers.ControlPeriodTime, EnumAlarmSettingTableVer8_Layers.CutPeriodTime
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                                Case Else
                                    _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row, 1))
                            End Select
                        Case DEVICE_TITLE.TEMP
                            _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                        Case DEVICE_TITLE.DIFF
                            _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row, 1))
                    End Select
                End If
                ' Write-back happens for every row, including rows not displayed, which keeps the
                ' list aligned with the shared field after each step.
                MListStructAlarmSetting(indexRows) = _mObjAlarmSettingParameters
            Next


        Catch ex As Exception
            ' The caller sees AbortTransmit = True only when some row's conversion or grid read
            ' raised an exception during this pass.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString())
        End Try
    End Sub

End Class
