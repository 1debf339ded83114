' Defines the history table for Platinum Pro controllers: it works out which history records are
' still to be read, where the next block starts, and how the metadata table is laid out for device
' columns. The controller type picks the default list of history view items. A list supplied
' through HistoryViewItems replaces that default only when it is at least as long. Setting
' Configurator caches the program, IO map and hardware configurations that it returns at that
' moment. InitializeTable runs the base setup first and then builds the daily history property
' table.
Imports DalnoMex
Imports SolnoLio
Imports DevicesGroupsManager
Imports ControllerConfiguration
Public Class cPlatinumProHistoryTable
    Inherits cHistoryTable
    Protected m_objDevicesGroupsManager As cDevicesGroupsManager
    Protected m_objConfigurator As clsControllerConfiguratorManager
    Protected m_objProgramSetup As cProgramConfigData
    Protected m_objIOMap As IOMap
    Protected m_objHardwareSetup As CardsConfigData
    Protected m_objActiveObject As cPlatinumProHistoryTable
    ''' <summary>
    ''' Chooses which default column list HistoryViewItems builds, so PlatinumType should be set
    ''' before HistoryViewItems is assigned.
    ''' </summary>
    Protected m_enumPlatinumType As ControllerType
    Protected m_listStrHistoryViewItems As List(Of String)
    ''' <summary>
    ''' Filled in by InitializeTable and stays Nothing until that has run.
    ''' </summary>
    Protected m_objPropertyTable As HistoryPropertyBaseTable
    ''' <summary>
    ''' Which scale records the breeder-as-broiler history shows; handed on by name through the
    ''' preferences.
    ''' </summary>
    Protected m_enumAsBroBre As BroAsBre
    Public Overridable Property AsBroBre As BroAsBre
        Get
            Return m_enumAsBroBre
        End Get
        Set(value As BroAsBre)
            m_enumAsBroBre = value
        End Set
    End Property
    ReadOnly Property PropertyTable
        Get
            Return m_objPropertyTable
        End Get
    End Property
    Public Property HistoryViewItems() As List(Of String)
        Get
            Return m_listStrHistoryViewItems
        End Get
        Set(ByVal value As List(Of String))
            ' Pro 4 and Lite 4 get 45 default items with six temperature sensors (TEMP_1 to
            ' TEMP_6). Every other type gets 81 items with eighteen sensors.
            If m_enumPlatinumType = ControllerType.Platinum_Pro_4 OrElse m_enumPlatinumType = ControllerType.Platinum_Lite_4 Then
                m_listStrHistoryViewItems = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG", "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN", "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX", "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG", "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG", "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX", "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX", "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX", "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL"})
            Else
                m_listStrHistoryViewItems = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG", "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN", "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX", "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG", "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN", "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX", "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG", "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN", "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX", "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG", "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN", "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX", "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG", "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX", "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX", "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX", "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL"})
            End If
            ' The default is rebuilt on every set, and a shorter or Nothing value leaves it in
            ' place. For a Pro 4, a 45-item list is copied in, while a 40-item list is ignored and
            ' the default stays.
            If Not IsNothing(value) AndAlso value.Count >= m_listStrHistoryViewItems.Count Then
                DisposeObject(m_listStrHistoryViewItems)
                m_listStrHistoryViewItems = New List(Of String)(value)
            End If
        End Set
    End Property
    Public Property PlatinumType() As ControllerType
        Get
            Return m_enumPlatinumType
        End Get
        Set(ByVal value As ControllerType)
            m_enumPlatinumType = value
        End Set
    End Property
    Public Overridable Property Configurator() As clsControllerConfiguratorManager
        Get
            Return m_objConfigurator
        End Get
        Set(ByVal value As clsControllerConfiguratorManager)
            ' Each step has its own Try, so one failed lookup is logged and the remaining lookups
            ' still run.
            Try
                m_objConfigurator = value
            Catch ex As Exception
                WriteErrorToFile(Me.GetType().Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Manager:" & vbCrLf & ex.ToString, 0)
            End Try
            ' If the manager is Nothing, each GetConfiguration call throws and is logged, and the
            ' cached setup fields keep their earlier values. The cached setups are not refreshed
            ' until Configurator is set again.
            Try
                m_objProgramSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Program)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType().Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Program Setup:" & vbCrLf & ex.ToString, 0)
            End Try
            Try
                m_objIOMap = m_objConfigurator.GetConfiguration(ConfigurationType.IOMap)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType().Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign IO Map:" & vbCrLf & ex.ToString, 0)
            End Try
            Try
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Hardware)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType().Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Hardware Setup:" & vbCrLf & ex.ToString, 0)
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
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Set after the base initialisation, so the base call cannot overwrite it.
        IsHistoryTable = True
        m_objPropertyTable = MyBase.CreateObjectReference("DailyHistoryPropertyTable", False)
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub
    ''' <summary>
    ''' The records still to read run from the PC's last record index up to the controller's; the
    ''' tables' CopyData moves the PC index on to the last record of each block. A PC that holds
    ''' nothing (index 0) reads from the first record.
    ''' </summary>
    Protected Overrides Sub CalculatedRecords()
        ' A negative PC index is treated as 0, and a controller index below the PC index gives 0.
        ' For example, controller 120 and PC 100 give 20 records, and controller 120 and PC -1
        ' give 120.
        m_intTotalNofRecordsToComplete = CInt(Math.Max(0L, m_intCurrentControllerIndex - Math.Max(0L, m_intCurrentPCIndex)))
        ' The total is taken only while it is not positive, so it keeps the first block's count as
        ' the overall target across later blocks.
        If m_intTotalNofRecords <= 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        CalculateOffsetAndByteToRead()
    End Sub
    ''' <summary>
    ''' Record n of the controller's table starts at byte (n - 1) * record size.
    ''' </summary>
    Protected Overrides Function NextBlockOffset() As Long
        ' A negative PC index is clamped, so the offset is never below 0.
        Return Math.Max(0L, m_intCurrentPCIndex) * m_intRecordSize
    End Function
    ''' <summary>
    ''' Replaces each metadata row whose FieldName contains "Device" with numberOfDevices copies,
    ''' one per device. It returns False on the first mismatching row or exception, and any rows
    ''' already expanded stay expanded.
    ''' </summary>
    Protected Overridable Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        For Each dr As DataRow In MetadataTable.Select($"FieldName like '%Device%'")
            Try
                Dim fname = dr("FieldName")
                ' The text after the first underscore, with "Device" removed, is compared. A
                ' FieldName with no underscore throws here and returns False.
                Dim devNumberString = fname.Split("_")(1).Replace("Device", "")
                If devNumberString.Contains(historyDeviceName) Then
                    Dim curFromCol = CInt(dr("FromCol"))
                    Dim realRowIdx = MetadataTable.Rows.IndexOf(dr)
                    Dim colCounter As Integer = 0
                    ' With numberOfDevices 0, the template row is removed and nothing replaces it.
                    For i As Integer = 0 To numberOfDevices - 1
                        Dim curCol = curFromCol.increase
                        Dim dc As DataRow = MetadataTable.NewRow()
                        dc.ItemArray = MetadataTable.Rows(realRowIdx).ItemArray.Clone()
                        ' Without headerIndexes, the suffixes run 1, 2, 3. For example,
                        ' "A_DeviceHeater" with 3 devices gives A_DeviceHeater_1 to _3. When
                        ' headerIndexes is given, it must hold at least numberOfDevices entries,
                        ' or the exception returns False.
                        If headerIndexes Is Nothing Then
                            dc("FieldName") = fname & "_" & i + 1
                            dc("HeaderText") = i + 1
                            dc("MobileHeaderText") = i + 1
                        Else
                            dc("FieldName") = fname & "_" & headerIndexes(i)
                            dc("HeaderText") = headerIndexes(i)
                            dc("MobileHeaderText") = headerIndexes(i)
                        End If
                        dc("FromCol") = curCol
                        dc("ToCol") = curCol
                        ' Copies go in directly after the template in order, so removing the
                        ' template afterwards leaves them in its place.
                        MetadataTable.Rows.InsertAt(dc, realRowIdx + 1 + colCounter.increase)
                    Next
                    MetadataTable.Rows.RemoveAt(realRowIdx)
                Else
                    WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, "Different device was found other than heater for heaters history view", 0)
                    Return False
                End If
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0)
                Return False
            End Try
        Next
        Return True
    End Function
End Class
