' Holds the daily irrigation history read from a controller, on top of the shared history-table
' base. Configurator's setter fetches the program, IO map and hardware configurations, each in its
' own Try, so one failed lookup is logged without stopping the others. InitializeTable runs the
' base setup first, then marks the table as history and builds the property table.
' CalculatedRecords and NextBlockOffset derive how many records remain and where the next one
' starts, from the PC and controller record indexes. AddHistoryDevicesRowsToMDT turns each device
' template row in MetadataTable into one single-column row per device.
Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager
Imports ControllerConfiguration

Public Class cIrrigationHistoryTable
    Inherits cHistoryTable
    Protected m_objDevicesGroupsManager As cDevicesGroupsManager
    Protected m_objConfigurator As clsControllerConfiguratorManager
    ''' <summary>
    ''' Both fields are filled only by the Configurator setter, and keep their earlier value when
    ''' their lookup fails.
    ''' </summary>
    Protected m_objProgramSetup As cProgramConfigData, m_objIOMap As IOMap
    Protected m_objHardwareSetup As CardsConfigData
    Protected m_objActiveObject As cIrrigationHistoryTable
    Protected m_enumPlatinumType As ControllerType

    Protected m_listStrHistoryViewItems As List(Of String)
    ''' <summary>
    ''' Nothing until InitializeTable has run. PropertyTable returns this field unchanged.
    ''' </summary>
    Protected m_objPropertyTable As HistoryPropertyBaseTable
    Public ReadOnly Property PropertyTable
        Get
            Return m_objPropertyTable
        End Get
    End Property
    Public Property HistoryViewItems() As List(Of String)
        Get
            Return m_listStrHistoryViewItems
        End Get
        Set(ByVal value As List(Of String))
            ' Every call first rebuilds the 78 default column names, so a value that is rejected
            ' below leaves the defaults in place, not the earlier list. The field has no
            ' initializer in this class.
            m_listStrHistoryViewItems = New List(Of String) From {"HISTORY_DATE",
            "HISTORY_TIME",
            "TEMP_AVG",
            "TEMP_1",
            "TEMP_2",
            "TEMP_3",
            "TEMP_4",
            "TEMP_5",
            "TEMP_6",
            "TEMP_7",
            "TEMP_8",
            "HUMIDITY_AVG",
            "HUMIDITY_1",
            "HUMIDITY_2",
            "HUMIDITY_3",
            "HUMIDITY_4",
            "HUMIDITY_5",
            "HUMIDITY_6",
            "HUMIDITY_7",
            "HUMIDITY_8",
            "EC",
            "PH",
            "EC_PRE_CONTROL",
            "OUTSIDE_TEMP_MIN",
            "OUTSIDE_TEMP_AVG",
            "OUTSIDE_TEMP_MAX",
            "OUTSIDE_HUMIDITY_MIN",
            "OUTSIDE_HUMIDITY_AVG",
            "OUTSIDE_HUMIDITY_MAX",
            "WIND_SPEED_AVG",
            "WIND_SPEED_MAX",
            "WIND_DIRECTION_AVG",
            "RAIN_STATUS",
            "DAILY_RAIN",
            "RAIN_FLOW",
            "RADIATION_AVG",
            "RADIATION_SUM",
            "PRESSURE_IN_MIN",
            "PRESSURE_IN_AVG",
            "PRESSURE_IN_MAX",
            "PRESSURE_OUT_MIN",
            "PRESSURE_OUT_AVG",
            "PRESSURE_OUT_MAX",
            "DELTA_PRESSURE_MIN",
            "DELTA_PRESSURE_AVG",
            "DELTA_PRESSURE_MAX",
            "VPD_AVG",
            "VPD_SUM",
            "EC_DRAIN_1",
            "EC_DRAIN_2",
            "EC_DRAIN_3",
            "EC_DRAIN_4",
            "EC_DRAIN_5",
            "EC_DRAIN_6",
            "EC_DRAIN_7",
            "EC_DRAIN_8",
            "ANALOG_SENSOR_1",
            "ANALOG_SENSOR_2",
            "ANALOG_SENSOR_3",
            "ANALOG_SENSOR_4",
            "ANALOG_SENSOR_5",
            "ANALOG_SENSOR_6",
            "ANALOG_SENSOR_7",
            "ANALOG_SENSOR_8",
            "ANALOG_SENSOR_9",
            "ANALOG_SENSOR_10",
            "ANALOG_SENSOR_11",
            "ANALOG_SENSOR_12",
            "ANALOG_SENSOR_13",
            "ANALOG_SENSOR_14",
            "ANALOG_SENSOR_15",
            "ANALOG_SENSOR_16",
            "ANALOG_SENSOR_17",
            "ANALOG_SENSOR_18",
            "ANALOG_SENSOR_19",
            "ANALOG_SENSOR_20",
            "ANALOG_SENSOR_21",
            "ANALOG_SENSOR_22"}
            ' A value replaces the defaults only when it is not Nothing and holds at least 78
            ' entries. For example, a list of 10 names is ignored, while 80 names are copied into
            ' a new list.
            If Not IsNothing(value) AndAlso value.Count >= m_listStrHistoryViewItems.Count Then
                DisposeObject(m_listStrHistoryViewItems)
                m_listStrHistoryViewItems = New List(Of String)(value)
            End If
        End Set
    End Property
    Public Overridable Property Configurator() As clsControllerConfiguratorManager
        Get
            Return m_objConfigurator
        End Get
        Set(ByVal value As clsControllerConfiguratorManager)
            Try
                m_objConfigurator = value
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Manager: " & vbNewLine & ex.ToString)
            End Try
            'get program setup config data object
            Try
                ' A Nothing value makes each lookup throw, and each throw is logged. A result that
                ' cannot be converted to the field's type is also caught and logged here.
                m_objProgramSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Program)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Program Setup:" & vbNewLine & ex.ToString)
            End Try
            'get IO map config data object
            Try
                m_objIOMap = m_objConfigurator.GetConfiguration(ConfigurationType.IOMap)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign IO Map:" & vbNewLine & ex.ToString)
            End Try
            'get hardware config object
            Try
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Hardware)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Hardware Setup:" & vbNewLine & ex.ToString)
            End Try

        End Set
    End Property
    Public Overridable Property DevicesGroupsManager() As cDevicesGroupsManager
        Get
            Return m_objDevicesGroupsManager
        End Get
        Set(ByVal value As cDevicesGroupsManager)
            m_objDevicesGroupsManager = value
        End Set
    End Property
    ''' <summary>
    ''' The base initialization must run first. The table is flagged as history, and the property
    ''' table is created by name, only after that.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        IsHistoryTable = True
        m_objPropertyTable = CreateObjectReference("DailyHistoryPropertyTable", False, True)
    End Sub
    ''' <summary>
    ''' Has no body, so this class does nothing with each received record.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub
    ''' <summary>
    ''' The records still to read run from the PC's record index (0 when it holds none) up to the
    ''' index the property table gives; CopyData moves the PC index on to each record it takes.
    ''' </summary>
    Protected Overrides Sub CalculatedRecords()
        ' A negative PC index is treated as an empty store, so the count below starts from 0.
        If m_intCurrentPCIndex < 0 Then m_intCurrentPCIndex = 0
        ' With a controller index of 120 and a PC index of 100, 20 records remain. A PC index
        ' above the controller index gives 0, not a negative count.
        m_intTotalNofRecordsToComplete = CInt(Math.Max(0, m_intCurrentControllerIndex - m_intCurrentPCIndex))
        ' The total is set only while it is still 0, so later calls keep the first count even
        ' though the count still to complete is worked out again each time.
        If m_intTotalNofRecords = 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        CalculateOffsetAndByteToRead()
    End Sub
    ''' <summary>
    ''' Record n (from 1) starts at byte (n - 1) times the record size.
    ''' </summary>
    Protected Overrides Function NextBlockOffset() As Long
        ' With a PC index of 3 and a record size of 40, the read starts at byte 120, which is the
        ' fourth record.
        Return m_intCurrentPCIndex * m_intRecordSize
    End Function
    ''' <summary>
    ''' add rows to metadata table, for each history device in history view
    ''' </summary>
    Protected Overridable Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        'get all devices related rows
        Dim rows_to_add = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device"))
        'loop rows to add
        For intRowIndex As Integer = 0 To rows_to_add.Count - 1
            ' Each template row is handled in its own Try. Any exception logs the error and
            ' returns False, and rows already expanded earlier stay in the table.
            Try
                'get row's field name
                Dim strRowFieldName = rows_to_add(intRowIndex)("FieldName")
                ' Takes the part after the first underscore and drops "Device" from it. For
                ' example, "X_HeaterDevice" becomes "Heater" and matches a historyDeviceName of
                ' "Heater". A name with no underscore throws here and is caught below.
                If strRowFieldName.Split("_")(1).Replace("Device", "").Contains(historyDeviceName) Then
                    'get field  starting from column
                    Dim shortColumnIndex As Integer = rows_to_add(intRowIndex)("FromCol")
                    ' The rows come from a DataRow array taken before the loop, so inserting and
                    ' removing rows does not change which template rows are visited. The new rows
                    ' go directly after the template, which is then removed, so they move up into
                    ' its place.
                    Dim intCurrentRowIndex = MetadataTable.Rows.IndexOf(rows_to_add(intRowIndex))
                    ' Each pass through the loop puts the next device row one place further below
                    ' the template.
                    Dim intColumnIndex = 0
                    'loop all devices that need to be added for the currently handled history view
                    For intDeviceIndex As Integer = 0 To numberOfDevices - 1
                        'set current device's column index
                        Dim shortColumnValue = increase(shortColumnIndex)
                        'create new row that wil be added to metadatatable
                        Dim objNewRow = MetadataTable.NewRow
                        'fill new row data from current handled row
                        objNewRow.ItemArray = MetadataTable.Rows(intCurrentRowIndex).ItemArray.Clone
                        'add suffix to current device field
                        If headerIndexes Is Nothing Then
                            ' With numberOfDevices of 3, the field names get the suffixes _1, _2
                            ' and _3, and the headers show 1 to 3. If numberOfDevices is 0, the
                            ' template row is removed and nothing takes its place.
                            objNewRow("FieldName") = String.Concat(strRowFieldName, "_", intDeviceIndex + 1)
                            objNewRow("HeaderText") = intDeviceIndex + 1
                            objNewRow("MobileHeaderText") = intDeviceIndex + 1
                        Else
                            ' With headerIndexes {2, 5, 7}, the suffixes and headers become 2, 5
                            ' and 7. The list needs at least numberOfDevices entries, or the index
                            ' error is caught and the method returns False.
                            objNewRow("FieldName") = String.Concat(strRowFieldName, "_", headerIndexes(intDeviceIndex))
                            objNewRow("HeaderText") = headerIndexes(intDeviceIndex)
                            objNewRow("MobileHeaderText") = headerIndexes(intDeviceIndex)
                        End If
                        'assign the new row column from and to values
                        objNewRow("FromCol") = shortColumnValue
                        ' FromCol and ToCol are set to the same value, so each device takes
                        ' exactly one column.
                        objNewRow("ToCol") = shortColumnValue
                        'add the new row the metadata table
                        MetadataTable.Rows.InsertAt(objNewRow, intCurrentRowIndex + 1 + increase(intColumnIndex))
                    Next
                    'remove the first row which represents
                    MetadataTable.Rows.RemoveAt(intCurrentRowIndex)
                Else
                    ' The first Device row for another device stops the whole expansion and
                    ' returns False.
                    WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, "Different device was found other than heater for heaters history view")
                    Return False
                End If
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next
        ' Also returns True when MetadataTable has no rows containing "Device", since the loop
        ' then does not run.
        Return True
    End Function
End Class
