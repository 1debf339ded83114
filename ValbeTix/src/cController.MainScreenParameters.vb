' Builds and refreshes the rows of two DataSets that feed the main screen and the fast main
' screen. The Add methods append a row per parameter key and record its row index in the
' parameters manager, in separate MAIN and FAST index maps. The Update methods later look up that
' recorded index and write fresh values into the same row, so an Add must have run for a key
' before its Update. The Load methods walk the manager's displayed-key lists and route each key,
' by key range or by its table, to the matching Update method, catching per-key failures so one
' bad key does not stop the rest. CleanEmptyValue then prunes rows from the main DataSet.
Imports DalnoMex
Imports DalnoMex.Utilities
Partial Public MustInherit Class cController

#Region "Main Screen Parameters"

#Region "Fill Main Screen Items Data Set"

#Region "Add - Update Rows To Data Set"

    ''' <summary>
    ''' Appends one row to the Other table for an analog output key and remembers where it landed.
    ''' For the configurable controller type the row is always added; otherwise it is added only
    ''' when the device behind the key is reported connected on an analog output, so a disconnected
    ''' device gets no row and no recorded index.
    ''' </summary>
    Private Sub AddAnalogOutDevicesRows(MainScreenDataSet As DataSet, ParameterKey As MainScreenParametersKeys, Optional DataSetType As String = "MAIN")
        Dim row As DataRow
        Dim rowIndex As Integer
        If m_enumControllerType = ControllerType.VELVONO_CONTROLLER_CONFIGURABLE Then
            ' The row count before the Add is the zero-based index the new row will take; e.g.
            ' with 4 rows already present, the new row sits at index 4.
            rowIndex = MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows.Count
            row = MainScreenDataSet.Tables(ParameterTable.Other.ToString).NewRow()
            row.Item("ParameterRoomNumber") = RoomNumber
            row.Item("ParameterKeyName") = ParameterKey.ToString
            row.Item("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
            row.Item("ParameterCategory") = m_objMainScreenParametersManager.ItemCategory(ParameterKey)
            row.Item("ParameterPosition") = m_objMainScreenParametersManager.ItemPosition(ParameterKey)

            MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows.Add(row)
            ' Any DataSetType other than "MAIN" is recorded in the fast index map, so callers pass
            ' "FAST" for the fast screen DataSet.
            If DataSetType = "MAIN" Then
                m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

            Else
                m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

            End If
            ' The configurable path stops here so it does not fall through into the connection
            ' check below and add a second row for the same key.
            Exit Sub
        End If
        If IsDeviceConnectedByMainScreenParameter(MainScreenParameterToDeviceGroup(ParameterKey), ParameterKey, TypeOfIO.Analog_OUT, -1) Then
            rowIndex = MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows.Count
            row = MainScreenDataSet.Tables(ParameterTable.Other.ToString).NewRow()
            row.Item("ParameterRoomNumber") = RoomNumber
            ' Dimmer keys are stored under the plain Light name, e.g. a key containing
            ' "LightDimmer" shows "Light" in that spot, while the row index is still recorded
            ' under the original key name.
            If ParameterKey.ToString.Contains("LightDimmer") Then
                row.Item("ParameterKeyName") = ParameterKey.ToString.Replace("LightDimmer", "Light")
            Else
                row.Item("ParameterKeyName") = ParameterKey.ToString
            End If
            row.Item("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
            row.Item("ParameterCategory") = m_objMainScreenParametersManager.ItemCategory(ParameterKey)
            row.Item("ParameterPosition") = m_objMainScreenParametersManager.ItemPosition(ParameterKey)

            MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows.Add(row)
            If DataSetType = "MAIN" Then
                m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

            Else
                m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes value, category and position of a row made by AddAnalogOutDevicesRows, using the
    ''' same configurable/connected split, so a key skipped at Add time is skipped here as well. The
    ''' index is read from the MAIN or fast map to match the DataSet passed in; pairing one DataSet
    ''' with the other map's type would write into the wrong row.
    ''' </summary>
    Private Sub UpdateAnalogDevicesRows(MainScreenDataSet As DataSet, ParameterKey As MainScreenParametersKeys, Optional DataSetType As String = "MAIN")
        Dim rowIndex As Integer
        If m_enumControllerType = ControllerType.VELVONO_CONTROLLER_CONFIGURABLE Then
            If DataSetType = "MAIN" Then
                rowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString)

            Else
                rowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString)

            End If
            With MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows(rowIndex)
                .Item("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)
                .Item("ParameterCategory") = m_objMainScreenParametersManager.ItemCategory(ParameterKey)
                .Item("ParameterPosition") = m_objMainScreenParametersManager.ItemPosition(ParameterKey)
            End With

            Exit Sub
        End If
        If IsDeviceConnectedByMainScreenParameter(MainScreenParameterToDeviceGroup(ParameterKey), ParameterKey, TypeOfIO.Analog_OUT, -1) Then
            If DataSetType = "MAIN" Then
                rowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString)

            Else
                rowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString)

            End If
            With MainScreenDataSet.Tables(ParameterTable.Other.ToString).Rows(rowIndex)
                .Item("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)
                .Item("ParameterCategory") = m_objMainScreenParametersManager.ItemCategory(ParameterKey)
                .Item("ParameterPosition") = m_objMainScreenParametersManager.ItemPosition(ParameterKey)
            End With

        End If
    End Sub

    ''' <summary>
    ''' Appends one row for a generic parameter to whichever table the manager assigns the key,
    ''' fills key name, display name and unit type, and records the row index; ParameterValue is
    ''' left for UpdateMainScreenParametersRows to fill.
    ''' </summary>
    Private Sub AddMainScreenParametersRows(MainScreenDataSet As DataSet, ParameterKey As MainScreenParametersKeys, Optional DataSetType As String = "MAIN")
        Dim ParameterTableObj = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Dim ParameterName As String = ParameterKey.ToString
        ' Grow day and night keys share a base name, so trailing 1s and 2s are stripped; TrimEnd
        ' removes every trailing such character, e.g. "Abc12" and "Abc21" both give "Abc".
        If ParameterTableObj = ParameterTable.GrowDay OrElse ParameterTableObj = ParameterTable.GrowNight Then
            ParameterName = ParameterName.TrimEnd("1"c, "2"c)
        End If

        Dim rowIndex = MainScreenDataSet.Tables(ParameterTableObj.ToString).Rows.Count
        Dim row As DataRow = MainScreenDataSet.Tables(ParameterTableObj.ToString).NewRow()
        row.Item("ParameterRoomNumber") = RoomNumber
        row.Item("ParameterKeyName") = ParameterName
        row.Item("ParameterDisplayName") = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.ENGLISH)
        ' Capacity_Unit shows the controller's current capacity unit instead of the manager's
        ' English name.
        If ParameterKey = MainScreenParametersKeys.Capacity_Unit Then
            row.Item("ParameterDisplayName") = CapacityUnit.ToString
        End If
        ' For keys whose numeric value lies in 239 to 246, the display name becomes the number
        ' pulled from the parameter name; this is the same range that
        ' UpdateMainScreenParametersRows reads through the silo getters.
        If Val(ParameterKey) >= 239 And Val(ParameterKey) <= 246 Then
            row.Item("ParameterDisplayName") = GetNumberFromString(ParameterName)
        End If

        row.Item("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        MainScreenDataSet.Tables(ParameterTableObj.ToString).Rows.Add(row)
        If DataSetType = "MAIN" Then
            m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

        Else
            m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString) = rowIndex

        End If
    End Sub
    ''' <summary>
    ''' Writes the current value and unit type into the row recorded for the key; UpdateFromFast
    ''' selects the fast index map and must agree with the DataSet passed as ds. A stored index of
    ''' -1 means the key has no row, and then nothing is written.
    ''' </summary>
    Private Sub UpdateMainScreenParametersRows(ds As DataSet, ParameterKey As MainScreenParametersKeys, Optional UpdateFromFast As Boolean = False)
        Dim ParameterTableObj = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Dim RowIndex As Integer
        If UpdateFromFast Then
            RowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString)

        Else
            RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString)

        End If
        Dim ParameterName As String = ParameterKey.ToString
        If ParameterTableObj = ParameterTable.GrowDay OrElse ParameterTableObj = ParameterTable.GrowNight Then
            ParameterName = ParameterName.TrimEnd("1"c, "2"c)
        End If
        If RowIndex <> -1 Then
            Dim row As DataRow = ds.Tables(ParameterTableObj.ToString).Rows(RowIndex)
            row.Item("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)
            row.Item("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
            If Val(ParameterKey) >= 239 And Val(ParameterKey) <= 246 Then
                Try
                    ' For the 239 to 246 keys, the generic value just written is replaced by the
                    ' silo value; if reading it throws, the error is logged and the value falls
                    ' back to 0 so the percentage below can still be computed.
                    row.Item("ParameterValue") = m_objMainScreenParametersManager.GetSiloValueByKey(ParameterKey, m_intControllerNumber)
                Catch ex As Exception
                    Utilities.WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", m_intControllerNumber, 0, "Parameter key: " & vbNewLine & ex.ToString, 0, False, "", Nothing, 0, Nothing)
                    row.Item("ParameterValue") = 0
                End Try
                ' Rows holding "----" or an empty value also get "----" as their ParameterData,
                ' instead of a division on text.
                If row.Item("ParameterValue") <> "----" AndAlso row.Item("ParameterValue") <> "" Then
                    ' ParameterData is the value as a percentage of a maximum: the per-key silo
                    ' maximum on the Platinum family, otherwise the single capacity from the
                    ' communication settings; e.g. a value of 300 against a maximum of 1000 gives
                    ' 30.
                    If Utilities.IsPLatinumFamily(ControlType) Then
                        row.Item("ParameterData") = (row.Item("ParameterValue") / m_objMainScreenParametersManager.GetSiloMaxValueByKey(ParameterKey, m_intControllerNumber)) * 100
                    Else
                        row.Item("ParameterData") = (row.Item("ParameterValue") / config_set.comm_set.MaxSiloCapacity) * 100
                    End If
                Else
                    row.Item("ParameterData") = "----"
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Refreshes every key the manager lists as displayed on the main screen by routing it through
    ''' DistributeMainScreenParamtersToItsTables. Each key has its own Try, so a failing key is
    ''' skipped silently and the loop goes on; True is returned once the loop finishes. The outer
    ''' handler logs, clears _CustomizeMainScreen and returns False only when something outside the
    ''' per-key calls throws.
    ''' </summary>
    Protected Function LoadMainScreenParametersToGrid(TableObj As SolnoLio.cTable, SelectedLanguage As Lang) As Boolean
        Dim i As Integer
        Dim lst = m_objMainScreenParametersManager.DisplayedItemsKeys
        Try
            For i = 0 To lst.Count - 1
                Try
                    DistributeMainScreenParamtersToItsTables(lst.Item(i), SelectedLanguage)
                Catch ex As Exception
                End Try
            Next
            Return True
        Catch ex As Exception
            WriteErrorToFile(Me.GetType.Name, "LoadMainScreenParametersToGrid", m_intControllerNumber, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
        _CustomizeMainScreen = False
        Return False
    End Function
    ''' <summary>
    ''' Same loop as LoadMainScreenParametersToGrid, but over the fast screen's displayed keys and
    ''' their fast routing.
    ''' </summary>
    Protected Function LoadFastMainScreenParametersToGrid(TableObj As SolnoLio.cTable, SelectedLanguage As Lang) As Boolean
        Dim i As Integer
        Dim lst = m_objMainScreenParametersManager.FastMainScreenDisplayedItemsKeys
        Try
            For i = 0 To lst.Count - 1
                Try
                    DistributeFastMainScreenParamtersToItsTables(lst.Item(i), SelectedLanguage)
                Catch ex As Exception
                End Try
            Next
            Return True
        Catch ex As Exception
            WriteErrorToFile(Me.GetType.Name, "LoadMainScreenParametersToGrid", m_intControllerNumber, 0, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
        _CustomizeMainScreen = False
        Return False
    End Function
    ''' <summary>
    ''' Routes one key to its Update method. Some keys are picked first by exact value or enum
    ''' range, and the rest by the table the manager assigns them. Each call has its own handler
    ''' that logs the message, so a failure in one updater does not skip the next; relay devices 1
    ''' to 10 run both the relay update and the dimmer update.
    ''' </summary>
    Private Sub DistributeMainScreenParamtersToItsTables(ParameterKey As MainScreenParametersKeys, SelectedLanguage As Lang)
        Dim TableObj = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Select Case ParameterKey
            Case MainScreenParametersKeys.Cycle

                Try
                    UpdateCycleParameter(False)
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                End Try
            ' The To ranges rely on enum order, so any member placed between the bounds is routed
            ' here as well.
            Case MainScreenParametersKeys.Relay_Device_1 To MainScreenParametersKeys.Relay_Device_10
                Try
                    UpdateRelaysDevicesRows(ParameterKey)
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                End Try
                Try
                    UpdateDimmerParameter(ParameterKey, False)
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                End Try
            Case MainScreenParametersKeys.VariableHeater1Percent To MainScreenParametersKeys.VariableHeater8Percent
                ' Unlike the other branches, this call has no local handler; an exception here
                ' reaches the per-key catch in LoadMainScreenParametersToGrid.
                UpdateVariableHeaterParameter(ParameterKey, False)
            Case MainScreenParametersKeys.WeightHistory
                Try
                    UpdateWeightHistoryRows(ParameterKey)
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                End Try

            Case MainScreenParametersKeys.TemperatureHistory
                Try
                    UpdateTemperatureHistoryRows(ParameterKey)
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                End Try
            Case Else
                Select Case TableObj
                    Case ParameterTable.RelayDevices
                        Try
                            UpdateRelaysDevicesRows(ParameterKey)
                        Catch ex As Exception
                            WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                        End Try

                    Case ParameterTable.Sensors
                        Try
                            UpdateTemperatureSensorParameter(ParameterKey, False)
                        Catch ex As Exception
                            WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                        End Try
                    ' Other-table keys go to the analog updater with the MAIN DataSet and "MAIN",
                    ' so the row index is read from the main map.
                    Case ParameterTable.Other
                        Try
                            UpdateAnalogDevicesRows(m_dsMainScreenTouchData, ParameterKey, "MAIN")
                        Catch ex As Exception
                            WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                        End Try
                    Case Else
                        Try
                            UpdateMainScreenParametersRows(m_dsMainScreenTouchData, ParameterKey)
                        Catch ex As Exception
                            WriteErrorToFile("cController", "DistributeMainScreenParamtersToItsTables", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
                        End Try
                End Select

        End Select
    End Sub
    ''' <summary>
    ''' Fast screen routing covers fewer cases than the main one: Cycle, the cooling temperature
    ''' sensor input among sensors, analog Other rows, and the generic updater for all remaining
    ''' tables. Each writes into the fast DataSet using the fast index map, and failures outside the
    ''' Cycle branch are dropped without logging.
    ''' </summary>
    Private Sub DistributeFastMainScreenParamtersToItsTables(ParameterKey As MainScreenParametersKeys, SelectedLanguage As Lang)
        Dim TableObj = m_objMainScreenParametersManager.ItemTable(ParameterKey)

        Select Case ParameterKey
            Case MainScreenParametersKeys.Cycle
                Try
                    UpdateCycleParameterFromFastMain()
                Catch ex As Exception
                    WriteErrorToFile("cController", "DistributeFastMainScreenParamtersToItsTables", m_intControllerNumber, 0, "ParameterTable = ParameterTable.Cycle: " & vbNewLine & ex.ToString, 0, False, "", Nothing, 0, Nothing)
                End Try
            Case Else
                Select Case TableObj
                    Case ParameterTable.Sensors
                        Try
                            ' Only this sensor key is refreshed on the fast screen; other sensor
                            ' keys are left unchanged.
                            If ParameterKey = MainScreenParametersKeys.Cooling_Temperature_Sensor_Input Then
                                UpdateTemperatureSensorParameter(ParameterKey, True)
                            End If

                        Catch ex As Exception

                        End Try
                    Case ParameterTable.Other
                        Try
                            UpdateAnalogDevicesRows(m_dsFastMainScreenTouchData, ParameterKey, "FAST")
                        Catch ex As Exception

                        End Try
                    Case Else
                        Try

                            UpdateMainScreenParametersRows(m_dsFastMainScreenTouchData, ParameterKey, True)
                        Catch ex As Exception

                        End Try
                End Select
        End Select

    End Sub

#End Region

#Region "Update Smart Format Fields"

    ''' <summary>
    ''' Writes the connection status into the House_Connection_Status row as its integer enum value.
    ''' Only the first table of the main DataSet is searched, and if no such row exists nothing
    ''' changes.
    ''' </summary>
    Public Overridable Sub UpdateConnectionStatusValue(connectionStatus As eConnectionStatus)
        Try
            Dim connectionStatusValue = (From rowMainScreen In m_dsMainScreenTouchData.Tables(0).Rows() _
                                    Where rowMainScreen("ParameterKeyName") = "House_Connection_Status").FirstOrDefault()
            If connectionStatusValue IsNot Nothing Then
                connectionStatusValue("ParameterValue") = CInt([Enum].Parse(GetType(eConnectionStatus), connectionStatus))
            End If
        Catch ex As Exception
            WriteErrorToFile("cController", "UpdateConnectionStatusValue", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
#End Region

#End Region

#End Region


    ''' <summary>
    ''' Prunes rows from every table of the main DataSet, skipping the selected house units table
    ''' and empty tables. It removes Cool_Pad_Flush and Nipple_Flush rows whose third column
    ''' contains "Off", then rows with an empty ParameterValue. Errors in one table are logged and
    ''' the loop moves on to the next table.
    ''' </summary>
    Private Sub CleanEmptyValue()
        For i = 0 To m_dsMainScreenTouchData.Tables.Count - 1
            Try
                If (m_dsMainScreenTouchData.Tables(i).TableName = SELECTED_HOUSE_UNITS_TABLE) Then
                    Continue For
                End If
                If m_dsMainScreenTouchData.Tables(i).Rows.Count = 0 Then Continue For
                ' Only the first matching flush row per table is checked and removed.
                Dim rows() = m_dsMainScreenTouchData.Tables(i).Select("ParameterKeyName = 'Cool_Pad_Flush'")

                If rows.Count > 0 Then
                    If rows(0).ItemArray(2).ToString.Contains("Off") Then
                        m_dsMainScreenTouchData.Tables(i).Rows.Remove(rows(0))
                    End If

                End If
                rows = m_dsMainScreenTouchData.Tables(i).Select("ParameterKeyName = 'Nipple_Flush'")

                If rows.Count > 0 Then
                    If rows(0).ItemArray(2).ToString.Contains("Off") Then
                        m_dsMainScreenTouchData.Tables(i).Rows.Remove(rows(0))
                    End If

                End If
                ' DataTable.Select returns an array of rows, so removing rows from the table
                ' inside the loop does not disturb the iteration.
                rows = m_dsMainScreenTouchData.Tables(i).Select("ParameterValue = ''")
                For Each row In rows
                    ' Empty rows are kept when the first column contains "Light" or the second
                    ' contains "Scale" or "House_Connection_Status". Columns are taken by
                    ' position, so a change in column order changes which rows are removed; And
                    ' evaluates all three tests every time.
                    If Not row.ItemArray(0).ToString.Contains("Light") And Not row.ItemArray(1).ToString.Contains("Scale") And Not row.ItemArray(1).ToString.Contains("House_Connection_Status") Then
                        m_dsMainScreenTouchData.Tables(i).Rows.Remove(row)
                    End If
                Next
            Catch ex As Exception
                WriteErrorToFile("cController", "CleanEmptyValue", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            End Try

        Next
    End Sub

End Class
