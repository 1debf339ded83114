' Builds and moves the 50-row schedule tables for water, feed, auger, silo, light and light-dimmer
' devices between the controller buffer and a data grid. InitializeTable fills the time formats,
' CreateColumnsTemplates turns the configured device groups into numbered column templates, and
' CopyDataForReceive unpacks conv_buf into one RowLayout per row.
' ConvertDataFromStructureToDataTable shows the rows, UpdateStruct copies edits back, and
' CopyDataForTransmit packs them again. Receive and transmit must walk conv_buf in the same field
' order: day, start, end, optional lux, then device ID and value pairs. Several branches depend on
' the runtime class name, on FeedByQuantity and on MemoryVersion 27 or later.
Imports System.Runtime.CompilerServices
Imports DalnoMex


Public Class WaterFeedLightBaseClassVer24
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Every receive, transmit and display loop runs over exactly this many rows, so the buffer
    ''' layout assumes 50 rows.
    ''' </summary>
    Protected Const TABLE_TOTAL_ROWS As Int16 = 50

    Protected Const DAY_COLUMN As Byte = 0
    ''' <summary>
    ''' CopyDataForTransmit passes this as the column number when it reads the start time back from
    ''' a row.
    ''' </summary>
    Protected Const FROM_TIME_COLUMN As Byte = 1
    Protected Const LUX_COLUMN As Byte = 2

    ''' <summary>
    ''' Used as the TO_TIME column number before the row loop in CopyDataForTransmit; nothing in
    ''' this class assigns it.
    ''' </summary>
    Protected m_intEndTimeColumn As Byte

    ''' <summary>
    ''' Rows are keyed by row index 0 to 49. CopyDataForReceive adds them with Add, so the keys must
    ''' not already be present when it runs.
    ''' </summary>
    Protected m_listRowsData As Dictionary(Of Short, RowLayout)

    Protected m_structRowLayout As RowLayout


    '---------------------------------------------------------------------
    'GoTo [                                         1   ] // Platinum Saved Programs To Line
    '---------------------------------------------------------------------
    Protected m_enumDeviceByColumn As SortedList(Of Short, UInt32)
    Protected m_intTableTotalDevices As Short

    Protected m_listTableConnectedDevices As Dictionary(Of String, List(Of Short))


    '---------------------------------------------------------------------
    'Get Use Devices From Line [                    2   ]
    '---------------------------------------------------------------------
    Protected m_listGroupConnectedDevices As List(Of Short)

    '---------------------------------------------------------------------
    'GoTo [                                         3   ] //Platinum Create Column Templates Array
    '---------------------------------------------------------------------
    Protected m_structColumnTemplate As ColumnTemplate
    ''' <summary>
    ''' Keys are consecutive column numbers from 0. Every RowLayout receives this same dictionary
    ''' object and looks up its columns in it.
    ''' </summary>
    Protected m_listColumnTemplate As Dictionary(Of Short, ColumnTemplate)
    'holds name of requested devices \sensor\coil
    Protected m_listStrTableDevicesGroup As List(Of String)
    ''' <summary>
    ''' Parallel to m_listStrTableDevicesGroup and the two lists below. CreateColumnsTemplates reads
    ''' all four at the same index r, so they must have at least as many entries as the name list.
    ''' </summary>
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)


    '---------------------------------------------------------------------
    'GoTo [                                         4   ] //Platinum Copy Data For Recive
    '---------------------------------------------------------------------

    Protected m_intIndex As Short
    Protected m_listDevicesValues As Object
    ''' <summary>
    ''' Only FROM_TIME and TO_TIME are added here. CreateColumnsTemplates looks up every column type
    ''' it meets, so each type used needs an entry by then, or the lookup throws
    ''' KeyNotFoundException.
    ''' </summary>
    Private m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)


    ''' <summary>
    ''' The fixed columns have negative values, which lets AddColumn treat a negative ID as a column
    ''' type and anything else as a device ID. For example, DAY passes -4 and matches the template
    ''' whose type is DAY.
    ''' </summary>
    Protected Enum COLUMN_TYPE As Short
        DAY = -4
        FROM_TIME = -3
        TO_TIME = -2
        LUX = -1
        ' The breeder table's names for the start and end time columns.
        START_TIME = FROM_TIME
        END_TIME = TO_TIME
        ''groups
        WATER = 0
        FEED
        AUGER
        LIGHT
        SILO
        LIGHT_DIMMER
    End Enum


    ''' <summary>
    ''' The same class serves both as a column template and as a per-row cell, where mValue holds
    ''' the cell's value.
    ''' </summary>
    Protected Class ColumnTemplate
        Public mDeviceName As String
        Public mDeviceID As Integer
        Public mDeviceNumber As Short
        Public mValue As Object
        Public mColumnType As COLUMN_TYPE
        Public mColumnNumber As Short
        Public mFormat As String
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Copies name, device number, value, type and column number only when the source exists
        ''' and has a non-empty name; otherwise the new object keeps its default fields.
        ''' </summary>
        Public Sub New(ByVal existObj As ColumnTemplate)
            If (existObj IsNot Nothing AndAlso existObj.mDeviceName <> "") Then
                mDeviceName = existObj.mDeviceName
                mDeviceNumber = existObj.mDeviceNumber
                mValue = existObj.mValue
                mColumnType = existObj.mColumnType
                mColumnNumber = existObj.mColumnNumber
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A single instance, m_structDeviceData, is reused for every row and every device pair, so a
    ''' field keeps its last value until it is assigned again.
    ''' </summary>
    Public Structure structDeviceData
        Dim Day As Short
        Dim StartTime As Integer
        Dim EndTime As Integer
        Dim Lux As Byte
        Dim DeviceInfo As Integer
        Dim Value As Short

    End Structure
    Protected m_structDeviceData As structDeviceData


    '---------------------------------------------------------------------
    'GoTo [                                         5   ] //Platinum Update Struct
    '---------------------------------------------------------------------
    Protected m_intTotalConectedDevices As Short
    ''' <summary>
    ''' Holds one table row. Its cells are keyed by column number and built from the shared
    ''' templates.
    ''' </summary>
    Protected Class RowLayout
        Public mRowColumnsData As Dictionary(Of Short, ColumnTemplate)
        Public mlistRawGroupsLayout As Dictionary(Of String, Short)
        Public mlistRawParsedGroupsLayout As Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()
        Public mColumnData As ColumnTemplate

        ''' <summary>
        ''' Holds a reference to the shared template dictionary, not a copy of it.
        ''' </summary>
        Private mlistDevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate)

        ''' <summary>
        ''' Maps each column type to the device name of the first template added for it.
        ''' GetDeviceGroupData uses it to find the group's entry in mlistRawGroupsLayout.
        ''' </summary>
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)
        Public Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate))
            mlistRawGroupsLayout = New Dictionary(Of String, Short)
            mlistRawParsedGroupsLayout = New Dictionary(Of String, Byte())
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Short, ColumnTemplate)
        End Sub
        ''' <summary>
        ''' Negative IDs are matched by column type and other IDs by device ID, taking the first
        ''' template that matches. If no template matches, the value is dropped. For example,
        ''' AddColumn(DAY, 3) finds the DAY template at column 0 and stores a new cell with column 0
        ''' and value 3.
        ''' </summary>
        Public Sub AddColumn(ByVal DeviceID As Integer, ByVal RawData As Object)
            Dim structColumnTemplate As ColumnTemplate
            Dim enumColumnType As COLUMN_TYPE
            'connected device write
            'not connected device undefine ID
            If (DeviceID < 0 Or DeviceID = -1) Then
                ' Compares the numeric value of the enum field with the integer ID.
                structColumnTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) (x.mColumnType = DeviceID))
            Else
                structColumnTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) (x.mDeviceID = DeviceID))
            End If

            If (Not IsNothing(structColumnTemplate)) Then
                enumColumnType = structColumnTemplate.mColumnType
                If (Not mColumnTypeGroupName.ContainsKey(enumColumnType)) Then
                    mColumnTypeGroupName.Add(enumColumnType, structColumnTemplate.mDeviceName)
                End If

                mColumnData = New ColumnTemplate
                mColumnData.mColumnNumber = structColumnTemplate.mColumnNumber
                mColumnData.mColumnType = enumColumnType
                mColumnData.mDeviceName = structColumnTemplate.mDeviceName
                mColumnData.mFormat = structColumnTemplate.mFormat
                mColumnData.mDeviceID = DeviceID
                mColumnData.mValue = RawData

                ' Add throws when two IDs resolve to the same column, such as the same device ID
                ' twice in one row. The exception reaches CopyDataForReceive's catch, and that row
                ' is then not stored.
                mRowColumnsData.Add(structColumnTemplate.mColumnNumber, mColumnData)

            End If
        End Sub
        ''' <summary>
        ''' Finds the cell by device name and column number, so callers must pass the group name
        ''' exactly as configured, such as "DAY". If no cell matches, mColumnData is Nothing and
        ''' reading mValue throws NullReferenceException.
        ''' </summary>
        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Short) As Object
            mColumnData = mRowColumnsData.Values.FirstOrDefault(Function(x As ColumnTemplate) (x.mDeviceName = DeviceName And x.mColumnNumber = ColumnNumber))
            Return mColumnData.mValue
        End Function

        ''' <summary>
        ''' WATER, FEED, AUGER and LIGHT return the stored Short for the group, or 0 if no column of
        ''' that type was added. SILO returns a list of cell values in dictionary order.
        ''' LIGHT_DIMMER returns a map from device number to value. If SILO or LIGHT_DIMMER has no
        ''' cells, and for any other type, the result is Nothing.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE) As Object
            Dim datGroupData As Object = Nothing
            Select Case (columnType)
                Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.AUGER, COLUMN_TYPE.LIGHT
                    datGroupData = 0
                    If (mColumnTypeGroupName.ContainsKey(columnType)) Then
                        ' If the group name is known but has no key in mlistRawGroupsLayout, this
                        ' indexer throws KeyNotFoundException.
                        datGroupData = mlistRawGroupsLayout(mColumnTypeGroupName(columnType))
                    End If
                Case COLUMN_TYPE.SILO
                    Dim lisStructColumnTemplate As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x As ColumnTemplate) (x.mColumnType = columnType)).ToList

                    If (lisStructColumnTemplate.Count > 0) Then
                        ' datGroupData is declared as Object, so this Add and the one below are
                        ' resolved at run time.
                        datGroupData = New List(Of Object)
                        For r = 0 To lisStructColumnTemplate.Count - 1
                            datGroupData.Add(lisStructColumnTemplate(r).mValue)
                        Next
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER
                    Dim lisStructColumnTemplate As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x As ColumnTemplate) (x.mColumnType = columnType)).ToList

                    If (lisStructColumnTemplate.Count > 0) Then
                        datGroupData = New Dictionary(Of Short, Byte)
                        For r = 0 To lisStructColumnTemplate.Count - 1
                            datGroupData.Add(lisStructColumnTemplate(r).mDeviceNumber, lisStructColumnTemplate(r).mValue)
                        Next
                    End If
            End Select
            Return datGroupData
        End Function
        ''' <summary>
        ''' The same object is changed and re-added under the same key, which gives the same result
        ''' as setting mValue in place. A missing column number throws KeyNotFoundException at the
        ''' first lookup.
        ''' </summary>
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Short, ByVal value As Object)
            mColumnData = mRowColumnsData(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub
    End Class

    ''' <summary>
    ''' Time formats are custom numeric patterns. For example, 1230 with "{0:00:00}" shows as
    ''' "12:30", and 123045 with "{0:00:00:00}" shows as "12:30:45". Only WaterAndFeedVer24 on the
    ''' three Pro types with FeedByQuantity 0 gets the seconds format, which matches its use of
    ''' FromNumToTimesecNew in CopyDataForReceive.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case (m_enumPlatinumType)
            Case ControllerType.ePLATINUM_PRO, ControllerType.ePLATINUM_PRO_T, ControllerType.ePLATINUM_PRO_E
                ' Branches on the runtime class name, so a subclass with a different name takes
                ' the other path.
                If (Me.GetType.Name = "WaterAndFeedVer24") Then
                    If (m_objProgramSetup.FeedByQuantity <> 0) Then
                        ' These Add calls throw ArgumentException if the keys already exist, so
                        ' this setup can run only once per instance.
                        m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00}")
                        m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00}")
                    Else
                        m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00:00}")
                        m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00:00}")
                    End If
                Else
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00}")
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00}")
                End If
            Case Else
                m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00}")
                m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00}")
        End Select

    End Sub
    '---------------------------------------------------------------------
    'Platinum Create Column Templates Array
    '---------------------------------------------------------------------

    Protected Sub CreateColumnsTemplates()
        ' Numbers SILO columns in order: the first SILO entry gets device number 1, the second
        ' gets 2, and so on. Each number is also used to derive that column's device ID.
        Dim byteDimerCoilsCounter As Byte = 1

        ' Column numbering restarts at 0, but m_listColumnTemplate is not cleared here, so it must
        ' be empty or the Add calls below throw on duplicate keys.
        m_intTableTotalColumns = 0

        For r As Integer = 0 To m_listStrTableDevicesGroup.Count - 1
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(r)
            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(r))

            '---------------------------------------------------------------------
            'Case Time Coil
            '---------------------------------------------------------------------
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(r)
            ' Marks day, time and lux columns, which belong to no numbered device.
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroup(r)

                ' Fixed columns always take the next column number, in the order they appear in
                ' the group list.
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME, COLUMN_TYPE.TO_TIME
                    m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                    m_intTableTotalColumns += 1

                Case COLUMN_TYPE.LUX
                    ' The lux column exists only when all three conditions hold: memory version 27
                    ' or later, a connected lux sensor, and one of the two light tables.
                    ' CopyDataForReceive and CopyDataForTransmit test the same conditions, so
                    ' column positions stay aligned. When they fail, no column number is used up.
                    If (MemoryVersion >= 27) Then
                        If (m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.eTOI_AI) = True) Then
                            If (Me.GetType.Name = "LightForFeedDaysVer24" Or Me.GetType.Name = "LightForNoFeedDaysVer24") Then
                                m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                                m_intTableTotalColumns += 1
                            End If
                        End If
                    End If

                Case COLUMN_TYPE.SILO
                    ' Silo columns are created only when feeding by quantity; otherwise the entry
                    ' adds no column.
                    If (m_objProgramSetup.FeedByQuantity <> 0) Then
                        ' Replaces the template built above with a fresh one that carries a device
                        ' number and device ID.
                        m_structColumnTemplate = New ColumnTemplate
                        m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(r)
                        m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
                        m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(r))
                        m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(r)
                        m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_structColumnTemplate.mDeviceName, CShort(byteDimerCoilsCounter))
                        m_structColumnTemplate.mDeviceNumber = CShort(byteDimerCoilsCounter)

                        m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                        m_intTableTotalColumns += 1
                        byteDimerCoilsCounter += 1
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER
                    ' Creates one column per connected device, from the configured card kind plus
                    ' eCK_URI cards, sorted ascending. For example, numbers [3, 1] plus URI [2]
                    ' give columns for devices 1, 2 and 3 in that order.
                    If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(r), m_listenumTableGroupsTypeOfIO(r)) = True) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(r), m_listenumTableGroupsCardsKind(r), True)
                        m_listGroupConnectedDevices.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(r), CARD_KIND.eCK_URI, True))
                        m_listGroupConnectedDevices.Sort()
                        For Each deviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(r)
                            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(r))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(r)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, deviceNumber, m_listenumTableGroupsTypeOfIO(r))
                            m_structColumnTemplate.mDeviceNumber = deviceNumber
                            m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If

                Case Else
                    ' Creates one column per connected device in the order GroupDevicesNumbers
                    ' returns them, without sorting.
                    If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(r), m_listenumTableGroupsTypeOfIO(r)) = True) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(r), m_listenumTableGroupsCardsKind(r), True)
                        For Each deviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(r)
                            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(r))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(r)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, deviceNumber, m_listenumTableGroupsTypeOfIO(r))
                            m_structColumnTemplate.mDeviceNumber = deviceNumber
                            m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Returns an empty string when any Water, Feed or Auger output is connected; otherwise it
    ''' returns the message key to show instead of the table.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Water", TypeOfIO.eTOI_OUT) = True Or _
            m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Feed", TypeOfIO.eTOI_OUT) = True Or _
            m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Auger", TypeOfIO.eTOI_OUT) = True) Then
            Return (String.Empty)
        Else
            Return ("PP_Message_WaterAndFeed")
        End If
    End Function
    ''' <summary>
    ''' Only the row count is fixed here. The column count comes from CreateColumnsTemplates.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub

    '---------------------------------------------------------------------
    'Platinum Prepare MDT
    '---------------------------------------------------------------------
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' Drops the LUX_No_Feed row when the memory version supports lux but no lux sensor is
        ' connected.
        If (MemoryVersion >= 27) Then
            If (m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.eTOI_AI) = False) Then
                Me.RemoveRowMDTByFieldName("LUX_No_Feed")
            End If
        End If
        Return (Me.AddDevicesRowsToMDT(TypeOfIO.eTOI_OUT))

    End Function


    '---------------------------------------------------------------------
    'Platinum Convert Data From Structure To Data Table
    '---------------------------------------------------------------------

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Each row is handled inside its own Try, so a row missing from m_listRowsData, for
        ' example after a failed receive, is logged and skipped while the other rows still
        ' display. Column indexes with no cell in the row are left empty in the grid.
        Dim iIndexColumm As Integer
        Dim lRow As Integer
        For lRow = 0 To TABLE_TOTAL_ROWS - 1
            Try
                m_structRowLayout = m_listRowsData(CShort(lRow))

                For iIndexColumm = 0 To m_intTableTotalColumns - 1
                    If (m_structRowLayout.mRowColumnsData.ContainsKey(CShort(iIndexColumm))) Then
                        m_structColumnTemplate = m_structRowLayout.mRowColumnsData(CShort(iIndexColumm))
                        If (m_structColumnTemplate.mColumnType = COLUMN_TYPE.SILO) Then

                            ' Silo values are stored in transmit units and converted with
                            ' WeightToView for display; UpdateStruct applies the reverse
                            ' conversion.
                            dg_table.AddData(WeightToView(CSng(m_structColumnTemplate.mValue), False), lRow, iIndexColumm)

                        Else
                            dg_table.AddData(m_structColumnTemplate.mValue, lRow, iIndexColumm)
                        End If
                    End If

                Next
            Catch ex As Exception
                Utilities.WriteErrorToFile("WaterFeedLightBaseClassVer24", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            End Try
        Next
        ' Runs once after all rows, whether or not any row failed.
        UpdateHelpArray(dg_table)
    End Sub



    '---------------------------------------------------------------------
    'Platinum Copy Data For Recive
    '---------------------------------------------------------------------

    Protected Overrides Sub CopyDataForReceive()

        ' Reading starts at position 1 of conv_buf. Every field goes through the same m_intIndex,
        ' so the order of reads here defines the buffer layout that CopyDataForTransmit must
        ' reproduce.
        m_intIndex = 1
        For r As Integer = 0 To TABLE_TOTAL_ROWS - 1
            ' Each row gets a new RowLayout that shares the template dictionary.
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            m_listDevicesValues = New List(Of Single)
            Try

                ' Day, start and end are always read, even when the end time gets no column, so
                ' later fields stay aligned.
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.eFromControllerToDataGrid, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.eFromControllerToDataGrid, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.eFromControllerToDataGrid, m_intIndex)

                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, m_structDeviceData.Day)

                Select Case (m_enumPlatinumType)
                    Case ControllerType.ePLATINUM_PRO, ControllerType.ePLATINUM_PRO_T, ControllerType.ePLATINUM_PRO_E
                        If (m_objProgramSetup.FeedByQuantity <> 0) Then
                            ' The time conversion is chosen under the same conditions as the
                            ' display formats in InitializeTable.
                            m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTime(m_structDeviceData.StartTime))
                        Else
                            If (Me.GetType.Name = "WaterAndFeedVer24") Then
                                m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTimesecNew(m_structDeviceData.StartTime))
                            Else
                                m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTime(m_structDeviceData.StartTime))
                            End If

                        End If
                    Case Else
                        m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTime(m_structDeviceData.StartTime))
                End Select
                ' The end time becomes a column only when feeding by quantity and the class is
                ' none of the three named tables; the value was read above either way.
                If (m_objProgramSetup.FeedByQuantity <> 0) Then
                    If (Me.GetType.Name <> "LightForFeedDaysVer24" And Me.GetType.Name <> "LightForNoFeedDaysVer24" And Me.GetType.Name <> "WaterAndFeedVer24") Then
                        m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, Utilities.FromNumToTime(m_structDeviceData.EndTime))
                    End If
                End If

                If (MemoryVersion >= 27) Then
                    ' The lux byte is read whenever the memory version is 27 or later, even when
                    ' no lux column is added, to keep the buffer aligned.
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.Lux, DataDirection.eFromControllerToDataGrid, m_intIndex)
                    If (m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.eTOI_AI) = True) Then
                        If (Me.GetType.Name = "LightForFeedDaysVer24" Or Me.GetType.Name = "LightForNoFeedDaysVer24") Then
                            m_structRowLayout.AddColumn(COLUMN_TYPE.LUX, m_structDeviceData.Lux)
                        End If
                    End If
                End If

                ' Each pair is matched to its column by device ID in AddColumn. A pair whose ID
                ' has no template, such as a disconnected device, is read and dropped.
                For device As Integer = 1 To m_intTotalConectedDevices
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.eFromControllerToDataGrid, m_intIndex)
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.eFromControllerToDataGrid, m_intIndex)
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)

                Next

                ' Reached only if the whole row parsed without an exception, so a failed row is
                ' left out of m_listRowsData.
                m_listRowsData.Add(CShort(r), m_structRowLayout)

            Catch ex As Exception
                Utilities.WriteErrorToFile("WaterFeedLightBaseClassVer24", "CopyDataForReceive", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            End Try
        Next

    End Sub


    '---------------------------------------------------------------------
    'Platinum Copy Data For Transmit
    '---------------------------------------------------------------------

    Protected Overrides Sub CopyDataForTransmit()

        ' Holds the last fixed column before the device columns; device n is read from column
        ' intDataNotEmpty + n. It starts at 1, for day at 0 and start at 1, so device 1 is at
        ' column 2. With a lux column at 2 it becomes 2, and device 1 moves to column 3.
        Dim intDataNotEmpty As Short = 1

        m_intIndex = 1
        ' Only the increment carries into the loop. EndTime is set again for every row below. The
        ' TO_TIME column exists under the same condition as in CopyDataForReceive.
        If (m_objProgramSetup.FeedByQuantity <> 0) And (Me.GetType.Name <> "LightForFeedDaysVer24" And Me.GetType.Name <> "LightForNoFeedDaysVer24" And Me.GetType.Name <> "WaterAndFeedVer24") Then
            m_structDeviceData.EndTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn))))
            intDataNotEmpty += 1
        End If
        For r As Integer = 0 To TABLE_TOTAL_ROWS - 1

            m_structRowLayout = m_listRowsData(CShort(r))
            ' Looks the cell up by the group name "DAY", so the configured group names must be
            ' exactly these strings.
            m_structDeviceData.Day = CShort(m_structRowLayout.GetColumsData("DAY", 0))

            Select Case (m_enumPlatinumType)
                Case ControllerType.ePLATINUM_PRO, ControllerType.ePLATINUM_PRO_T, ControllerType.ePLATINUM_PRO_E
                    If (m_objProgramSetup.FeedByQuantity <> 0) Then
                        m_structDeviceData.StartTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))))
                    Else
                        If (Me.GetType.Name = "WaterAndFeedVer24") Then
                            m_structDeviceData.StartTime = CInt(Utilities.FromTimeHHMMSS_ToNumNew(CStr(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))))
                        Else
                            m_structDeviceData.StartTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))))
                        End If

                    End If
                Case Else
                    m_structDeviceData.StartTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))))

            End Select
            If (m_objProgramSetup.FeedByQuantity <> 0) Then
                ' Tables with command IDs 206 and 207 send an end time of 0 even when feeding by
                ' quantity; other tables read TO_TIME from column 2.
                If (m_intTableCommandID <> CType(206, Short)) _
                   And (m_intTableCommandID <> CType(207, Short)) Then
                    m_structDeviceData.EndTime = CInt(Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", 2))))
                Else
                    m_structDeviceData.EndTime = 0
                End If
            Else
                m_structDeviceData.EndTime = 0

            End If
            ' Writes in the same order CopyDataForReceive reads: day, start, end, optional lux,
            ' then the device pairs.
            Utilities.ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.eFromDataGridToController, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.eFromDataGridToController, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.eFromDataGridToController, m_intIndex)
            If (MemoryVersion >= 27) Then
                If (m_objDevicesGroupsManager.IsDeviceConnected("LightSensorLux", TypeOfIO.eTOI_AI) = True) Then
                    If (Me.GetType.Name = "LightForFeedDaysVer24" Or Me.GetType.Name = "LightForNoFeedDaysVer24") Then
                        m_structDeviceData.Lux = CByte(m_structRowLayout.GetColumsData("LUX", 2))
                        intDataNotEmpty = 2
                    End If
                End If
                ' Written whenever the memory version is 27 or later, matching the unconditional
                ' read on receive.
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.Lux, DataDirection.eFromDataGridToController, m_intIndex)
            End If

            For nDeviceNumOnRow As Integer = 1 To m_intTotalConectedDevices
                ' Assumes device columns follow the fixed columns without gaps. A missing column
                ' throws KeyNotFoundException, which is not caught in this method.
                m_structDeviceData.Value = CShort(m_structRowLayout.mRowColumnsData(CShort(intDataNotEmpty + nDeviceNumOnRow)).mValue)
                m_structDeviceData.DeviceInfo = m_structRowLayout.mRowColumnsData(CShort(intDataNotEmpty + nDeviceNumOnRow)).mDeviceID
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.eFromDataGridToController, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.eFromDataGridToController, m_intIndex)

            Next

        Next

    End Sub



    '---------------------------------------------------------------------
    'Platinum Update Struct
    '---------------------------------------------------------------------

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Copies every grid cell into the matching row cell, converting silo values back with
        ' WeightToTransmit. On any exception the error is logged and AbortTransmit is set to True,
        ' but cells updated before the failure keep their new values.
        Try
            'Update future struct with data from the datagrid
            For iIndexColumm As Integer = 0 To m_intTableTotalColumns - 1
                For iIndexRow As Integer = 0 To m_intTableTotalRows - 1
                    Dim val As Object = dg_table(iIndexRow, iIndexColumm, -1)

                    If (m_listRowsData(CShort(iIndexRow)).mRowColumnsData(CShort(iIndexColumm)).mColumnType = COLUMN_TYPE.SILO) Then
                        m_listRowsData(CShort(iIndexRow)).UpdateColumnValue(CShort(iIndexColumm), WeightToTransmit(CSng(val)))
                    Else
                        m_listRowsData(CShort(iIndexRow)).UpdateColumnValue(CShort(iIndexColumm), val)
                    End If
                Next
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("Device", "UpdateStruct", 0, 0, ex.Message, 0, False)
            AbortTransmit = True
        End Try
    End Sub

End Class
