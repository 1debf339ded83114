' Fills column 1 of the Ver10 alarm-setting grid from MListStructAlarmSetting, converting each
' displayed value to its view form according to its title and type. Only parameters that occupy a
' grid row get numbered. Header entries record their position in _headerRowsList without taking a
' row, and a fixed set of types takes no row on Platinum_Pro_V6 and Platinum_Pro_V11 controllers.
' Each numbered parameter gets its row written back into the list, the row total is kept in
' m_intTableTotalRows, and UpdateHelpArray runs after the grid is filled.
Imports DalnoMex
Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable
#Region "params to read"

#Region "read from from controller"


#End Region


#End Region


#Region "holidays events"


#End Region

#Region "AlarmSetting functions"


    ''' <summary>
    ''' Walks the list in order and writes only items with IsDisplay = 1, using count as the next
    ''' free grid row. For example, take the list [header, A, B of type T2HighAlarm1Enable, C] on a
    ''' V6 controller, with count starting at 0. The header records 0 without advancing. A goes to
    ''' row 0 and count becomes 1. B is written to row 1 but then skipped, so count stays 1. C also
    ''' lands on row 1, and count ends at 2.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer10(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Short
        ' Index of the grid row the next displayed parameter will fill.
        Dim count As Integer = 0
        ' Set by a header entry so that the same pass neither numbers it nor advances count; it is
        ' cleared again before the next item.
        Dim flagHeader As Boolean = False
        Try
            With dg_table
                'fill headers
                For i = 0 To MListStructAlarmSetting.Count - 1
                    ' Working copy of the current item; its row field is set below and then stored
                    ' back at index i.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(i)
                    ' Items not marked for display are skipped entirely: they get no cell, no row
                    ' and no write-back.
                    If MListStructAlarmSetting(i).IsDisplay = 1 Then
                        'check what is the parameter type
                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer10.WindScrubberPressDiff,
                                         EnumAlarmSettingTableVer10.AirfilterPressDiff
                                        ' The two pressure-difference types are shown through
                                        ' WeightToView rather than as plain whole numbers.
                                        .Item(count, 1) = WeightToView(MListStructAlarmSetting(i).Value, True)

                                    Case EnumAlarmSettingTableVer10.IncubationAlarmFlag
                                        ' "{0:0}" shows the value rounded to a whole number.
                                        .Item(count, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)

                                    Case EnumAlarmSettingTableVer10.T3LowAlarm2Enable,
                                         EnumAlarmSettingTableVer10.T3HighAlarm1Enable,
                                         EnumAlarmSettingTableVer10.T3LowAlarm1Enable,
                                         EnumAlarmSettingTableVer10.T4HighAlarm1Enable,
                                         EnumAlarmSettingTableVer10.T4LowAlarm2Enable
                                        ' On V6 and V11 these types leave their cell unwritten
                                        ' here and are also dropped from row numbering by the type
                                        ' check below.
                                        If m_enumPlatinumType <> ControllerType.Platinum_Pro_V6 AndAlso m_enumPlatinumType <> ControllerType.Platinum_Pro_V11 Then
                                            .Item(count, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                        End If

                                    Case EnumAlarmSettingTableVer10.EndMinimalVentilationDay,
                                         EnumAlarmSettingTableVer10.StartMinimalVentilationDay,
                                         EnumAlarmSettingTableVer10.EndGreenFeedDay,
                                         EnumAlarmSettingTableVer10.StartGreenFeedDay,
                                         EnumAlarmSettingTableVer10.StartHeatDay
                                        If m_enumPlatinumType <> ControllerType.Platinum_Pro_V6 AndAlso m_enumPlatinumType <> ControllerType.Platinum_Pro_V11 Then
                                            ' Shown with one decimal place, so a value of 12
                                            ' displays as "12.0".
                                            .Item(count, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(i).Value)
                                        End If

                                    Case EnumAlarmSettingTableVer10.NominalMv,
                                         EnumAlarmSettingTableVer10.NominalTv
                                        .Item(count, 1) = PsiToView(MListStructAlarmSetting(i).Value)

                                    Case Else
                                        .Item(count, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)

                                End Select

                            Case DEVICE_TITLE.HEADER
                                ' Records the current count, which is the row the next displayed
                                ' parameter will take, because a header does not advance count
                                ' itself.
                                _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), count)
                                flagHeader = True

                            Case DEVICE_TITLE.COMBO

                                ' Combo entries store the raw Value. A COMBO type not listed here
                                ' leaves its cell unwritten but still takes a row.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer10.ThermoCurve
                                        .Item(count, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer10.GasType,
                                         EnumAlarmSettingTableVer10.IncorrectLidOpenPressure
                                        .Item(count, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer10.DI6role,
                                       EnumAlarmSettingTableVer10.CommunicationPortUsage,
                                       EnumAlarmSettingTableVer10.DI7role
                                        If m_enumPlatinumType <> ControllerType.Platinum_Pro_V6 AndAlso m_enumPlatinumType <> ControllerType.Platinum_Pro_V11 Then
                                            .Item(count, 1) = _mObjAlarmSettingParameters.Value
                                        End If

                                    Case EnumAlarmSettingTableVer10.BatteryExistenceLighter,
                                         EnumAlarmSettingTableVer10.BatteryExistenceHeater
                                        .Item(count, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer10.AlarmRelay3State
                                        .Item(count, 1) = _mObjAlarmSettingParameters.Value

                                End Select

                            Case DEVICE_TITLE.TIME
                                ' Time parameters are converted from their stored number by
                                ' Utilities.FromNumToTime.
                                .Item(count, 1) = Utilities.FromNumToTime(MListStructAlarmSetting(i).Value)

                            Case DEVICE_TITLE.TEMP
                                .Item(count, 1) = TempToView(MListStructAlarmSetting(i).Value, True)

                            Case DEVICE_TITLE.DIFF
                                .Item(count, 1) = DiffToView(MListStructAlarmSetting(i).Value)
                            ' Any other title writes nothing, but the item still takes a row
                            ' unless it is a header or is skipped below.
                            Case Else
                        End Select
                        ' Decides whether the item takes a grid row. For the listed types, Exit
                        ' Select lets numbering continue on controllers other than V6 and V11,
                        ' while on V6 and V11 Continue For skips the item.
                        Select Case MListStructAlarmSetting(i).Type
                            Case EnumAlarmSettingTableVer10.T2HighAlarm1Enable,
                                 EnumAlarmSettingTableVer10.T2LowAlarm1Enable,
                                 EnumAlarmSettingTableVer10.T2HighAlarm2Enable,
                                 EnumAlarmSettingTableVer10.T2LowAlarm2Enable,
                                 EnumAlarmSettingTableVer10.T3HighAlarm2Enable,
                                 EnumAlarmSettingTableVer10.DI6role,
                                 EnumAlarmSettingTableVer10.T3LowAlarm2Enable,
                                 EnumAlarmSettingTableVer10.EndMinimalVentilationDay,
                                 EnumAlarmSettingTableVer10.T3HighAlarm1Enable,
                                 EnumAlarmSettingTableVer10.StartMinimalVentilationDay,
                                 EnumAlarmSettingTableVer10.EndGreenFeedDay,
                                 EnumAlarmSettingTableVer10.T3LowAlarm1Enable,
                                 EnumAlarmSettingTableVer10.T4HighAlarm1Enable,
                                 EnumAlarmSettingTableVer10.StartGreenFeedDay,
                                 EnumAlarmSettingTableVer10.T4LowAlarm1Enable,
                                 EnumAlarmSettingTableVer10.T4HighAlarm2Enable,
                                 EnumAlarmSettingTableVer10.CommunicationPortUsage,
                                 EnumAlarmSettingTableVer10.StartHeatDay,
                                 EnumAlarmSettingTableVer10.T4LowAlarm2Enable,
                                 EnumAlarmSettingTableVer10.AlarmRelay3State,
                                 EnumAlarmSettingTableVer10.DI7role
                                If m_enumPlatinumType <> ControllerType.Platinum_Pro_V6 AndAlso m_enumPlatinumType <> ControllerType.Platinum_Pro_V11 Then
                                    Exit Select
                                End If

                                ' Skipping leaves count unchanged, so a value the first Select
                                ' already wrote at this row is overwritten by the next displayed
                                ' item. The skipped item also keeps its previous row value in the
                                ' list.
                                Continue For

                            Case Else

                        End Select

                        ' Headers consume no row; only other items get row = count before count
                        ' advances.
                        If Not flagHeader Then
                            _mObjAlarmSettingParameters.row = count
                            count += 1
                        Else
                            flagHeader = False
                        End If

                        ' Updated on every displayed item, so after the loop it equals the final
                        ' count.
                        m_intTableTotalRows = count
                        ' Stores the item, with its assigned row, back into the list at the same
                        ' index.
                        MListStructAlarmSetting.Item(i) = _mObjAlarmSettingParameters

                    End If
                Next

            End With

            ' Reached only if the whole loop completes; an exception skips it.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Logs the exception text and then the index i of the parameter being processed, so
            ' the failing entry can be found; the grid may be left partly filled.
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, ex.ToString)
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, "parameter number " & i)


        End Try
    End Sub

#End Region


End Class
