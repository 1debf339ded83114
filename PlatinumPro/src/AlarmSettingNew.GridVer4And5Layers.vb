' Fills the value column of an alarm-settings grid from the in-memory list of alarm setting
' entries. One method handles the version 4 layout and one the version 5 layers layout; they
' differ in the enum used to match entry types and in how an exception is handled. Each method
' walks MListStructAlarmSetting in order, formats the value of each displayed entry by its Title
' and Type, and writes it into CONST_COLUMN_ONE of the next grid row. Header entries take no row
' of their own; instead the row index that follows them is recorded in _headerRowsList. Each
' displayed entry's grid row is written back into the list, and UpdateHelpArray is then called on
' the grid.
Imports DalnoMex
Imports DevicesGroupsManager
Imports System.Data.Odbc
Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

#Region "Convert functions"

    ''' <summary>
    ''' Row numbers are dense over displayed, non-header entries: for displayed entries [header, A,
    ''' B, header, C] the headers record rows 0 and 2, and A, B and C get rows 0, 1 and 2.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer4(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        ' Next grid row to write; it advances only for displayed entries that are not headers.
        Dim _mIntRowIndex As Integer = 0
        ' Set by a header entry so the row-advance step below skips it, then cleared again for the
        ' next entry.
        Dim _mblnIsHeaderFound As Boolean = False
        Try
            Dim w As datagridTable = dg_table
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1 Step 1
                ' _mObjAlarmSettingParameters is a class field used as the working copy of the
                ' current entry; its changes reach the list only through the write-back at the end
                ' of the iteration.
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)
                ' Entries whose IsDisplay is not 1 are skipped entirely: they get no row, their
                ' row field is left as it was, and no grid cell is written.
                If MListStructAlarmSetting(i).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_WEIGHT 'Laying weight
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = WeightToView(MListStructAlarmSetting(i).Value, True)
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_HYSTERESIS 'Laying Alarm Hysteresis
                                    ' "{0:0}" rounds to a whole number, so a value of 7.6 would
                                    ' show as 8. The Case Else below uses the same format, so
                                    ' every TYPE entry writes a cell.
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_MOTORPAUSE_VENTMOTORON, EnumAlarmSettingTableVer4.LAYINGGRID_MOTORPAUSE_VENTMOTOROFF, EnumAlarmSettingTableVer4.LAYINGGRID_MOTORPAUSE_VENTMOTORON_FSMIN, EnumAlarmSettingTableVer4.LAYINGGRID_MOTORPAUSE_VENTMOTOROFF_FSMIN, EnumAlarmSettingTableVer4.LAYINGFS_MINSPEED
                                    ' One decimal place, so a value of 12.34 would show as 12.3,
                                    ' using the current culture's decimal separator.
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0.0}", MListStructAlarmSetting(i).Value)
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_VACUMALARMLIMIT, EnumAlarmSettingTableVer4.LAYINGGRID_EQRATIO_VACUMALARMLIMIT
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = PsiToView(MListStructAlarmSetting(i).Value)
                                Case Else
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                            End Select
                        Case modConsts.DEVICE_TITLE.HEADER
                            ' The header is given the index of the row that the next displayed
                            ' entry will fill, because the index is not advanced for the header
                            ' itself. _headerRowsList and _mIntRowIndexForHeader are fields not
                            ' reset here, so the insert position depends on what they hold before
                            ' the call.
                            _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), _mIntRowIndex)
                            _mblnIsHeaderFound = True
                        Case modConsts.DEVICE_TITLE.COMBO
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_PULSE_BUSY 'Laying Pulse At Busy time
                                    ' COMBO values are stored as the raw Value with no formatting.
                                    ' A COMBO entry whose Type matches none of these cases leaves
                                    ' its cell unwritten but still takes a row.
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_SILENCE_ON_OFF, EnumAlarmSettingTableVer4.LAYINGGRID_HIGH_RECOGNITION_CONFIRM_SWITCH
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer4.LAYING_VENTILATION_REDUCE_CHECK_SOURCE, EnumAlarmSettingTableVer4.LAYING_RECOVERY_SYSTEM_STATE
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer4.LAYINGGRID_OPERATION_MODE
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                            End Select
                        Case modConsts.DEVICE_TITLE.TIME
                            ' The FromNumToTime result is stored as an Object in the cell.
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = CObj(FromNumToTime(MListStructAlarmSetting(i).Value))
                        Case modConsts.DEVICE_TITLE.TEMP
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = TempToView(MListStructAlarmSetting(i).Value, False)
                        Case modConsts.DEVICE_TITLE.DIFF
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = DiffToView(MListStructAlarmSetting(i).Value)
                    End Select

                    ' Only non-header entries record their row and consume one, so a header and
                    ' the displayed entry after it share the same index.
                    If Not _mblnIsHeaderFound Then
                        _mObjAlarmSettingParameters.row = _mIntRowIndex
                        _mIntRowIndex += 1
                    Else
                        _mblnIsHeaderFound = False
                    End If
                    ' Stores the updated row back into the list entry; for a header the entry is
                    ' stored back with its row unchanged.
                    MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
                End If

            Next i
            ' Clears only the local alias; dg_table, passed ByRef, still holds the filled grid.
            w = Nothing
            ' Reached only when the whole loop finished without an exception, so a failure
            ' part-way leaves the grid partly filled and UpdateHelpArray uncalled.
            UpdateHelpArray(dg_table)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same walk and row numbering as the version 4 method, but entry types are compared against
    ''' EnumAlarmSettingTableVer5_Layers members, so which format an entry gets depends on that
    ''' enum's values.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer5Layers(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim _mIntRowIndex As Integer = 0
        Dim _mblnIsHeaderFound As Boolean = False
        Try
            Dim w As datagridTable = dg_table
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1 Step 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)
                ' Same display filter: hidden entries get no row and no cell.
                If MListStructAlarmSetting(i).IsDisplay = 1 Then
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            Select Case MListStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_WEIGHT 'Laying weight
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = WeightToView(MListStructAlarmSetting(i).Value, True)
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_HYSTERESIS 'Laying Alarm Hysteresis
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_MOTORPAUSE_VENTMOTORON, EnumAlarmSettingTableVer5_Layers.LAYINGGRID_MOTORPAUSE_VENTMOTOROFF, EnumAlarmSettingTableVer5_Layers.LAYINGGRID_MOTORPAUSE_VENTMOTORON_FSMIN, EnumAlarmSettingTableVer5_Layers.LAYINGGRID_MOTORPAUSE_VENTMOTOROFF_FSMIN, EnumAlarmSettingTableVer5_Layers.LAYINGFS_MINSPEED
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0.0}", MListStructAlarmSetting(i).Value)
                                ' Vacuum limits are converted through PsiToView rather than a
                                ' fixed numeric format.
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_VACUMALARMLIMIT, EnumAlarmSettingTableVer5_Layers.LAYINGGRID_EQRATIO_VACUMALARMLIMIT
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = PsiToView(MListStructAlarmSetting(i).Value)
                                Case Else
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                            End Select
                        Case modConsts.DEVICE_TITLE.HEADER
                            ' Same header rule: it records the row the next displayed entry will
                            ' occupy, without consuming one.
                            _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), _mIntRowIndex)
                            _mblnIsHeaderFound = True
                        Case modConsts.DEVICE_TITLE.COMBO
                            Select Case _mObjAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_PULSE_BUSY 'Laying Pulse At Busy time
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_SILENCE_ON_OFF, EnumAlarmSettingTableVer5_Layers.LAYINGGRID_HIGH_RECOGNITION_CONFIRM_SWITCH
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer5_Layers.LAYING_VENTILATION_REDUCE_CHECK_SOURCE, EnumAlarmSettingTableVer5_Layers.LAYING_RECOVERY_SYSTEM_STATE
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                                Case EnumAlarmSettingTableVer5_Layers.LAYINGGRID_OPERATION_MODE
                                    w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                            End Select
                        Case modConsts.DEVICE_TITLE.TIME
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = CObj(FromNumToTime(MListStructAlarmSetting(i).Value))
                        Case modConsts.DEVICE_TITLE.TEMP
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = TempToView(MListStructAlarmSetting(i).Value, False)
                        Case modConsts.DEVICE_TITLE.DIFF
                            w.Item(_mIntRowIndex, CONST_COLUMN_ONE) = DiffToView(MListStructAlarmSetting(i).Value)
                    End Select

                    ' Headers do not advance the index, so the entry after a header reuses the row
                    ' the header recorded.
                    If Not _mblnIsHeaderFound Then
                        _mObjAlarmSettingParameters.row = _mIntRowIndex
                        _mIntRowIndex += 1
                    Else
                        _mblnIsHeaderFound = False
                    End If
                    MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
                End If

            Next i
            w = Nothing
            ' Called only after every entry has been processed and its row stored in the list.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Any exception from the walk or from UpdateHelpArray is logged with the controller id
            ' and the exception text, and the method then returns normally, leaving any rows
            ' already written in place.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0)
        End Try
    End Sub

#End Region

End Class
