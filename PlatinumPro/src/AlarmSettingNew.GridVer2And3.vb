' Fills column 1 of a grid table with display strings built from the alarm-setting entries in
' MListStructAlarmSetting, giving one grid row to each displayed entry that is not a header. Two
' near-identical methods do this: one matches types against EnumAlarmSetting and the other against
' EnumAlarmSettingTableVer3. The Ver3 method also fills a PRIMARY_TYPE combo and passes True
' instead of False to TempToView. Each pass stores the chosen grid row back into its entry,
' records header positions in _headerRowsList, and then calls UpdateHelpArray on the filled table.
' The shared field _mObjAlarmSettingParameters holds the current entry while it is being worked
' on.
Imports System.Data.SqlClient
Imports DalnoMex
Imports SolnoLio
Imports Dalnomex.Classes
Imports System.Collections.Generic
Imports ControllerConfiguration


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

#Region "Variables Area"

#End Region

#Region "Properties"



#End Region

#Region "Methods"

    ''' <summary>
    ''' Walks the list in order and skips entries whose IsDisplay is not Yes, so they get no row. A
    ''' header does not use up a row, so the next displayed entry takes the same index. For example,
    ''' entries [header, A, B] put the header at 0, A at 0 and B at 1.
    ''' </summary>
    Public Overloads Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim TempRowIndex As Integer = 0
        Dim isHeaderExists As Boolean = False
        With dg_table
            For Index As Int16 = 0 To MListStructAlarmSetting.Count - 1
                ' The entry is loaded into the shared field so its row can be set, then stored
                ' back into the list at the end of this iteration.
                _mObjAlarmSettingParameters = MListStructAlarmSetting(Index)
                If MListStructAlarmSetting(Index).IsDisplay = Utilities.enumYesNo.Yes Then
                    Select Case _mObjAlarmSettingParameters.Title

                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(Index).Type
                                Case EnumAlarmSetting.MAX_ALARM_HUM_VALUE
                                    ' "{0:0}" rounds to a whole number and "{0:0.0}" keeps one
                                    ' decimal, so 12.46 shows as "12" or "12.5" respectively,
                                    ' using the current culture's separator.
                                    .Item(TempRowIndex, 1, -1) = WeightToView(MListStructAlarmSetting(Index).Value, True)
                                Case EnumAlarmSetting.MAX_RH_SETPOINT
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                                Case EnumAlarmSetting.MAX_QTY_SETPOINT, EnumAlarmSetting.MIN_QTY_SETPOINT, EnumAlarmSetting.QTY_ALERT_OFFSET, EnumAlarmSetting.CLOSE_IN_QTY_OFFSET, EnumAlarmSetting.QTY_POINT_LOADED
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0.0}", MListStructAlarmSetting(Index).Value)
                                Case EnumAlarmSetting.MIN_TEMP_DIFFERENCE, EnumAlarmSetting.TEMP_DIFFERENCE
                                    .Item(TempRowIndex, 1, -1) = PsiToView(MListStructAlarmSetting(Index).Value)
                                Case Else
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                            End Select
                        Case modConsts.DEVICE_TITLE.HEADER
                            ' The header records TempRowIndex, which is the row the next displayed
                            ' entry will take. The insert position comes from Utilities.increase
                            ' on _mIntRowIndexForHeader, which this method never resets.
                            _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), TempRowIndex)
                            isHeaderExists = True
                        ' Combo values are placed in the cell unformatted. A combo Type not listed
                        ' here leaves the cell unwritten, but the entry still takes a row.
                        Case modConsts.DEVICE_TITLE.COMBO
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSetting.DEPOSIT_FLOOR_TYPE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSetting.TIME_TO_CLOSE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSetting.TEMP_UNIT_TYPE, EnumAlarmSetting.SMS_TYPE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                            End Select

                        Case modConsts.DEVICE_TITLE.TIME
                            ' Time entries are stored as numbers and turned into display text by
                            ' Utilities.FromNumToTime.
                            .Item(TempRowIndex, 1, -1) = Utilities.FromNumToTime(MListStructAlarmSetting(Index).Value)

                        Case modConsts.DEVICE_TITLE.TEMP
                            .Item(TempRowIndex, 1, -1) = TempToView(MListStructAlarmSetting(Index).Value, False)

                        Case modConsts.DEVICE_TITLE.DIFF
                            .Item(TempRowIndex, 1, -1) = DiffToView(MListStructAlarmSetting(Index).Value)

                    End Select

                    ' The flag is cleared straight after use, so only the header entry itself
                    ' skips row assignment and keeps its previous row value.
                    If Not isHeaderExists Then
                        _mObjAlarmSettingParameters.row = TempRowIndex
                        TempRowIndex += 1
                    Else
                        isHeaderExists = False
                    End If

                    ' Without this write-back the row set above would stay only in the shared
                    ' field and be lost on the next iteration.
                    MListStructAlarmSetting(Index) = _mObjAlarmSettingParameters

                End If

            Next
        End With
        ' Runs only after every row is written and every entry holds its final row.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Follows the same walk and row rules as the Ver2 method, but matches types against
    ''' EnumAlarmSettingTableVer3.
    ''' </summary>
    Public Overloads Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim TempRowIndex As Integer = 0
        Dim isHeaderExists As Boolean = False
        With dg_table
            For Index As Int16 = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(Index)
                If MListStructAlarmSetting(Index).IsDisplay = Utilities.enumYesNo.Yes Then
                    Select Case _mObjAlarmSettingParameters.Title

                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(Index).Type
                                Case EnumAlarmSettingTableVer3.MAX_ALARM_HUM_VALUE
                                    .Item(TempRowIndex, 1, -1) = WeightToView(MListStructAlarmSetting(Index).Value, True)
                                Case EnumAlarmSettingTableVer3.MAX_RH_SETPOINT
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                                Case EnumAlarmSettingTableVer3.MAX_QTY_SETPOINT, EnumAlarmSettingTableVer3.MIN_QTY_SETPOINT, EnumAlarmSettingTableVer3.QTY_ALERT_OFFSET, EnumAlarmSettingTableVer3.CLOSE_IN_QTY_OFFSET, EnumAlarmSettingTableVer3.QTY_POINT_LOADED
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0.0}", MListStructAlarmSetting(Index).Value)
                                Case EnumAlarmSettingTableVer3.MIN_TEMP_DIFFERENCE, EnumAlarmSettingTableVer3.TEMP_DIFFERENCE
                                    .Item(TempRowIndex, 1, -1) = PsiToView(MListStructAlarmSetting(Index).Value)
                                Case Else
                                    .Item(TempRowIndex, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                            End Select
                        Case modConsts.DEVICE_TITLE.HEADER
                            ' Header handling is the same as in Ver2: the position is taken from
                            ' the current TempRowIndex, and no row is consumed.
                            _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), TempRowIndex)
                            isHeaderExists = True
                        Case modConsts.DEVICE_TITLE.COMBO
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer3.DEPOSIT_FLOOR_TYPE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer3.TIME_TO_CLOSE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer3.TEMP_UNIT_TYPE, EnumAlarmSettingTableVer3.SMS_TYPE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                                ' PRIMARY_TYPE is a combo entry handled only in this Ver3 method
                                ' and, like the other combos, is written unformatted.
                                Case EnumAlarmSettingTableVer3.PRIMARY_TYPE
                                    .Item(TempRowIndex, 1, -1) = _mObjAlarmSettingParameters.Value
                            End Select

                        Case modConsts.DEVICE_TITLE.TIME
                            .Item(TempRowIndex, 1, -1) = Utilities.FromNumToTime(MListStructAlarmSetting(Index).Value)

                        Case modConsts.DEVICE_TITLE.TEMP
                            ' The Ver3 table passes True as TempToView's second argument, where
                            ' Ver2 passes False, so the two tables can show the same stored
                            ' temperature differently.
                            .Item(TempRowIndex, 1, -1) = TempToView(MListStructAlarmSetting(Index).Value, True)

                        Case modConsts.DEVICE_TITLE.DIFF
                            .Item(TempRowIndex, 1, -1) = DiffToView(MListStructAlarmSetting(Index).Value)

                    End Select

                    ' Only non-header entries get a row and move the counter forward, which keeps
                    ' the grid rows contiguous.
                    If Not isHeaderExists Then
                        _mObjAlarmSettingParameters.row = TempRowIndex
                        TempRowIndex += 1
                    Else
                        isHeaderExists = False
                    End If

                    MListStructAlarmSetting(Index) = _mObjAlarmSettingParameters

                End If

            Next
        End With
        ' UpdateHelpArray receives the table only after all rows and stored row numbers are final.
        UpdateHelpArray(dg_table)

    End Sub


#End Region

End Class
