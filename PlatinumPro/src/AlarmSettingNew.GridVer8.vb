' Fills column 1 of an alarm-setting grid table from the list MListStructAlarmSetting and gives
' each displayed setting its grid row. ConvertDataFromStructureToDataTableVer8 walks the list in
' order and formats each displayed value by its Title kind and its Type. It records header
' positions in _headerRowsList and writes the assigned row back into each list entry through the
' shared field _mObjAlarmSettingParameters. When m_enumPlatinumType is ASTRA_W_SC2 or
' VERSUS_W_SC2, entries of certain types get no row. Afterwards m_intTableTotalRows holds the row
' count and UpdateHelpArray receives the filled table.
Imports System.Data.SqlClient
Imports DalnoMex
Imports System.ComponentModel

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable
#Region "Server"

#Region "Fields"


#End Region ' Fields

#End Region ' Server

#Region "client & server "


#Region "ver 8 new version"

    ''' <summary>
    ''' Rows are numbered from 0, the default of intRowIndex, and only visible non-header entries
    ''' take a row. For example, the list [header, A, hidden C, B] records header position 0, puts A
    ''' in row 0 and B in row 1, and leaves a total of 2.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer8(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim intDeviceIndex As Short
        Dim intRowIndex As Integer
        ' Set by a HEADER entry so that the next row-assignment step does not use up a row for it,
        ' then cleared there.
        Dim isHeaderAdded As Boolean
        Try
            With dg_table
                For intDeviceIndex = 0 To MListStructAlarmSetting.Count - 1
                    ' The entry is copied into the shared field first, because the row assignment
                    ' further down is made on this field and then stored back into the list.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(intDeviceIndex)
                    ' Entries whose IsDisplay is not 1 are left untouched: they get no row, and
                    ' their stored row is not rewritten.
                    If MListStructAlarmSetting(intDeviceIndex).IsDisplay = 1 Then
                        Dim strMode As Object = _mObjAlarmSettingParameters.Title
                        Select Case strMode
                            Case DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(intDeviceIndex).Type
                                    Case EnumAlarmSettingTableVer8.MAX_WEIGHT_YEAR, EnumAlarmSettingTableVer8.MAX_WEIGHT_MONTH
                                        ' Weight limits are converted for display by WeightToView,
                                        ' while the other TYPE values are formatted as plain
                                        ' numbers.
                                        .Item(intRowIndex, 1) = WeightToView(MListStructAlarmSetting(intDeviceIndex).Value, True)
                                    Case EnumAlarmSettingTableVer8.INIT_SETTING_YEAR
                                        ' With "{0:0}" a value of 12.6 is shown as "13", with no
                                        ' decimals.
                                        .Item(intRowIndex, 1) = String.Format("{0:0}", MListStructAlarmSetting(intDeviceIndex).Value)
                                    Case EnumAlarmSettingTableVer8.ADJUSTED_DENSITY, EnumAlarmSettingTableVer8.AVG_DENSITY, _
                                        EnumAlarmSettingTableVer8.TYPE_A_COR, EnumAlarmSettingTableVer8.TYPE_B_COR, _
                                        EnumAlarmSettingTableVer8.TYPE_UL_FACTOR
                                        ' On the two SC2 controller types these cells are not
                                        ' written, and the type check below also skips giving
                                        ' these entries a row.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.ASTRA_W_SC2, ControllerType.VERSUS_W_SC2
                                            Case Else
                                                .Item(intRowIndex, 1) = String.Format("{0:0}", MListStructAlarmSetting(intDeviceIndex).Value)
                                        End Select
                                    Case EnumAlarmSettingTableVer8.PERCENT_DENSITY_LOW_DEV, EnumAlarmSettingTableVer8.PERCENT_DENSITY_HIGH_DEV, _
                                          EnumAlarmSettingTableVer8.HYSTERESIS, EnumAlarmSettingTableVer8.LOW_TEMPERATURE, _
                                          EnumAlarmSettingTableVer8.HIGH_TEMPERATURE, EnumAlarmSettingTableVer8.FULL_SCALE
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.ASTRA_W_SC2, ControllerType.VERSUS_W_SC2
                                            Case Else
                                                ' With "{0:0.0}" a value of 12.63 is shown as
                                                ' "12.6", with one decimal.
                                                .Item(intRowIndex, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(intDeviceIndex).Value)
                                        End Select
                                    Case EnumAlarmSettingTableVer8.MAX_PRESSURE, EnumAlarmSettingTableVer8.TANK_MAX
                                        .Item(intRowIndex, 1) = PsiToView(MListStructAlarmSetting(intDeviceIndex).Value)
                                    Case Else
                                        .Item(intRowIndex, 1) = String.Format("{0:0}", MListStructAlarmSetting(intDeviceIndex).Value)
                                End Select
                            Case DEVICE_TITLE.HEADER
                                ' The header's position is the row index the next displayed entry
                                ' will take, so the header does not add a row of its own.
                                _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), intRowIndex)
                                isHeaderAdded = True
                            Case DEVICE_TITLE.COMBO
                                ' For combo settings the stored Value is copied into the cell as
                                ' it is, except that feedback and pressure-sensor values are left
                                ' out on the SC2 controller types.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer8.SECOND_LOAD_POSE
                                        .Item(intRowIndex, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8.PH_SENSOR, _
                                    EnumAlarmSettingTableVer8.O2_SENSOR
                                        .Item(intRowIndex, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8.IS_FEED_BACK, _
                                    EnumAlarmSettingTableVer8.IS_PRESSURE_SENSOR
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.ASTRA_W_SC2, ControllerType.VERSUS_W_SC2
                                            Case Else
                                                .Item(intRowIndex, 1) = _mObjAlarmSettingParameters.Value
                                        End Select
                                    Case EnumAlarmSettingTableVer8.CLN_FAULT_RCRC_ONLY
                                        .Item(intRowIndex, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer8.TANK_TEMPERATURE_ON_OFF
                                        .Item(intRowIndex, 1) = _mObjAlarmSettingParameters.Value
                                End Select
                            Case DEVICE_TITLE.TIME
                                ' Time, temperature and difference values each go through their
                                ' own conversion before display.
                                .Item(intRowIndex, 1) = Utilities.FromNumToTime(MListStructAlarmSetting(intDeviceIndex).Value)
                            Case DEVICE_TITLE.TEMP
                                .Item(intRowIndex, 1) = TempToView(MListStructAlarmSetting(intDeviceIndex).Value, False)
                            Case DEVICE_TITLE.DIFF
                                .Item(intRowIndex, 1) = DiffToView(MListStructAlarmSetting(intDeviceIndex).Value)
                        End Select

                        ' On ASTRA_W_SC2 and VERSUS_W_SC2 the listed types get no row and are not
                        ' written back, so intRowIndex stays where it was and the next displayed
                        ' entry takes the same row.
                        Select Case MListStructAlarmSetting(intDeviceIndex).Type
                            Case EnumAlarmSettingTableVer8.AIR_VALV_OPEN_E_ALR, EnumAlarmSettingTableVer8.AIR_VALV_OPEN_AFT_PROD, _
                                EnumAlarmSettingTableVer8.AIR_VALV_OPEN_BEF_PROD, EnumAlarmSettingTableVer8.MAX_CIP_RETURN_ALR, _
                                EnumAlarmSettingTableVer8.SAFETY_SENSOR_A, EnumAlarmSettingTableVer8.IS_FEED_BACK, _
                                EnumAlarmSettingTableVer8.ADJUSTED_DENSITY, EnumAlarmSettingTableVer8.PERCENT_DENSITY_LOW_DEV, _
                                EnumAlarmSettingTableVer8.AVG_DENSITY, EnumAlarmSettingTableVer8.PERCENT_DENSITY_HIGH_DEV, _
                                EnumAlarmSettingTableVer8.HYSTERESIS, EnumAlarmSettingTableVer8.TYPE_A_COR, _
                                EnumAlarmSettingTableVer8.TYPE_B_COR, EnumAlarmSettingTableVer8.LOW_TEMPERATURE, _
                                EnumAlarmSettingTableVer8.SAFETY_SENSOR_B, EnumAlarmSettingTableVer8.SAFETY_SENSOR_C, _
                                EnumAlarmSettingTableVer8.IS_PRESSURE_SENSOR, EnumAlarmSettingTableVer8.HIGH_TEMPERATURE, _
                                EnumAlarmSettingTableVer8.TYPE_UL_FACTOR, EnumAlarmSettingTableVer8.FULL_SCALE
                                Select Case m_enumPlatinumType
                                    Case ControllerType.ASTRA_W_SC2, ControllerType.VERSUS_W_SC2
                                        ' This jumps past the row assignment and the write-back
                                        ' below, and past the reset of isHeaderAdded.
                                        Continue For
                                End Select
                        End Select

                        ' A header entry keeps its old row and does not move the index forward. It
                        ' only clears the flag for the next entry.
                        If isHeaderAdded = False Then
                            _mObjAlarmSettingParameters.row = intRowIndex
                            intRowIndex += 1
                        Else
                            isHeaderAdded = False
                        End If
                        ' This is updated on every displayed entry, so after the loop it equals
                        ' the number of rows given out.
                        m_intTableTotalRows = intRowIndex
                        ' The field holds the new row and is stored back so that the list keeps
                        ' the row assigned to each entry.
                        MListStructAlarmSetting(intDeviceIndex) = _mObjAlarmSettingParameters
                    End If
                Next
            End With


            ' This runs only if the whole walk finishes without an exception.
            UpdateHelpArray(dg_table)
        Catch ex As Exception

            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False)
            ' The second log entry records intDeviceIndex, the list position reached when the
            ' exception was thrown.
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, "parameter number " & intDeviceIndex, 0, False)

        End Try
    End Sub


#End Region

#End Region


End Class
