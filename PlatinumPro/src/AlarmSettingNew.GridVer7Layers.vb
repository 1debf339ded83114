' Fills column 1 of a grid table with display text for each alarm setting in
' MListStructAlarmSetting, choosing the format from the entry's Title and Type. Entries not marked
' for display are skipped. Header entries write no cell; their row index is stored in
' _headerRowsList instead. Each displayed entry's grid row is written back into the list, and
' UpdateHelpArray then runs on the filled table.
Option Strict Off

Imports System.Runtime.InteropServices
Imports DalnoMex

Imports ControllerConfiguration

Imports Microsoft.VisualBasic
Imports System.Net.Sockets


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    Public Sub ConvertDataFromStructureToDataTableVer7Layers(ByRef dg_table As datagridTable, _
                                                             ByVal SelectedLanguage As Lang)

        ' Next free grid row. It advances only for displayed entries that are not headers.
        Dim rowIndex As Integer = 0
        Dim headerBoolean As Boolean = False
        Try
            With dg_table

                For j As Int16 = 0 To MListStructAlarmSetting.Count - 1
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(j)

                    ' Entries with IsDisplay other than 1 get no row, and their stored row field
                    ' is left untouched.
                    If MListStructAlarmSetting(j).IsDisplay = 1 Then

                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE

                                Select Case MListStructAlarmSetting(j).Type
                                    Case EnumAlarmSettingTableVer7_Layers.Sprinkler, EnumAlarmSettingTableVer7_Layers.FMSensorOffset
                                        .Item(rowIndex, 1) = WeightToView(MListStructAlarmSetting(j).Value, True)

                                    Case EnumAlarmSettingTableVer7_Layers.DelayHeating
                                        ' "{0:0}" rounds to a whole number, so 7.6 shows as "8".
                                        .Item(rowIndex, 1) = String.Format("{0:0}", MListStructAlarmSetting(j).Value)
                                    Case EnumAlarmSettingTableVer7_Layers.ManualStep,
                                        EnumAlarmSettingTableVer7_Layers.HighPresCutIn,
                                        EnumAlarmSettingTableVer7_Layers.HighPresCutOut,
                                        EnumAlarmSettingTableVer7_Layers.LowPresCutIn,
                                        EnumAlarmSettingTableVer7_Layers.LowPresCutOut
                                        ' These types show one decimal place, so 12.34 shows as
                                        ' "12.3".
                                        .Item(rowIndex, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(j).Value)

                                    Case EnumAlarmSettingTableVer7_Layers.SHDelta,
                                        EnumAlarmSettingTableVer7_Layers.VanHexValue
                                        .Item(rowIndex, 1) = PsiToView(MListStructAlarmSetting(j).Value)
                                    Case Else
                                        .Item(rowIndex, 1) = String.Format("{0:0}", MListStructAlarmSetting(j).Value)
                                End Select

                            Case DEVICE_TITLE.HEADER

                                ' The header does not use up a row. The next displayed entry
                                ' receives this same rowIndex, so after entry A at row 0, a header
                                ' is recorded as 1 and the following entry B also takes row 1.
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), rowIndex)

                                headerBoolean = True
                            Case DEVICE_TITLE.COMBO
                                ' Every listed combo type copies the raw value unchanged. Combo
                                ' types not listed here leave their cell as it was.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer7_Layers.Yearly, EnumAlarmSettingTableVer7.DeviceOptions
                                        .Item(rowIndex, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer7_Layers.MultiDevice, EnumAlarmSettingTableVer7_Layers.ShHarfDay
                                        .Item(rowIndex, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer7_Layers.Daily, EnumAlarmSettingTableVer7_Layers.LocalBackLightDay, EnumAlarmSettingTableVer7_Layers.RegulationValveSetStep
                                        .Item(rowIndex, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer7_Layers.HighPresEnabling
                                        .Item(rowIndex, 1) = _mObjAlarmSettingParameters.Value
                                End Select
                            Case DEVICE_TITLE.TIME
                                .Item(rowIndex, 1) = FromNumToTime(MListStructAlarmSetting(j).Value)
                            Case DEVICE_TITLE.TEMP
                                .Item(rowIndex, 1) = TempToView(MListStructAlarmSetting(j).Value, False)
                            Case DEVICE_TITLE.DIFF
                                .Item(rowIndex, 1) = DiffToView(MListStructAlarmSetting(j).Value)
                        End Select

                        ' The flag lets only the header skip the row assignment. It is cleared
                        ' right away, so the next entry advances normally.
                        If (Not headerBoolean) Then
                            _mObjAlarmSettingParameters.row = rowIndex
                            rowIndex += 1
                        Else
                            headerBoolean = False
                        End If
                        ' Writes the updated row back into the list, so the entry's grid row can
                        ' be found later.
                        MListStructAlarmSetting(j) = _mObjAlarmSettingParameters
                    End If
                Next
            End With

            ' Runs only after every row has been assigned, so it sees the final layout.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
                ' The error is logged and not rethrown. The caller may be left with a partly
                ' filled table, with row fields set only for the entries handled before the
                ' failure.
                WriteErrorToFile("NewAlaramSetting", _
                         "ConvertDataFromStructureToDataTable", _
                                                Me.m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)
        End Try
    End Sub
End Class
