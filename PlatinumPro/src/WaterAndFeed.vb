' These table classes move watering, feeding and lighting schedules between a controller memory
' buffer and an editable grid. Each class sizes one record from the number of connected devices
' and fills ordered column lists or templates that drive the layout. The breeder table reads and
' writes 20 rows through conv_buf and a shared m_intIndex, with UpdateStruct loading grid edits
' into rows before CopyDataForTransmit serializes them. The light tables size records from the
' Light and LightDimmer counts, then trim metadata rows by memory version and connected sensors.
' The no-feed light table also locks every metadata row unless cycle-in-cycle feeding is set.
Imports DalnoMex

Public Class WaterAndFeedVer24
    Inherits WaterFeedLightBaseClassVer24

    ''' <summary>
    ''' Set only in quantity-feed mode, where it counts both the silo devices in the record and the
    ''' Silo columns inserted after Feed.
    ''' </summary>
    Private m_intTotalSilo As Int16
    Private m_intTotalAuger As Int16
    Private m_intTotalFeeder As Int16
    Private m_intTotalWater As Int16

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first. Everything below then reads device counts and
        ' inserts into the column lists that the later CreateColumnsTemplates call consumes.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Water and Feed outputs count in both modes; only the third group in the record changes,
        ' Silo or Auger.
        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.OUTPUT)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.OUTPUT)
        If m_objProgramSetup.FeedByQuantity Then
            ' Silos use MaxDevicesInGroup on inputs rather than the connected count, so the record
            ' reserves a slot for every silo position in the group.
            m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.INPUT)
            m_intTotalConectedDevices = CShort(m_intTotalSilo + m_intTotalWater + m_intTotalFeeder)
            ' Each device adds one DeviceInfo plus Value pair to the record. For example, 2 water,
            ' 1 feeder and 3 silos give 6 pairs.
            m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        Else
            ' With a feed scale the auger count is not read, so on a first initialization it keeps
            ' the Int16 field default of 0 and adds no augers to the record.
            If Not m_objProgramSetup.FeedScaleFlag Then
                m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.OUTPUT)
            End If
            m_intTotalConectedDevices = CShort(m_intTotalAuger + m_intTotalWater + m_intTotalFeeder)
            m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        End If
        ' Day, StartTime and EndTime are added once per record, not per device; from memory
        ' version 27 a Lux field is added as well.
        If MyBase.MemoryVersion >= 27 Then
            m_intRecordSize += (Utilities.sizeof(m_structDeviceData.Day) + Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime) + Utilities.sizeof(m_structDeviceData.Lux))
        Else
            m_intRecordSize += (Utilities.sizeof(m_structDeviceData.Day) + Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime))
        End If
        ' The whole table buffer is 50 records of the size computed above.
        m_intTotalTableDataSize = 50 * m_intRecordSize ''5 programs X 10 groups
        If m_objProgramSetup.FeedByQuantity Then

            m_intEndTimeColumn = 2
            ' Inserting at index 2 shifts the existing entries from that position one place right.
            ' The Feed index is looked up only afterwards, so it already reflects the new column.
            m_listStrTableDevicesGroup.Insert(m_intEndTimeColumn, "TO_TIME")
            m_listenumTableDevicesGroup.Insert(m_intEndTimeColumn, COLUMN_TYPE.END_TIME)
            m_listenumTableGroupsTypeOfIO.Insert(m_intEndTimeColumn, TypeOfIO.NONE)
            m_listenumTableGroupsCardsKind.Insert(m_intEndTimeColumn, CARD_KIND.RBP_AVI)


            ' The new columns go right after Feed. If Feed is absent, IndexOf returns -1 and the
            ' insert position becomes 0, the front of the lists.
            m_intIndex = CShort(m_listStrTableDevicesGroup.IndexOf("Feed") + 1)

            ' All four lists get the same insert at the same position, so they stay aligned by
            ' index. The silo entries are identical, so their stacking order at one index does not
            ' matter.
            For i = 1 To m_intTotalSilo
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Silo")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.SILO)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.INPUT)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.RBP_ExpWAG)
            Next
        Else
            m_intIndex = CShort(m_listStrTableDevicesGroup.IndexOf("Feed") + 1)

            ' Only controller types Ver36, Ver40, Ver44 and Ver48 with memory version 18 or above
            ' can drop the Auger column, and only when a feed scale is set. Every other case
            ' inserts it.
            If m_intMemoryVersion >= 18 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.Ver36, ControllerType.Ver40, ControllerType.Ver44, ControllerType.Ver48
                        'NOT Insert Auger when feed scale is used
                        If Not m_objProgramSetup.FeedScaleFlag Then
                            m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                            m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.AUGER)
                            m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.OUTPUT)
                            m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.RBP_DC)
                        End If
                    Case Else
                        m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                        m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.AUGER)
                        m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.OUTPUT)
                        m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.RBP_DC)
                End Select
            Else
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.AUGER)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.OUTPUT)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.RBP_DC)
            End If
        End If

        m_intTableTotalRows = 50
        ' Existing rows are cleared before the templates are rebuilt, so no row keeps a column
        ' layout from an earlier initialization.
        m_listRowsData.Clear()
        CreateColumnsTemplates()
    End Sub

    ''' <summary>
    ''' Applies the same version, controller-type and feed-scale test used for the Auger column to
    ''' the metadata, removing the auger field row before the base preparation runs.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        If m_intMemoryVersion >= 18 Then
            Select Case m_enumPlatinumType
                Case ControllerType.Ver36, ControllerType.Ver40, ControllerType.Ver44, ControllerType.Ver48
                    'NOT Insert Auger 
                    If m_objProgramSetup.FeedScaleFlag Then
                        RemoveRowMDTByFieldName("WaterFeed_AugerDevice")
                    End If
            End Select
        End If

        Return MyBase.PrepareMDT(SelectedLanguage, isWeb)
    End Function
End Class




''' <summary>
''' Used For Quantity Feed
''' </summary>
''' <remarks></remarks>
Public Class WaterAndFeedQuantityVer24
    Inherits WaterAndFeedVer24

    Public Sub New()
        ' The quantity table differs only in its command ID. The silo layout itself comes from
        ' FeedByQuantity in the inherited initialization.
        m_intTableCommandID = COMMAND.Feed_Quantity
    End Sub
End Class


''' <summary>
''' Used For Breeder
''' </summary>
''' <remarks></remarks>
Public Class WaterAndFeedBreederVer24
    Inherits WaterFeedLightBaseClassVer24


    Protected Enum DeviceFanMode
        None = 0
        Continues = 1
        Cycle = 2
    End Enum

    Private m_intTotalAuger As Int16
    Private m_intTotalFeeder As Int16
    Private m_intTotalWater As Int16

    ''' <summary>
    ''' Fixed row count shared by the receive loop, the transmit loop and SetRowsAndColsNum.
    ''' </summary>
    Protected Const TOTAL_ROWS As Int16 = 20

    Protected m_listStrTableDevicesGroupBreeder As List(Of String)
    Protected m_listenumTableDevicesGroupBreeder As List(Of COLUMN_TYPE)

    ''' <summary>
    ''' Looked up by column type for START_TIME and END_TIME templates; a type with no entry makes
    ''' the indexer throw KeyNotFoundException.
    ''' </summary>
    Private m_listStrColumnsForamtBreeder As New Dictionary(Of COLUMN_TYPE, String)

    Public Sub New()
        m_intTableCommandID = COMMAND.Feed_Breeder
    End Sub

    ''' <summary>
    ''' Time columns take one column each. A device group expands into one column per connected
    ''' device, and only when at least one device in that group is connected.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()

        Dim intColumnCount As Byte = 0

        m_intTableTotalColumns = 0

        For i = 0 To m_listStrTableDevicesGroupBreeder.Count - 1
            m_structColumnTemplate = New ColumnTemplate

            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(i)
            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(i)
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroupBreeder(i)
                Case COLUMN_TYPE.START_TIME, COLUMN_TYPE.END_TIME
                    m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                    m_structColumnTemplate.mFormat = m_listStrColumnsForamtBreeder(m_listenumTableDevicesGroupBreeder(i))
                    m_intTableTotalColumns += 1
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroupBreeder(i), m_listenumTableGroupsTypeOfIO(i)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroupBreeder(i), m_listenumTableGroupsCardsKind(i), True)

                        For Each l_sntDeviceNum As Int16 In m_listGroupConnectedDevices

                            m_structColumnTemplate = New ColumnTemplate

                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(i)
                            ' Device columns are numbered m_intTableTotalColumns plus the running
                            ' device-column count across all groups. For example, after two time
                            ' columns, three devices land in columns 2, 3 and 4.
                            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns + intColumnCount)
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(i)
                            ' The device ID is resolved from the group name, the device number and
                            ' the group's I/O type. It is kept with the column so it can be
                            ' written back with each value on transmit.
                            m_structColumnTemplate.mDeviceID = CInt(m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, l_sntDeviceNum, m_listenumTableGroupsTypeOfIO(i)))
                            m_structColumnTemplate.mDeviceNumber = l_sntDeviceNum
                            m_listColumnTemplate.Add(CShort(m_intTableTotalColumns + intColumnCount), m_structColumnTemplate)

                            ' The running count is a Byte, so adding a 256th device column raises
                            ' an OverflowException.
                            intColumnCount += CByte(1)
                        Next
                    End If

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Change Value In clsStructDeviceData From mValue To mDeviceData
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForReceive()

        ' Every conversion receives the shared m_intIndex starting at 1. The read order must match
        ' the record layout: start time, end time, then one DeviceInfo and Value pair per
        ' connected device.
        m_intIndex = 1
        For l_sntRowCounter As Int32 = 0 To TOTAL_ROWS - 1
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            ' A failure is swallowed, and that row is simply not added under its key. A later
            ' lookup of that row number, as in CopyDataForTransmit, then fails.
            Try
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.FromControllerToApplication, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.FromControllerToApplication, m_intIndex)
                m_structRowLayout.AddColumn(COLUMN_TYPE.START_TIME, Utilities.FromNumToTime(m_structDeviceData.StartTime))
                m_structRowLayout.AddColumn(COLUMN_TYPE.END_TIME, Utilities.FromNumToTime(m_structDeviceData.EndTime))

                For l_sntDevicesCounter As Int32 = 1 To m_intTotalConectedDevices
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.FromControllerToApplication, m_intIndex)
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.FromControllerToApplication, m_intIndex)

                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)
                Next

                m_listRowsData.Add(CShort(l_sntRowCounter), m_structRowLayout)
            Catch ex As Exception

            End Try
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TOTAL_ROWS
        ' The two extra columns are the start-time and end-time columns that precede the device
        ' columns.
        m_intTableTotalColumns = m_intTotalConectedDevices + 2
    End Sub
    ''' <summary>
    ''' Copy Data From StructDeviceDate to Buf.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForTransmit()
        Dim sh_val As Int16
        ' With a base of 1, device counter values 1..n map to row columns 2..n+1, after the time
        ' columns at 0 and 1. For example, 3 devices use columns 2, 3 and 4.
        Dim l_sntStartDevicesCounter As Int16 = 1

        ' Writing starts at the same offset as reading, so the transmitted layout mirrors the one
        ' CopyDataForReceive parses.
        m_intIndex = 1

        ' One Try covers all rows. A failure in any row stops writing the rest and is passed on
        ' to the caller, which reports the transmit as failed.
        Try

            For l_sntRowCounter As Int32 = 0 To TOTAL_ROWS - 1
                m_structRowLayout = m_listRowsData(CShort(l_sntRowCounter))

                ' The time text from each row is turned back into the numeric form the controller
                ' stores.
                m_structDeviceData.StartTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", 0))))
                m_structDeviceData.EndTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", 1))))
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.FromApplicationToController, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.FromApplicationToController, m_intIndex)

                For l_intDeviceCounter As Int32 = 1 To m_intTotalConectedDevices
                    Utilities.ElementConverterA(conv_buf, m_listRowsData(CShort(l_sntRowCounter)).mRowColumnsData(CShort(l_sntStartDevicesCounter + l_intDeviceCounter)).mDeviceID, DataDirection.FromApplicationToController, m_intIndex)
                    ' CShort narrows the value to Int16. A value outside that range, or text that
                    ' is not numeric, throws, and the exception reaches the rethrow below.
                    sh_val = CShort(m_listRowsData(CShort(l_sntRowCounter)).mRowColumnsData(CShort(l_sntStartDevicesCounter + l_intDeviceCounter)).mValue)
                    Utilities.ElementConverterA(conv_buf, sh_val, DataDirection.FromApplicationToController, m_intIndex)
                Next
            Next

        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies every cell of every row into the grid at the same row and column position. A row that
    ''' fails is skipped silently, and the help array is updated once after all rows.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Dim l_intColCounter As Int32
        For l_sntRowCounter As Int32 = 0 To m_listRowsData.Count - 1

            Try

                m_structRowLayout = m_listRowsData(CShort(l_sntRowCounter))

                For l_intColCounter = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(CShort(l_intColCounter))
                    m_structColumnTemplate.mValue = m_structRowLayout.mRowColumnsData(CShort(l_intColCounter)).mValue
                    dg_table.AddData(m_structColumnTemplate.mValue, l_sntRowCounter, l_intColCounter)
                Next


            Catch ex As Exception

            End Try
        Next

        MyBase.UpdateHelpArray(dg_table)


    End Sub

    ''' <summary>
    ''' Walks column by column over the configured row and column totals, reading each grid cell.
    ''' Silo cells are converted through WeightToTransmit after CSng, and other cells are stored as
    ''' read.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim l_Object As Object

            For l_intColCounter As Int32 = 0 To m_intTableTotalColumns - 1
                For l_sntRowCounter As Int32 = 0 To m_intTableTotalRows - 1
                    l_Object = dg_table.Item(l_sntRowCounter, l_intColCounter, -1)

                    If m_listRowsData(CShort(l_sntRowCounter)).mRowColumnsData(CShort(l_intColCounter)).mColumnType = COLUMN_TYPE.SILO Then

                        m_listRowsData(CShort(l_sntRowCounter)).UpdateColumnValue(CShort(l_intColCounter), MyBase.WeightToTransmit(CSng(l_Object)))

                    Else
                        m_listRowsData(CShort(l_sntRowCounter)).UpdateColumnValue(CShort(l_intColCounter), l_Object)
                    End If


                Next
            Next
        Catch ex As Exception

            ' Any failure stops the walk, leaving cells already updated in place. The error is
            ' logged and AbortTransmit is set so the caller can skip sending.
            Utilities.WriteErrorToFile("Device", "UpdateStruct", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            AbortTransmit = True


        End Try
    End Sub


End Class

Public Class LightForFeedDaysVer24
    Inherits WaterFeedLightBaseClassVer24

    Private m_listIntIntencity As List(Of Byte)
    Private m_IntDimmerValue As Byte

    Private m_intTotalDimmers As Int16
    Private m_intTotalLight As Int16
    Public Overrides Function TableMenuCanBeDisplay() As String
        ' An empty string means the table can be shown, when any Light or LightDimmer output is
        ' connected. Otherwise the returned text is the message key to display.
        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Light", TypeOfIO.OUTPUT) Or m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightDimmer", TypeOfIO.OUTPUT)) Then
            Return String.Empty
        Else
            Return ("PP_Message_Light")
        End If
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalDimmers = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LightDimmer", TypeOfIO.OUTPUT)
        m_intTotalLight = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", TypeOfIO.OUTPUT)
        ' Each dimmer and each light add one DeviceInfo plus Value pair. For example, 2 dimmers
        ' and 4 lights give 6 pairs before the Day and time fields are added.
        m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * CShort(m_intTotalDimmers + m_intTotalLight)

        If MyBase.MemoryVersion >= 27 Then 'in 27 and above version lux was inserted as a part of the light - for each program
            m_intRecordSize += (Utilities.sizeof(m_structDeviceData.Day) +
                Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime) + Utilities.sizeof(m_structDeviceData.Lux))
        Else
            m_intRecordSize += (Utilities.sizeof(m_structDeviceData.Day) +
              Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime))
        End If
        m_intTotalTableDataSize = 50 * m_intRecordSize
        ' Set before CreateColumnsTemplates so the templates and row handling see the same device
        ' count used for the record size.
        m_intTotalConectedDevices = CShort(m_intTotalDimmers + m_intTotalLight)
        m_intTableTotalRows = 50
        CreateColumnsTemplates()
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        ' From memory version 27 both lux rows stay only when a LightSensorLux input is connected.
        ' Device rows are then added through AddDevicesRowsToMDT instead of the base PrepareMDT.
        If MyBase.MemoryVersion >= 27 Then
            If Not m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.INPUT) Then
                RemoveRowMDTByFieldName("LUX_Feed")
                RemoveRowMDTByFieldName("LUX_No_Feed")
            End If
        End If
        Return AddDevicesRowsToMDT(TypeOfIO.OUTPUT)
    End Function

End Class

Public Class LightForNoFeedDaysVer24
    Inherits LightForFeedDaysVer24

    Public Sub New()
        ' Only the command ID differs from the feed-day light table; sizing and columns are
        ' inherited.
        m_intTableCommandID = COMMAND.Light_No_Feed
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean


        Try
            If Not MyBase.PrepareMDT(SelectedLanguage, isWeb) Then
                Return False
            End If
            ' Without cycle-in-cycle feeding, every metadata row is marked read-only, so the table
            ' is shown but cannot be edited.
            If Not m_objProgramSetup.FeedCycleInCycle Then
                For Each objRow As DataRow In Me.MetadataTable.Rows
                    objRow("IsReadOnly") = "TRUE"
                Next
            End If
            ' Returns True when the base call succeeded and no exception is thrown.
            Return True
        Catch ex As Exception
            ' Any exception is logged and reported as False, the same result as a failing base
            ' preparation.
            Utilities.WriteErrorToFile("LightForNoFeedDayVer24", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try

    End Function

End Class
