' Builds the water/feed, breeder water/feed and light schedule tables exchanged with the
' controller, on top of WaterFeedLightBaseClassNew. Each InitializeTable counts connected devices
' per group, derives a record size (one DeviceInfo/Value pair per device plus day, start and end
' times) and a 50-record table size, then adjusts the column lists before CreateColumnsTemplates
' turns them into column templates. The breeder class keeps its own column lists and a 20-row
' layout, unpacking conv_buf into rows on receive and packing rows back in the same order on
' transmit. Program setup flags and controller type decide which columns and metadata rows exist.
Imports System.Collections.Generic
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class WaterAndFeedNew
    Inherits WaterFeedLightBaseClassNew
    Private m_intTotalSilo As Short
    Private m_intTotalAuger As Short
    Private m_intTotalFeeder As Short
    Private m_intTotalWater As Short

    ''' <summary>
    ''' Must run before PrepareMDT and the data copies, since it fixes m_intTotalConectedDevices,
    ''' m_intRecordSize and the column templates they depend on.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.Output)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.Output)
        ' Quantity mode uses silo inputs in place of augers. Example: 3 water, 2 feed and 1 silo
        ' give 6 devices, so the record holds 6 DeviceInfo/Value pairs plus the day and two time
        ' fields.
        If m_objProgramSetup.FeedByQuantity <> 0 Then
            ' Silos are counted by the group's maximum size rather than by connected devices, so
            ' every possible silo slot takes a column and record space.
            m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Input)
            m_intTotalConectedDevices = m_intTotalSilo + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        Else
            ' With a feed scale the auger count is not read here, so m_intTotalAuger keeps
            ' whatever value it already held.
            If m_objProgramSetup.FeedScaleFlag = False Then m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Output)
            m_intTotalConectedDevices = m_intTotalAuger + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        End If
        ' The day and time fields appear once per record, not once per device, so they are added
        ' after the per-device multiplication.
        m_intRecordSize = m_intRecordSize + sizeof(m_structDeviceData.Day) + sizeof(m_structDeviceData.StartTime) + sizeof(m_structDeviceData.EndTime)
        ' Sized for a fixed 50 records, which matches m_intTableTotalRows below.
        m_intTotalTableDataSize = 50L * m_intRecordSize
        If m_objProgramSetup.FeedByQuantity <> 0 Then
            m_intEndTimeColumn = 2
            ' The four group lists are parallel and must stay aligned by index, so every insert
            ' here is repeated at the same position in all four.
            m_listStrTableDevicesGroup.Insert(m_intEndTimeColumn, "TO_TIME")
            m_listenumTableDevicesGroup.Insert(m_intEndTimeColumn, COLUMN_TYPE.TEXT)
            m_listenumTableGroupsTypeOfIO.Insert(m_intEndTimeColumn, TypeOfIO.System)
            m_listenumTableGroupsCardsKind.Insert(m_intEndTimeColumn, CARD_KIND.SYSTEM)
            ' Found after TO_TIME is inserted, so the position already accounts for it. If "Feed"
            ' is absent, IndexOf gives -1 and the inserts land at position 0.
            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            ' Each pass inserts at the same index, pushing earlier silo entries right, which
            ' leaves m_intTotalSilo identical Silo columns directly after Feed.
            For intLoop = 1 To m_intTotalSilo
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Silo")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.TITLE)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Input)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.SILO)
            Next
        Else
            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            ' The Auger column is dropped only for memory version 18 or later on the four listed
            ' PlatinumPlus types when a feed scale is used. Every other combination gets it,
            ' matching the auger count taken above.
            If m_intMemoryVersion >= 18 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumPlusAirForce, ControllerType.PlatinumPlusSuperNova, ControllerType.PlatinumPlusMini, ControllerType.PlatinumPlusSuperStorm
                        If m_objProgramSetup.FeedScaleFlag = False Then
                            m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                            m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.TIME)
                            m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Output)
                            m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)
                        End If
                    Case Else
                        m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                        m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.TIME)
                        m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Output)
                        m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)
                End Select
            Else
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.TIME)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Output)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)
            End If
        End If
        m_intTableTotalRows = 50
        ' Cleared so rows from an earlier load are not mixed with the new layout before templates
        ' are rebuilt.
        m_listRowsData.Clear()
        CreateColumnsTemplates()
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, ByVal Optional isWeb As Boolean = False) As Boolean

        ' Uses the same version, controller and feed scale test as InitializeTable, so the auger
        ' metadata row is removed exactly when no Auger column was inserted. The removal happens
        ' before the base call so the base prepares metadata without that row.
        If m_intMemoryVersion >= 18 Then
            Select Case m_enumPlatinumType
                Case ControllerType.PlatinumPlusAirForce, ControllerType.PlatinumPlusSuperNova, ControllerType.PlatinumPlusMini, ControllerType.PlatinumPlusSuperStorm
                    If m_objProgramSetup.FeedScaleFlag = True Then
                        RemoveRowMDTByFieldName("WaterFeed_AugerDevice")
                    End If
                Case Else
            End Select
        End If

        PrepareMDT = MyBase.PrepareMDT(SelectedLanguage, isWeb)

    End Function
End Class

Public Class WaterAndFeedQuantityNew
    Inherits WaterAndFeedNew
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 216 'CMD_CODE_WATER_FEED_PER_DAY
    End Sub


End Class
Public Class WaterAndFeedBreeder
    Inherits WaterFeedLightBaseClassNew
    Private m_intTotalAuger As Short
    Private m_intTotalFeeder As Short
    Private m_intTotalWater As Short
    ''' <summary>
    ''' Used as the row count by CopyDataForTransmit. CopyDataForReceive and SetRowsAndColsNum
    ''' repeat the value 20 as a literal, so all three must change together.
    ''' </summary>
    Protected Const TOTAL_ROWS As Short = 20


    Protected Enum DeviceFanMode As Integer
        None = 0
        Continues = 1
        Cycle = 2
    End Enum

    Protected m_listStrTableDevicesGroupBreeder As List(Of String)
    Protected m_listenumTableDevicesGroupBreeder As List(Of COLUMN_TYPE)

    Private m_listStrColumnsForamtBreeder As New Dictionary(Of COLUMN_TYPE, String)

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 274
    End Sub


    ''' <summary>
    ''' Builds templates from the breeder lists but reads IO type and card kind from the base lists
    ''' at the same index, so those lists must be aligned with the breeder ones. DAY and TEXT
    ''' columns advance m_intTableTotalColumns. Device columns are keyed by that count plus
    ''' shtCharConter. Example: DAY, TEXT, Water with 2 devices and Feed with 1 gives keys 0, 1, 2,
    ''' 3 and 4, leaving m_intTableTotalColumns at 2.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        Dim shtCharConter As Byte = 0

        m_intTableTotalColumns = 0
        For intLoop As Integer = 0 To m_listStrTableDevicesGroupBreeder.Count - 1
            m_structColumnTemplate = New ColumnTemplate()
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(intLoop)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(intLoop)
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroupBreeder(intLoop)
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.TEXT
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_structColumnTemplate.mFormat = m_listStrColumnsForamtBreeder.Item(m_listenumTableDevicesGroupBreeder(intLoop))
                    m_intTableTotalColumns += 1
                Case Else
                    ' Groups with no connected device add no columns, so the column count follows
                    ' the hardware, not the list length.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroupBreeder(intLoop), m_listenumTableGroupsTypeOfIO(intLoop)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroupBreeder(intLoop), m_listenumTableGroupsCardsKind(intLoop), True)
                        For Each intDeviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate()
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(intLoop)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns + shtCharConter
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(intLoop)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, intDeviceNumber, m_listenumTableGroupsTypeOfIO(intLoop))
                            m_structColumnTemplate.mDeviceNumber = intDeviceNumber
                            m_listColumnTemplate.Add(m_intTableTotalColumns + shtCharConter, m_structColumnTemplate)
                            shtCharConter += 1
                        Next
                    End If
            End Select
        Next
    End Sub
    Protected Overrides Sub CopyDataForReceive()
        Dim shtLoopCounter As Short

        ' Receive and transmit both start at offset 1 and process fields in the same order: start
        ' time, end time, then a DeviceInfo/Value pair per device. Changing the order on one side
        ' breaks the other.
        m_intIndex = 1
        For shtLoopCounter = 0 To 19
            m_structRowLayout = New RowLayout(m_listColumnTemplate)

            Try
                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Receive, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Receive, m_intIndex)
                ' The start time goes into the DAY column and the end time into the TEXT column,
                ' which transmit later reads back as FROM_TIME at column 0 and TO_TIME at column
                ' 1.
                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, FromNumToTime(m_structDeviceData.StartTime))
                m_structRowLayout.AddColumn(COLUMN_TYPE.TEXT, FromNumToTime(m_structDeviceData.EndTime))
                For intLoop As Integer = 1 To m_intTotalConectedDevices
                    ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.Receive, m_intIndex)
                    ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.Receive, m_intIndex)
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)
                Next
                m_listRowsData.Add(shtLoopCounter, m_structRowLayout)
            Catch ex As Exception

            End Try
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 20
        ' The two extra columns are the start and end time columns that precede the device
        ' columns.
        m_intTableTotalColumns = m_intTotalConectedDevices + 2
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim shtValue As Short
        ' Device columns start after the two time columns, so device n is read from column 1 + n,
        ' for example device 1 from column 2.
        Dim shtColumnsOfset As Short = 1
        m_intIndex = 1
        Try
            For shtLoopCounter As Integer = 0 To TOTAL_ROWS - 1
                m_structRowLayout = m_listRowsData(shtLoopCounter)
                m_structDeviceData.StartTime = FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", 0))
                m_structDeviceData.EndTime = FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", 1))


                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Transmit, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Transmit, m_intIndex)

                For intLoop As Integer = 1 To m_intTotalConectedDevices
                    ElementConverterA(conv_buf, m_listRowsData(shtLoopCounter).mRowColumnsData(shtColumnsOfset + intLoop).mDeviceID, DataDirection.Transmit, m_intIndex)
                    ' The cell value is narrowed to Short before packing, so it must fit that
                    ' range.
                    shtValue = m_listRowsData(shtLoopCounter).mRowColumnsData(shtColumnsOfset + intLoop).mValue
                    ElementConverterA(conv_buf, shtValue, DataDirection.Transmit, m_intIndex)
                Next
            Next

        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        For shtLoopCounterRow As Integer = 0 To m_listRowsData.Count - 1
            ' A failure in one row skips only that row's remaining cells, and the following rows
            ' are still copied.
            Try
                m_structRowLayout = m_listRowsData(shtLoopCounterRow)
                For shtLoopCounterColumn As Integer = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(shtLoopCounterColumn)
                    m_structColumnTemplate.mValue = m_structRowLayout.mRowColumnsData(shtLoopCounterColumn).mValue
                    dg_table.AddData(m_structColumnTemplate.mValue, shtLoopCounterRow, shtLoopCounterColumn)
                Next
            Catch ex As Exception
            End Try
        Next
        ' Called after every row is copied, so the base sees the fully filled grid.
        MyBase.UpdateHelpArray(dg_table)
    End Sub
End Class

Public Class LightForFeedDaysNew
    Inherits WaterFeedLightBaseClassNew
    Private m_listIntIntencity As List(Of Byte)
    Private m_IntDimmerValue As Byte
    Private m_intTotalDimmers As Short
    Private m_intTotalLight As Short

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Returns an empty string when the menu may be shown, otherwise the message key. Either
        ' plain lights or dimmers are enough to allow it.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Light", TypeOfIO.Output) = True Or m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightDimmer", TypeOfIO.Output) = True Then
            TableMenuCanBeDisplay = String.Empty
        Else
            TableMenuCanBeDisplay = "PP_Message_Light"
        End If
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalDimmers = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LightDimmer", TypeOfIO.Output)
        m_intTotalLight = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", TypeOfIO.Output)
        ' Dimmers and plain lights each take one DeviceInfo/Value pair, for example 2 dimmers and
        ' 3 lights give 5 pairs before the day and time fields are added.
        m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * (m_intTotalDimmers + m_intTotalLight)
        m_intRecordSize = m_intRecordSize + sizeof(m_structDeviceData.Day) + sizeof(m_structDeviceData.StartTime) + sizeof(m_structDeviceData.EndTime)
        m_intTotalTableDataSize = 50L * m_intRecordSize
        m_intTotalConectedDevices = m_intTotalDimmers + m_intTotalLight
        m_intTableTotalRows = 50
        CreateColumnsTemplates()
    End Sub
End Class

Public Class LightForNoFeedDaysNew
    Inherits LightForFeedDaysNew
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 206 'CMD_CODE_LIGHT
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, ByVal Optional isWeb As Boolean = False) As Boolean
        Try
            If Not MyBase.PrepareMDT(SelectedLanguage, isWeb) Then
                Return False
            End If
            ' Without cycle-in-cycle feeding, every metadata row is marked read-only with the
            ' string "TRUE", so the whole table is shown but cannot be edited.
            If m_objProgramSetup.FeedCycleInCycle = False Then
                For Each row As DataRow In MetadataTable.Rows
                    row("IsReadOnly") = "TRUE"
                Next
            End If
            Return True
        Catch ex As Exception
            ' Errors are logged and reported as False, the same result as a failed base
            ' preparation.
            WriteErrorToFile("LightForNoFeedDaysNew", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function
End Class
