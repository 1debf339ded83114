' Fills the second column of a grid table from the in-memory alarm-setting list using the version
' 12 layout, formatting each shown value by its title kind and type. The list is walked in order.
' Each entry is copied into the shared working field _mObjAlarmSettingParameters, formatted, given
' a grid row and written back. Header entries add a row index to _headerRowsList instead of a
' value, and some entries are left out on the _2100V2 and _2200V2 controller types. After the
' walk, the row count sits in m_intTableTotalRows and UpdateHelpArray runs on the same table.
Imports System.ComponentModel
Imports DalnoMex
Imports DalnoMex.VelvonoTable
Imports DevicesGroupsManager

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Only column 1 of dg_table is written. row advances only for shown, non-header entries, so
    ''' list entries that are not shown leave no gaps in the grid.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer12(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Declared outside the Try so the Catch can log the index reached. A list longer than
        ' Int16 allows makes the loop raise an overflow, which the Catch logs.
        Dim i As Int16
        Try
            Dim row As Integer = 0
            ' Set only by a header entry, so that the same iteration does not advance row. It is
            ' cleared once used.
            Dim boolShouldDecreaseRowNum As Boolean = False

            With dg_table
                For i = 0 To Me.MListStructAlarmSetting.Count - 1
                    ' The working copy is shared with the rest of the class. Its row field is set
                    ' below and then copied back into the list.
                    Me._mObjAlarmSettingParameters = Me.MListStructAlarmSetting(i)

                    ' Entries whose IsDisplay is not 1 are skipped entirely: no cell is written,
                    ' no row is used and nothing is written back.
                    If Me.MListStructAlarmSetting(i).IsDisplay = 1 Then
                        Dim isShouldDisplay As Boolean

                        Select Case Me._mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Select Case (Me.MListStructAlarmSetting(i).Type)

                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_SPRAY_ALARM_LOW_PRESSURE, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_SPRAY_ALARM_LOW_PRESSURE_ALERT
                                        ' The two pressure-alarm types go through WeightToView
                                        ' with its flag set to True. The delay time just below is
                                        ' shown with no decimal places.
                                        .Item(row, 1) = Me.WeightToView(MListStructAlarmSetting(i).Value, True)
                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_SPRAY_ALARM_DELAY_TIME
                                        .Item(row, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_ALARM_TEMP_LOW, DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_ALARM_TEMP_HIGH, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_ALARM_DELAY_TIME, DalnoMex.EnumAlarmSettingTableVer12.AS_MULTY_PURPOSE_DELAY_ALARM_DY_TIME, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_PROTECTION_DELAY
                                        ' On _2100V2 and _2200V2 nothing is written for these
                                        ' types, so the cell at row keeps whatever it already
                                        ' holds.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType._2100V2, ControllerType._2200V2
                                            Case Else
                                                .Item(row, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                        End Select

                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_MIN_VALUE_OF_TEMP_FOR_HOTTING, DalnoMex.EnumAlarmSettingTableVer12.AS_IGU_MAX_VALUE_OF_TEMP_FOR_HOTTING, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_CO2_HIGH_LIMIT, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_CO2_ALARM_HIGH_LEVEL, _
                                        DalnoMex.EnumAlarmSettingTableVer12.AS_CO2_ALARM_HIGH_LEVEL_ALERT

                                        Select Case m_enumPlatinumType
                                            Case ControllerType._2100V2, ControllerType._2200V2
                                            Case Else
                                                .Item(row, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(i).Value)
                                        End Select

                                    Case DalnoMex.EnumAlarmSettingTableVer12.RH_HIGH_LIMIT, DalnoMex.EnumAlarmSettingTableVer12.RH_LOW_LIMIT
                                        ' The two RH limit types are shown through PsiToView
                                        ' rather than as plain numbers.
                                        .Item(row, 1) = Me.PsiToView(MListStructAlarmSetting(i).Value)
                                    Case Else
                                        ' Any other plain-value type is shown with no decimal
                                        ' places.
                                        .Item(row, 1) = String.Format("{0:0}", MListStructAlarmSetting(i).Value)
                                End Select

                            Case DEVICE_TITLE.HEADER
                                ' The header records the current row. Because a header never
                                ' advances row, this is also the row that the next shown entry
                                ' takes.
                                Me._headerRowsList.Insert(Utilities.increase(Me._mIntRowIndexForHeader), row)
                                boolShouldDecreaseRowNum = True
                            Case DEVICE_TITLE.COMBO
                                Select Case Me._mObjAlarmSettingParameters.Type
                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_MAIN_ALARM_ENABLED
                                        .Item(row, 1) = Me._mObjAlarmSettingParameters.Value
                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_STIR_WORK_ACTIVE_IN_ALARM, DalnoMex.EnumAlarmSettingTableVer12.AS_Stirers_Status_In_Alarm_IGU
                                        .Item(row, 1) = Me._mObjAlarmSettingParameters.Value
                                    Case DalnoMex.EnumAlarmSettingTableVer12.MULTY_PURPOSE_ALARM_WORK_MODE, DalnoMex.EnumAlarmSettingTableVer12.MULTY_PURPOSE_ALARM_RH_ATTACHED_DS, _
                                        DalnoMex.EnumAlarmSettingTableVer12.MULTY_PURPOSE_ALARM_IN_OUT_ENABLED, DalnoMex.EnumAlarmSettingTableVer12.MULTY_PURPOSE_ALARM_EXTRA_COMP
                                        Select Case m_enumPlatinumType
                                            Case ControllerType._2100V2, ControllerType._2200V2
                                            Case Else
                                                .Item(row, 1) = Me._mObjAlarmSettingParameters.Value
                                        End Select

                                    Case DalnoMex.EnumAlarmSettingTableVer12.CO2_ALARM_WORK_MODE, DalnoMex.EnumAlarmSettingTableVer12.CO2_ALARM_IN_OUT_ENABLED
                                        .Item(row, 1) = Me._mObjAlarmSettingParameters.Value

                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_ALARM_RESTARTING_MANUALY_RESET
                                        .Item(row, 1) = Me._mObjAlarmSettingParameters.Value
                                    Case DalnoMex.EnumAlarmSettingTableVer12.AS_CHAMBER_ID_FOR_ALARM_CO2_FAN
                                        .Item(row, 1) = Me._mObjAlarmSettingParameters.Value
                                End Select

                            Case DEVICE_TITLE.TIME
                                ' Time entries are turned into display text by FromNumToTime.
                                ' Temperature and difference entries below go through TempToView
                                ' and DiffToView.
                                .Item(row, 1) = (FromNumToTime(MListStructAlarmSetting(i).Value))

                            Case DEVICE_TITLE.TEMP
                                .Item(row, 1) = (Me.TempToView(MListStructAlarmSetting(i).Value, True))
                            Case DEVICE_TITLE.DIFF
                                .Item(row, 1) = (Me.DiffToView(MListStructAlarmSetting(i).Value))
                        End Select

                        ' Visibility is decided after the cell is written. An entry with one of
                        ' these type codes on _2100V2 or _2200V2 leaves its text in the cell at
                        ' row, but row does not advance, so the next shown entry overwrites it. If
                        ' a header has one of these codes, the flag stays set and the next shown
                        ' entry then skips advancing row instead.
                        If (Me.MListStructAlarmSetting(i).Type) = 45 OrElse (Me.MListStructAlarmSetting(i).Type) = 46 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 47 OrElse (Me.MListStructAlarmSetting(i).Type) = 26 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 37 OrElse (Me.MListStructAlarmSetting(i).Type) = 27 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 28 OrElse (Me.MListStructAlarmSetting(i).Type) = 29 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 30 OrElse (Me.MListStructAlarmSetting(i).Type) = 31 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 32 OrElse (Me.MListStructAlarmSetting(i).Type) = 33 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 34 OrElse (Me.MListStructAlarmSetting(i).Type) = 35 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 36 OrElse (Me.MListStructAlarmSetting(i).Type) = 38 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 39 OrElse (Me.MListStructAlarmSetting(i).Type) = 40 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 41 OrElse (Me.MListStructAlarmSetting(i).Type) = 43 OrElse _
                            (Me.MListStructAlarmSetting(i).Type) = 42 OrElse (Me.MListStructAlarmSetting(i).Type) = 75 Then
                            Select Case m_enumPlatinumType
                                Case ControllerType._2100V2, ControllerType._2200V2
                                    isShouldDisplay = False
                                Case Else
                                    isShouldDisplay = True
                            End Select
                        Else
                            isShouldDisplay = True
                        End If

                        If isShouldDisplay Then
                            ' For a list of header, A, B: the header stores 0 and uses no row. A
                            ' is written to row 0, gets row 0, and row becomes 1. B takes row 1,
                            ' and row ends at 2.
                            If Not boolShouldDecreaseRowNum Then
                                Me._mObjAlarmSettingParameters.row = row
                                row += 1
                            Else
                                ' Clearing the flag here means only the header itself skips a row.
                                ' The following entries count normally.
                                boolShouldDecreaseRowNum = False
                            End If

                            ' Updated on every shown entry, so after the loop it equals the number
                            ' of grid rows used (2 in the example above).
                            Me.m_intTableTotalRows = row

                            ' Only shown entries are written back, so a hidden entry keeps the row
                            ' value it had before.
                            Me.MListStructAlarmSetting(i) = Me._mObjAlarmSettingParameters
                        End If
                    End If
                Next i
            End With

            ' Runs only when the loop finished without an exception. A failure skips it and goes
            ' straight to logging.
            Call Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Two log lines are written: the exception text, then the list index i where the
            ' failure happened.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(Me.m_intControllerID), 0, ex.ToString())
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(Me.m_intControllerID), 0, "parameter number " & i)
        End Try
    End Sub

End Class
