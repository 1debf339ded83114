' Reads the alarm-setting table from a controller as fixed-size records, shows the records marked
' for display in a two-column grid, and writes every record back in the order it was read.
' InitializeTable picks the record structure from the memory version and controller type and sets
' the record size. The TableSize setter divides the reported byte size by that record size to get
' the record count, so the count is only worked out once InitializeTable has run.
' CopyDataForReceive decodes that many records into the list, and CopyDataForTransmit encodes the
' whole list. The grid routines fill the value column and store each shown entry's grid row.
Imports DalnoMex
Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Holds every received entry, shown or not, in the controller's order. Receive appends
    ''' without clearing, so a second receive on the same instance adds to the list.
    ''' </summary>
    Protected MListStructAlarmSetting As List(Of Object) = New List(Of Object)() ' List of Alarm Settings

    ''' <summary>
    ''' The entry currently being read, written or placed. Receive, transmit and grid filling all
    ''' reuse this one slot, and its concrete type comes from InitAlarmSettingParameters.
    ''' </summary>
    Private _mObjAlarmSettingParameters As Object

    ''' <summary>
    ''' Grid row indexes where header entries fall. Entries are added during grid filling and never
    ''' removed in this class, so each fill adds to what is already there.
    ''' </summary>
    Private ReadOnly _headerRowsList As List(Of Integer) = New List(Of Integer)()
    Private ReadOnly _comboRows As List(Of Object) = New List(Of Object)()
    ''' <summary>
    ''' Position counter for the next header index, passed through Utilities.increase. It is kept
    ''' across fills and never reset here.
    ''' </summary>
    Private _mIntRowIndexForHeader As Integer = 0
    ''' <summary>
    ''' Number of whole records in the received table. It is set only by the TableSize setter and
    ''' bounds the receive loop, so it stays 0 and nothing is read if the size arrives while the
    ''' record size is still 0.
    ''' </summary>
    Private _mIntMaxAlarmsParameter As Integer
    Private _localTotalRow As Integer
    Private _mObjAlarmsAdvancedSettings As Sys_Alarm_Setting
    Sub New()
        MyBase.New()

        ' Setting the read-size flag makes the TableSize setter derive the record count from the
        ' size the controller reports.
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True

    End Sub
    Public Overrides Property TableSize As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
            ' Both conditions must hold. With the record size still 0 (before InitializeTable),
            ' the division is skipped rather than dividing by zero, and the previous count is
            ' kept.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' Integer division drops any partial record. For example, 600 bytes / 12 = 50
                ' records, and 610 / 12 = 50.83 gives 50.
                _mIntMaxAlarmsParameter = m_intTotalTableDataSize \ m_intRecordSize
            End If
            m_intTotalTableDataSize = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Gets the shared system alarm-setting object through the base class, before the record
        ' layout is chosen.
        _mObjAlarmsAdvancedSettings = CType(MyBase.CreateObjectReference("Sys_Alarm_Setting", True, True), Sys_Alarm_Setting)


        ' This must run before the sizeof below, because the record size is measured from the
        ' structure instance it creates.
        InitAlarmSettingParameters()

        m_intRecordSize = Utilities.sizeof(_mObjAlarmSettingParameters) - 1 ' for some reason there is 1 byte difference
    End Sub


    ''' <summary>
    ''' Creates a new record structure that matches the memory version. From version 18 on, the four
    ''' layer-capable controller types get a Layers variant. For example, version 25 on a PowerX7
    ''' gives AlarmSettingStructVer9Layers, and version 25 on any other type gives
    ''' AlarmSettingStructVer9. The ranges here must stay in step with
    ''' ConvertDataFromStructureToDataTable.
    ''' </summary>
    Private Sub InitAlarmSettingParameters()
        Select Case m_intMemoryVersion
            Case 4 To 15
                _mObjAlarmSettingParameters = New AlarmSettingStruct

            Case 16
                _mObjAlarmSettingParameters = New AlarmSettingStructVer3

            Case 17
                _mObjAlarmSettingParameters = New AlarmSettingStructVer4

            Case 18, 19
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer5Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer5
                End Select

            Case 20, 21
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer6Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer6
                End Select

            Case 22
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer7Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer7
                End Select

            Case 23
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer8Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer8
                End Select

            Case 24 To 26
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer9Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer9
                End Select

            Case 27 To 28
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer10Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer10
                End Select

            Case 29 To 32
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer11Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer11
                End Select


            ' Any version not matched above falls here, both above 32 and below 4, and gets the
            ' version 12 layout.
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer12Layers
                    Case Else
                        _mObjAlarmSettingParameters = New AlarmSettingStructVer12
                End Select

        End Select
    End Sub
    ''' <summary>
    ''' Decodes _mIntMaxAlarmsParameter records from conv_buf into the list. Each record holds five
    ''' fields, read in the order Type, Num, Value, Title, IsDisplay.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        ' One position, starting at 1, passed to every converter call across all records, so
        ' records are read one after another with no reset between them.
        Dim lIntHelper As Integer = 1
        Try
            For i As Integer = 0 To _mIntMaxAlarmsParameter - 1
                ' A new instance on each pass, so every list entry is its own object and not one
                ' slot overwritten each time.
                InitAlarmSettingParameters()

                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Type, DataDirection.FromByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Num, DataDirection.FromByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Value, DataDirection.FromByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Title, DataDirection.FromByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.IsDisplay, DataDirection.FromByteArray, lIntHelper)
                Dim lStr As String = String.Format("{0} {1} {2} {3} {4}", _mObjAlarmSettingParameters.Type, _mObjAlarmSettingParameters.Num, _mObjAlarmSettingParameters.Value, _mObjAlarmSettingParameters.Title, _mObjAlarmSettingParameters.IsDisplay)
                ' Each decoded record is logged as its five field values separated by spaces.
                Utilities.WriteLoggerFile("AlarmSettingNew", "CopyDataForReceive", 0, 0, lStr)
                ' Records not marked for display are kept too, so that they go back in place; the
                ' grid skips them.
                MListStructAlarmSetting.Add(_mObjAlarmSettingParameters)

            Next
        Catch ex As Exception
            ' An exception stops the loop, but records already added stay in the list. The error
            ' is only logged, so the caller sees a shorter list.
            Utilities.WriteErrorToFile("AlarmSettingNew", "CopyDataForReceive", 0, 0, ex.Message)
        End Try
    End Sub
    Public Overrides Function TransmitData(ByVal primary As Byte, ByVal offset As UShort) As Boolean

        ' Forwards to the three-argument overload with the base table's delay time.
        Return TransmitData(primary, offset, MyBase.TableDelayTime)


    End Function
    Protected Overrides Sub CopyDataForTransmit()
        ' Writes every entry back where it was read from, in the same field order used when
        ' reading.
        Dim lIntHelper As Integer = 1
        Try
            ' The count comes from the list, not from _mIntMaxAlarmsParameter, so every stored
            ' entry is written, including hidden ones. The row value set during grid filling is
            ' not written.
            For i As Integer = 0 To MListStructAlarmSetting.Count - 1

                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)

                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Type, DataDirection.ToByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Num, DataDirection.ToByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Value, DataDirection.ToByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.Title, DataDirection.ToByteArray, lIntHelper)
                Utilities.ElementConverterA(conv_buf, _mObjAlarmSettingParameters.IsDisplay, DataDirection.ToByteArray, lIntHelper)
                Dim lStr As String = String.Format("{0} {1} {2} {3} {4}", _mObjAlarmSettingParameters.Type, _mObjAlarmSettingParameters.Num, _mObjAlarmSettingParameters.Value, _mObjAlarmSettingParameters.Title, _mObjAlarmSettingParameters.IsDisplay)
                Utilities.WriteLoggerFile("AlarmSettingNew", "CopyDataForTransmit", 0, 0, lStr)

            Next
        Catch ex As Exception
            ' A failure part way leaves the earlier records encoded and the rest of the buffer as
            ' it was, and is only logged.
            Utilities.WriteErrorToFile("AlarmSettingNew", "CopyDataForTransmit", 0, 0, ex.Message)
        End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()


        ' One label column and one value column. The value column is index 1, as CONST_COLUMN_ONE.
        m_intTableTotalColumns = 2

        ' Counts entries whose IsDisplay equals 1. For example, five entries of which three have
        ' IsDisplay = 1 give three rows. With an empty list the count is 0.
        m_intTableTotalRows = 0
        ' The list also holds the hidden entries, which take no row.
        For i As Integer = 0 To MListStructAlarmSetting.Count - 1
            If MListStructAlarmSetting(i).IsDisplay = 1 Then
                m_intTableTotalRows += 1
            End If
        Next
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Try
            ' Same version and controller-type ranges as InitAlarmSettingParameters, so the
            ' routine chosen matches the structure the records were decoded into.
            Select Case m_intMemoryVersion
                Case 4 To 15
                    ConvertDataFromStructureToDataTableVer2(dg_table, SelectedLanguage)

                Case 16
                    ConvertDataFromStructureToDataTableVer3(dg_table, SelectedLanguage)
                Case 17
                    ConvertDataFromStructureToDataTableVer4(dg_table, SelectedLanguage)
                Case 18, 19
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer5Layers(dg_table, SelectedLanguage)

                        Case Else
                            ConvertDataFromStructureToDataTableVer5(dg_table, SelectedLanguage)
                    End Select

                Case 20, 21
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer6Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer6(dg_table, SelectedLanguage)
                    End Select
                Case 22
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer7Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer7(dg_table, SelectedLanguage)
                    End Select
                Case 23
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer8Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer8(dg_table, SelectedLanguage)
                    End Select
                Case 24 To 26
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer9Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer9(dg_table, SelectedLanguage)
                    End Select
                Case 27 To 28
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer10Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer10(dg_table, SelectedLanguage)
                    End Select
                Case 29 To 32
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer11Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer11(dg_table, SelectedLanguage)
                    End Select

                Case Else
                    Select Case m_enumPlatinumType
                        Case ControllerType.PowerX7, ControllerType.ExtremeX7, ControllerType.UnityPro, ControllerType.UnityProLayers
                            ConvertDataFromStructureToDataTableVer12Layers(dg_table, SelectedLanguage)
                        Case Else
                            ConvertDataFromStructureToDataTableVer12(dg_table, SelectedLanguage)
                    End Select
            End Select

        Catch ex As Exception
            ' The error is only logged, so the grid may be partly filled when a version routine
            ' throws.
            Utilities.WriteErrorToFile("AlarmSettingNew", "ConvertDataFromStructureToDataTable", 0, 0, ex.Message)

        End Try
    End Sub

    ' The grid's value column, as the version 4 and 5 layer routines write it.
    Private Const CONST_COLUMN_ONE As Integer = 1

    ' The plain (not layer) versions 5, 7 and 11 fill the grid as the other versions do, with the
    ' same types converted as weights and pressures as their UpdateStructVer5/Ver7/Ver11 read back.
    Public Sub ConvertDataFromStructureToDataTableVer5(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' CO2Setpoint values are shown as weight, and PSH and PSL values as pressure.
        ConvertDataFromStructureToDataTableByTypes(dg_table, {EnumAlarmSettingTableVer5.CO2Setpoint}, {EnumAlarmSettingTableVer5.PSH, EnumAlarmSettingTableVer5.PSL})
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer7(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Two weight types and two pressure types. Any other TYPE entry is shown as a whole
        ' number.
        ConvertDataFromStructureToDataTableByTypes(dg_table, {EnumAlarmSettingTableVer7.CO2Setpoint, EnumAlarmSettingTableVer7.BreathAccBridgeDuty}, {EnumAlarmSettingTableVer7.PSH, EnumAlarmSettingTableVer7.PSL})
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer11(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' ASPIRATION_LIMIT and DISPENCE_LIMIT are shown as weight, and the two nozzle-clean
        ' pressures as pressure.
        ConvertDataFromStructureToDataTableByTypes(dg_table, {EnumAlarmSettingTableVer11.ASPIRATION_LIMIT, EnumAlarmSettingTableVer11.DISPENCE_LIMIT}, {EnumAlarmSettingTableVer11.NOZZLE_CLEAN_FIRST_PRESSURE, EnumAlarmSettingTableVer11.NOZZLE_CLEAN_SECOND_PRESSURE})
    End Sub

    ''' <summary>
    ''' Walks every list entry and places only those with IsDisplay = 1. Each placed entry's value
    ''' is formatted by its Title and written to the value column at the current row. A HEADER entry
    ''' records the current row in _headerRowsList but does not move it on. For example, header, A,
    ''' B gives a header mark at 0, then A on row 0 and B on row 1.
    ''' </summary>
    Private Sub ConvertDataFromStructureToDataTableByTypes(ByRef dg_table As datagridTable, ByVal WeightTypes As IEnumerable, ByVal PsiTypes As IEnumerable)
        Dim intRowIndex As Integer = 0
        Try
            For i As Integer = 0 To MListStructAlarmSetting.Count - 1
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)
                If _mObjAlarmSettingParameters.IsDisplay = 1 Then
                    Dim intType As Integer = CInt(_mObjAlarmSettingParameters.Type)
                    Select Case _mObjAlarmSettingParameters.Title
                        Case modConsts.DEVICE_TITLE.TYPE
                            ' The type lists arrive as untyped IEnumerable, so each member and the
                            ' entry's type are compared as Integer.
                            If WeightTypes.Cast(Of Object).Any(Function(t) CInt(t) = intType) Then
                                dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = WeightToView(_mObjAlarmSettingParameters.Value, True)
                            ElseIf PsiTypes.Cast(Of Object).Any(Function(t) CInt(t) = intType) Then
                                dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = PsiToView(_mObjAlarmSettingParameters.Value)
                            Else
                                ' A TYPE entry found in neither list is formatted as a whole
                                ' number. A fractional value such as 12.6 would show as 13.
                                dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = String.Format("{0:0}", _mObjAlarmSettingParameters.Value)
                            End If
                        Case modConsts.DEVICE_TITLE.HEADER
                            ' Stores the row index the header sits before. The insert position
                            ' comes from Utilities.increase on the running counter.
                            _headerRowsList.Insert(Utilities.increase(_mIntRowIndexForHeader), intRowIndex)
                        Case modConsts.DEVICE_TITLE.COMBO
                            dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = _mObjAlarmSettingParameters.Value
                        Case modConsts.DEVICE_TITLE.TIME
                            dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = CObj(FromNumToTime(_mObjAlarmSettingParameters.Value))
                        Case modConsts.DEVICE_TITLE.TEMP
                            dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = TempToView(_mObjAlarmSettingParameters.Value, False)
                        Case modConsts.DEVICE_TITLE.DIFF
                            dg_table.Item(intRowIndex, CONST_COLUMN_ONE) = DiffToView(_mObjAlarmSettingParameters.Value)
                    End Select
                    ' A header takes no row of its own: the next shown item lands on its index.
                    If _mObjAlarmSettingParameters.Title <> modConsts.DEVICE_TITLE.HEADER Then
                        ' Every non-header shown entry uses up a row, even when its Title matches
                        ' none of the cases above and no cell is written.
                        _mObjAlarmSettingParameters.row = intRowIndex
                        intRowIndex += 1
                    End If
                    ' Keeps the list slot pointing at the entry that now carries its row.
                    MListStructAlarmSetting(i) = _mObjAlarmSettingParameters
                End If
            Next
            ' Called once, after all rows are placed and row indexes are set, with the filled
            ' table.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' This handler logs the controller ID and the full exception text. Rows placed before
            ' the failure keep their values, and UpdateHelpArray is skipped.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0)
        End Try
    End Sub

End Class
