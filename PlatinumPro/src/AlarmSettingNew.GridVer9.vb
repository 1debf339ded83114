' Fills column 1 of an alarm-setting grid from the parameter list MListStructAlarmSetting,
' formatting each displayed value by its title and type, and gives every shown parameter a grid
' row number. One running row counter is shared by the value writes and the row assignment. Header
' entries record that counter into _headerRowsList without advancing it, and a fixed set of types
' is hidden on NA0106 and NA0216 controllers. Each shown parameter is written back into the list,
' m_intTableTotalRows follows the running count, and UpdateHelpArray runs once every row is
' placed; any exception is logged together with the list index reached.
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable


#Region "Convert Data"

    ''' <summary>
    ''' Walks the list once in order, so grid row order follows list order. Rows that are hidden or
    ''' not displayed take no grid row, which keeps the filled rows contiguous.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer9(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim i As Int16

        ' Next grid row to fill. It advances only for shown, non-header items, so on a hidden type
        ' the following shown item reuses the same row.
        Dim iterator As Integer = 0 'row iterator
        ' Set by a header so that the next shown item does not advance the counter, and cleared by
        ' that item.
        Dim isOneIteratorControlerReturnForFewRows As Boolean = False


        Try

            With dg_table

                For i = 0 To MListStructAlarmSetting.Count - 1
                    ' Working copy of the current item. Its row field reaches the list only
                    ' through the write-back at the end of this loop body.
                    _mObjAlarmSettingParameters = MListStructAlarmSetting.Item(i)

                    ' Items whose IsDisplay is anything other than 1 are skipped completely: no
                    ' cell write, no row number and no write-back.
                    If MListStructAlarmSetting.Item(i).IsDisplay = 1 Then

                        ' Both branches of the type Select below assign this on every pass, so no
                        ' value is carried over from an earlier item.
                        Dim isRowShown As Boolean

                        Select Case _mObjAlarmSettingParameters.Title

                            Case DEVICE_TITLE.TYPE

                                Dim lType = MListStructAlarmSetting.Item(i).Type

                                If lType = EnumAlarmSettingTableVer9.WEIGHT_SEGMENT _
                                    OrElse lType = EnumAlarmSettingTableVer9.WEIGHT_FRAK_CULTURE_L Then
                                    ' Weight types go through WeightToView instead of plain
                                    ' numeric formatting.
                                    .Item(iterator, 1, -1) = WeightToView(MListStructAlarmSetting.Item(i).Value, True)
                                ElseIf lType = EnumAlarmSettingTableVer9.TIMER_ALARM Then
                                    ' "{0:0}" rounds to a whole number with no decimal point, e.g.
                                    ' a value of 12.6 shows as 13.
                                    .Item(iterator, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting.Item(i).Value)
                                ElseIf lType = EnumAlarmSettingTableVer9.ID_ALARM_CAN_SYSTEM_NUM _
                                OrElse lType = EnumAlarmSettingTableVer9.CURRENT_HOPER_NUM_ON _
                                OrElse lType = EnumAlarmSettingTableVer9.CURRENT_HOPER_NUM_OFF _
                                OrElse lType = EnumAlarmSettingTableVer9.VOLTAGE_MOTOR_ALARM _
                                OrElse lType = EnumAlarmSettingTableVer9.SALIENT_PRESSURE_VIOLATION Then

                                    ' On NA0106 and NA0216 these types get no cell write. The same
                                    ' types are in the hidden list below, so they also get no row.
                                    Select Case m_enumPlatinumType
                                        Case ControllerType.NA0106, ControllerType.NA0216
                                            Exit Select
                                        Case Else
                                            .Item(iterator, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting.Item(i).Value)
                                    End Select

                                ElseIf lType = EnumAlarmSettingTableVer9.DELAY_MOTOR_ALARM_ACTIVE_W _
                                    OrElse lType = EnumAlarmSettingTableVer9.TEMPERATURE_MOTOR_ALARM _
                                    OrElse lType = EnumAlarmSettingTableVer9.DELAY_FAULT_CONVERTER_POWER_SUPPLY_ON_GAS _
                                    OrElse lType = EnumAlarmSettingTableVer9.CURRENT_MOTOR_VFD_ALARM _
                                    OrElse lType = EnumAlarmSettingTableVer9.MOTOR_FAULT Then

                                    Select Case m_enumPlatinumType
                                        Case ControllerType.NA0106, ControllerType.NA0216
                                            Exit Select
                                        Case Else
                                            ' "{0:0.0}" keeps one decimal place, e.g. 12.64 shows
                                            ' as 12.6.
                                            .Item(iterator, 1, -1) = String.Format("{0:0.0}", MListStructAlarmSetting.Item(i).Value)
                                    End Select

                                ElseIf lType = EnumAlarmSettingTableVer9.PRESS_LIMITER_HI_HI _
                                    OrElse lType = EnumAlarmSettingTableVer9.PRESS_LIMITER_LO_LO Then
                                    ' The high and low pressure limits are converted by PsiToView.
                                    .Item(iterator, 1, -1) = PsiToView(MListStructAlarmSetting.Item(i).Value)

                                Else
                                    ' Any other TYPE-titled item falls back to whole-number
                                    ' formatting.
                                    .Item(iterator, 1, -1) = String.Format("{0:0}", MListStructAlarmSetting.Item(i).Value)
                                End If

                            Case DEVICE_TITLE.HEADER
                                ' this is an header , calculate the rows and keep hold of their numbers
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), iterator)
                                ' The header consumes no row of its own. The counter stays where
                                ' it is, so the index recorded above is the row that the next
                                ' shown item fills.
                                isOneIteratorControlerReturnForFewRows = True
                            Case DEVICE_TITLE.COMBO
                                ' Combo values are copied unformatted. A COMBO item whose type is
                                ' not listed here leaves its cell untouched but still gets a row.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer9.TIME_DAY_GENERAL_ALARM_CLOCK_VAR
                                        .Item(iterator, 1, -1) = _mObjAlarmSettingParameters.Value

                                    Case _
                                        EnumAlarmSettingTableVer9.TIME_DAY_FAN_FAULT _
                                        , EnumAlarmSettingTableVer9.CULK_DELIVERY_CONTROL
                                        .Item(iterator, 1, -1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer9.CATCH_FOR_FAULT _
                                        , EnumAlarmSettingTableVer9.AUX_MACHINES_FAULT
                                        ' These two combo types also get no value on NA0106 and
                                        ' NA0216, matching their entry in the hidden list below.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.NA0106, ControllerType.NA0216
                                                Exit Select
                                            Case Else
                                                .Item(iterator, 1, -1) = _mObjAlarmSettingParameters.Value
                                        End Select

                                    Case EnumAlarmSettingTableVer9.IS_ROUTE _
                                        , EnumAlarmSettingTableVer9.T_HOT_GAS_SENSOR_FAULT
                                        .Item(iterator, 1, -1) = _mObjAlarmSettingParameters.Value


                                    Case EnumAlarmSettingTableVer9.AUTO_DILUTION_THREEWAY_VALVE_OPERATE
                                        .Item(iterator, 1, -1) = _mObjAlarmSettingParameters.Value
                                End Select

                            Case DEVICE_TITLE.TIME
                                ' The stored number is turned into time text by FromNumToTime.
                                .Item(iterator, 1, -1) = FromNumToTime(MListStructAlarmSetting.Item(i).Value)

                            Case DEVICE_TITLE.TEMP
                                .Item(iterator, 1, -1) = TempToView(MListStructAlarmSetting.Item(i).Value, True)

                            Case DEVICE_TITLE.DIFF
                                .Item(iterator, 1, -1) = DiffToView(MListStructAlarmSetting.Item(i).Value)
                        End Select


                        ' Types in this list are hidden on NA0106 and NA0216. Some of them, such
                        ' as TIME_DAY_CIP, can still have had a value written to the current row
                        ' above, and the next shown item then overwrites that cell.
                        Select Case MListStructAlarmSetting.Item(i).Type
                            Case EnumAlarmSettingTableVer9.TIME_DAY_CIP _
                                , EnumAlarmSettingTableVer9.TIME_DAY_CIP_SCR _
                                , EnumAlarmSettingTableVer9.TIME_DAY_G_DUP_DRAIN _
                                , EnumAlarmSettingTableVer9.TIMER_SETTING_RINSE_BACK_FLUSHING _
                                , EnumAlarmSettingTableVer9.TIME_DAY_BOILER_HOPER_LOSS_WORK _
                                , EnumAlarmSettingTableVer9.CATCH_FOR_FAULT _
                                , EnumAlarmSettingTableVer9.ID_ALARM_CAN_SYSTEM_NUM _
                                , EnumAlarmSettingTableVer9.DELAY_MOTOR_ALARM_ACTIVE_W _
                                , EnumAlarmSettingTableVer9.CURRENT_HOPER_NUM_ON _
                                , EnumAlarmSettingTableVer9.TEMPERATURE_MOTOR_ALARM _
                                , EnumAlarmSettingTableVer9.DELAY_FAULT_CONVERTER_POWER_SUPPLY_ON_GAS _
                                , EnumAlarmSettingTableVer9.CURRENT_HOPER_NUM_OFF _
                                , EnumAlarmSettingTableVer9.VOLTAGE_MOTOR_ALARM _
                                , EnumAlarmSettingTableVer9.CURRENT_MOTOR_VFD_ALARM _
                                , EnumAlarmSettingTableVer9.START_MIXING_PUMP _
                                , EnumAlarmSettingTableVer9.AIR_BLOW_ON_TIME_DAY_CHANGE _
                                , EnumAlarmSettingTableVer9.AUX_MACHINES_FAULT _
                                , EnumAlarmSettingTableVer9.MOTOR_FAULT _
                                , EnumAlarmSettingTableVer9.SALIENT_PRESSURE_VIOLATION _
                                , EnumAlarmSettingTableVer9.AUTO_DILUTION_THREEWAY_VALVE_OPERATE
                                Select Case m_enumPlatinumType
                                    Case ControllerType.NA0106, ControllerType.NA0216
                                        isRowShown = False
                                    Case Else
                                        isRowShown = True
                                End Select
                            ' Every other type is shown, whatever the controller.
                            Case Else
                                isRowShown = True
                        End Select

                        If isRowShown Then
                            ' If a header is itself hidden, the flag stays set. The next shown
                            ' item then skips advancing, keeps its previous row value and clears
                            ' the flag.
                            If Not isOneIteratorControlerReturnForFewRows Then
                                _mObjAlarmSettingParameters.row = iterator
                                iterator += 1
                            Else
                                isOneIteratorControlerReturnForFewRows = False
                            End If
                            ' This is updated only for shown items, so it ends as the count of
                            ' grid rows used.
                            m_intTableTotalRows = iterator
                            ' The write-back happens only for shown items, so hidden items keep
                            ' whatever row value they held before this call.
                            MListStructAlarmSetting.Item(i) = _mObjAlarmSettingParameters
                        End If
                    End If
                Next
            End With
            ' Runs once, after every row number and header index has been assigned.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
            ' Logs i as the list index being processed when the exception was thrown, so the
            ' failing parameter can be found. Rows before it have already been filled and written
            ' back.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, "parameter number " & i, 0, False, "", Nothing, 0, Nothing)
        End Try


    End Sub

#End Region

End Class
