' Fills the alarm-settings grid for the version 10 layers table from the in-memory list of
' settings entries, turning each displayed entry's stored value into its cell text. Entries are
' visited in list order, and each non-header entry takes the next grid row in column 1 and gets
' that row index stored back on it. Header entries instead add the current row position to the
' header rows list and take no row. The method reads shared class state (the settings list, the
' current-parameter field, the header list and its counter, and the controller type), so these
' must be filled before it is called.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.SqlClient
Imports System.Net.WebRequestMethods
Imports DalnoMex
Imports File = System.IO.File
Imports DalnoMex.GenericFunctions
Imports DalnoMex.DataGridFunctions
Imports DalnoMex.Utilities


Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable
#Region "Variables"
 
#End Region

    ''' <summary>
    ''' Works on the grid passed in, so rows are written into the caller's table; SelectedLanguage
    ''' is not read here.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer10Layers(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Index of the next grid row to fill; it advances only for displayed non-header entries.
        Dim intRow As Integer = 0
        Dim isHeader As Boolean = False

        Try

            With dg_table
                ' List order decides row order, so reordering the list reorders the grid.
                For Index As Int16 = 0 To MListStructAlarmSetting.Count - 1
                    _mObjAlarmSettingParameters = MListStructAlarmSetting(Index)
                    ' Entries with IsDisplay other than 1 are skipped entirely: no cell, no row,
                    ' and their row field is left as it was.
                    If MListStructAlarmSetting(Index).IsDisplay = 1 Then
                        Select Case _mObjAlarmSettingParameters.Title
                            Case DEVICE_TITLE.TYPE
                                Select Case MListStructAlarmSetting(Index).Type
                                    Case EnumAlarmSettingTableVer10_Layers.LOW_ALARM, EnumAlarmSettingTableVer10_Layers.HIGH_ALARM
                                        .Item(intRow, 1) = WeightToView(MListStructAlarmSetting(Index).Value, True)
                                    Case EnumAlarmSettingTableVer10_Layers.KG_CONE
                                        ' Whole-number text, so a numeric value of 7.6 shows as 8.
                                        .Item(intRow, 1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                                    Case EnumAlarmSettingTableVer10_Layers.TRANSFER_SPEED, EnumAlarmSettingTableVer10_Layers.HEIGHT_FROM_CELLAR, EnumAlarmSettingTableVer10_Layers.TRANSFER_SPEED_BIS, EnumAlarmSettingTableVer10_Layers.CONE_CORRECTION_FACTOR
                                        ' One decimal place, so a value of 12 shows as 12.0.
                                        .Item(intRow, 1) = String.Format("{0:0.0}", MListStructAlarmSetting(Index).Value)
                                    Case EnumAlarmSettingTableVer10_Layers.EXIT_STATION_1_HZ, EnumAlarmSettingTableVer10_Layers.EXIT_STATION_2_HZ
                                        .Item(intRow, 1) = PsiToView(MListStructAlarmSetting(Index).Value)
                                    Case EnumAlarmSettingTableVer10_Layers.A1, EnumAlarmSettingTableVer10_Layers.A2
                                        ' On any other controller type the cell is left unwritten,
                                        ' but the row still advances, leaving that row's column 1
                                        ' as it was.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum_5, ControllerType.SMT_Platinum_5
                                                .Item(intRow, 1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)
                                        End Select
                                    Case Else
                                        .Item(intRow, 1) = String.Format("{0:0}", MListStructAlarmSetting(Index).Value)

                                End Select
                            Case DEVICE_TITLE.HEADER
                                ' No cell is written for a header, and the stored position is the
                                ' row the next non-header entry will fill.
                                _headerRowsList.Insert(increase(_mIntRowIndexForHeader), intRow)

                                isHeader = True
                            Case DEVICE_TITLE.COMBO
                                ' Combo values go into the cell unconverted; combo types not
                                ' listed here leave the cell unwritten while the row still
                                ' advances.
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer10_Layers.MODE, EnumAlarmSettingTableVer10_Layers.VERIFY_TOP_HOPPER
                                        .Item(intRow, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer10_Layers.LPS_FUNC, EnumAlarmSettingTableVer10_Layers.HPS_FUNC
                                        .Item(intRow, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer10_Layers.CONE_DETECTOR, EnumAlarmSettingTableVer10_Layers.CONE_JAM, EnumAlarmSettingTableVer10_Layers.ENABLE_DISABLE_POSTPONE_CONVERT_BUCKET_ELEVATOR_TO_LOW_SPEED, EnumAlarmSettingTableVer10_Layers.SMART_CONVEYOR_BELT
                                        .Item(intRow, 1) = _mObjAlarmSettingParameters.Value
                                    Case EnumAlarmSettingTableVer10_Layers.WEIGHT_FILTER
                                        .Item(intRow, 1) = _mObjAlarmSettingParameters.Value

                                    Case EnumAlarmSettingTableVer10_Layers.FEED_BACK_MODE
                                        .Item(intRow, 1) = _mObjAlarmSettingParameters.Value


                                End Select
                            Case DEVICE_TITLE.TIME
                                Select Case _mObjAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer10_Layers.LOAD_CELL_COMMUNICATION_ALARM_DELAY, EnumAlarmSettingTableVer10_Layers.LOAD_CELL_CONNECTION_FAILURE_DELAY
                                        ' As with A1 and A2, these two delays are only written on
                                        ' Platinum_5 and SMT_Platinum_5 controllers.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum_5, ControllerType.SMT_Platinum_5
                                                .Item(intRow, 1) = FromNumToTime(MListStructAlarmSetting(Index).Value)
                                        End Select

                                    Case Else
                                        .Item(intRow, 1) = FromNumToTime(MListStructAlarmSetting(Index).Value)
                                End Select
                            Case DEVICE_TITLE.TEMP
                                .Item(intRow, 1) = TempToView(MListStructAlarmSetting(Index).Value, True)
                            Case DEVICE_TITLE.DIFF
                                .Item(intRow, 1) = DiffToView(MListStructAlarmSetting(Index).Value)
                        End Select
                        ' The flag is cleared after each header, so only the header entry itself
                        ' skips taking a row.
                        If isHeader = False Then
                            _mObjAlarmSettingParameters.row = intRow
                            intRow += 1
                        Else
                            isHeader = False
                        End If
                        ' Writes the updated working copy back so the entry keeps the row index it
                        ' was given.
                        MListStructAlarmSetting(Index) = _mObjAlarmSettingParameters
                    End If
                Next
            End With
            ' Runs only after every entry is placed, and is skipped if an exception was thrown.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The error is logged and not rethrown, so the caller gets a partly filled grid with
            ' no error raised.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub

End Class
