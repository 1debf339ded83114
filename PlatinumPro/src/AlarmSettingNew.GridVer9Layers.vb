' Fills the value column of a grid table from the in-memory alarm-setting list for the layers
' variant of the controller. The single sub walks MListStructAlarmSetting in order, skips entries
' not flagged for display, and formats each displayed value by its title category and type. It
' records the grid row each entry landed on back into the list. Header entries take no grid row;
' their insertion point is added to _headerRowsList instead. Afterwards the help array is
' refreshed from the table, and any exception is logged rather than rethrown.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Collections.Generic
Imports DalnoMex
Imports DalnoMex.Utilities
Imports DevicesGroupsManager

Imports TitleEnums = PlatinumPro.modConsts.DEVICE_TITLE

#End Region

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

#Region "MDM variables"

#End Region

#Region "Functions and sub"
#Region "Constructor"
#End Region

#Region "Conversion functions from datatable to structure"

#End Region

#Region "Conversion functions from structure to datatable"

#End Region


    Sub ConvertDataFromStructureToDataTableVer9Layers(ByRef dg_table As datagridTable, Optional ByVal SelectedLanguage As Lang = 0)
        ' Grid row counter, advanced only for displayed non-header entries, so it falls behind
        ' intLoop. For example, entries header, value, hidden, value put entry 1 in row 0 and
        ' entry 3 in row 1.
        Dim intLoop1 As Integer = 0
        ' Set when the current entry is a header, so it consumes no row; cleared after every
        ' displayed entry.
        Dim blnHeader As Boolean = False
        Try
            With dg_table
                For intLoop As Short = 0 To MListStructAlarmSetting.Count - 1
                    ' The entry is held in the shared field so its row can be set and the entry
                    ' written back into the list below.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(intLoop)
                    ' Entries whose IsDisplay is not 1 get no row and keep their stored row value
                    ' unchanged.
                    If MListStructAlarmSetting(intLoop).IsDisplay = 1 Then
                        Select Case _mObjAlarmSettingParameters.Title
                            Case TitleEnums.TYPE
                                Select Case MListStructAlarmSetting(intLoop).Type
                                    Case EnumAlarmSettingTableVer9_Layers.USER_TEMP_DIFF, EnumAlarmSettingTableVer9_Layers.USER_PROBE_ADR3
                                        .Item(intLoop1, 1, -1) = WeightToView(MListStructAlarmSetting(intLoop).Value, True)
                                    Case EnumAlarmSettingTableVer9_Layers.AIR_SPEED
                                        .Item(intLoop1, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(intLoop).Value)
                                    Case EnumAlarmSettingTableVer9_Layers.RIGHT_TEMP_DIFF_AFTER_ALARM, EnumAlarmSettingTableVer9_Layers.LEFT_HEATING_RELEASE_PER, _
                                        EnumAlarmSettingTableVer9_Layers.RIGHT_HEATING_RELEASE_PER, EnumAlarmSettingTableVer9_Layers.FLOOR_COOLING_VALVE_LIMIT
                                        ' One decimal place, e.g. 12.34 becomes "12.3".
                                        .Item(intLoop1, 1, -1) = String.Format("{0:0.0}", MListStructAlarmSetting(intLoop).Value)
                                    Case EnumAlarmSettingTableVer9_Layers.TARGET_HUMID_SUB_SUMMER, EnumAlarmSettingTableVer9_Layers.TARGET_HUMID_SUB_WINTER
                                        .Item(intLoop1, 1, -1) = PsiToView(MListStructAlarmSetting(intLoop).Value)
                                    ' These two types get a cell value only on 10- or 5-layer
                                    ' controllers; on other controller types the cell is left as
                                    ' it was, but a row is still consumed.
                                    Case EnumAlarmSettingTableVer9_Layers.G_TIMER_AI1, EnumAlarmSettingTableVer9_Layers.NAKED_ALARM_RESET_TIME
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumPro_10_Layers, ControllerType.PlatinumPro_5_Layers
                                                .Item(intLoop1, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(intLoop).Value)
                                        End Select
                                    Case Else
                                        ' Remaining TYPE entries are shown as whole numbers, e.g.
                                        ' 7.6 becomes "8".
                                        .Item(intLoop1, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting(intLoop).Value)
                                End Select
                            Case TitleEnums.HEADER
                                'Add an element for an insert point into the datatable
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), intLoop1)
                                blnHeader = True
                            Case TitleEnums.COMBO
                                ' Combo entries store the raw value for the listed types; any
                                ' other combo type leaves the cell unset but still takes a row.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer9_Layers.G_AL1_TEXT, EnumAlarmSettingTableVer9_Layers.G_AL2_TEXT
                                        .Item(intLoop1, 1, -1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer9_Layers.COMPRESSOR_START_TIME, EnumAlarmSettingTableVer9_Layers.RTU_COMMUNICATION_ERROR_TIME
                                        .Item(intLoop1, 1, -1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer9_Layers.COMP_VIBRATION_TYPE, EnumAlarmSettingTableVer9_Layers.AJAR_AL_TYPE, _
                                    EnumAlarmSettingTableVer9_Layers.NO_FILTER_ALARM, EnumAlarmSettingTableVer9_Layers.SMS_ENABLED
                                        .Item(intLoop1, 1, -1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer9_Layers.ICING_ALARM_TYPE
                                        .Item(intLoop1, 1, -1) = _mObjAlarmSettingParameters.Value
                                End Select
                            Case TitleEnums.TIME
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer9_Layers.PLANT_SELFCHECK_RESTART_TIME, EnumAlarmSettingTableVer9_Layers.HI_EXH_ALARM
                                        ' Same controller gating as the TYPE branch: these two
                                        ' time entries are written only for 10- or 5-layer
                                        ' controllers.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumPro_10_Layers, ControllerType.PlatinumPro_5_Layers
                                                .Item(intLoop1, 1, -1) = FromNumToTime(MListStructAlarmSetting(intLoop).Value)
                                        End Select
                                    Case Else
                                        .Item(intLoop1, 1, -1) = FromNumToTime(MListStructAlarmSetting(intLoop).Value)
                                End Select
                            Case TitleEnums.TEMP
                                .Item(intLoop1, 1, -1) = TempToView(MListStructAlarmSetting(intLoop).Value, True)
                            Case TitleEnums.DIFF
                                .Item(intLoop1, 1, -1) = DiffToView(MListStructAlarmSetting(intLoop).Value)
                        End Select

                        'Assign the current row to the parameter and move to the next row
                        If blnHeader = False Then
                            ' The row is stored on the entry so later code can map a grid row back
                            ' to its setting.
                            _mObjAlarmSettingParameters.row = intLoop1
                            intLoop1 += 1
                        End If

                        'Writing back the structure
                        Me.MListStructAlarmSetting(intLoop) = _mObjAlarmSettingParameters

                        'Nullify the flag for addind a row to the datatable
                        blnHeader = False
                    End If
                Next
            End With
            ' Runs only after every row has been written, so the help array sees the complete
            ' table.
            Call UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The exception is swallowed, so a failure part-way leaves the rows written so far in
            ' the table.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub

#End Region

End Class
