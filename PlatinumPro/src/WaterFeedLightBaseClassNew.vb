' Maps a controller's schedule table into editable grid rows and back. The table has fixed day and
' time columns, plus one column per connected water, feed, auger, light, dimmer or silo device.
' CreateColumnsTemplates must run first, because the RowLayout objects built in CopyDataForReceive
' resolve each incoming value against m_listColumnTemplate. Received rows then go to the grid
' through ConvertDataFromStructureToDataTable, and UpdateStruct writes grid edits back into the
' same rows. CopyDataForTransmit serializes them in the same order that CopyDataForReceive reads
' them: day, start time, end time, then a device-info/value pair per connected device.
Imports DalnoMex
Imports System.Windows.Forms
Imports System.Linq
Public Class WaterFeedLightBaseClassNew
    Inherits cPlatinumProTable

#Region "Declarations"
#Region "Enums"


    ' Column types
    Protected Enum COLUMN_TYPE As Short
        ''' <summary>
        ''' Non-device columns have negative values so that RowLayout.AddColumn can tell a column
        ''' type (negative) from a device ID (zero or more) in its one integer argument.
        ''' </summary>
        DAY = -3
        FROM_TIME = -2
        TO_TIME = -1
        WATER = 0
        FEED = 1
        AUGER = 2
        LIGHT = 3
        SILO = 4
        LIGHT_DIMMER = 5
        ' Column types that WaterFeedLightSharedNew adds: negative, as the other column types.
        TEXT = -4
        TITLE = -5
        TIME = -6
    End Enum


#End Region
#Region "Constants"

    ' Total devices that can be displayed
    Protected Const TABLE_TOTAL_ROWS As Short = 50


    ''' <summary>
    ''' This and FROM_TIME_COLUMN equal the column numbers CreateColumnsTemplates assigns only when
    ''' the DAY and FROM_TIME groups come first in the group lists.
    ''' </summary>
    Protected Const DAY_COLUMN As Byte = 0

    Protected Const FROM_TIME_COLUMN As Byte = 1
    ''' <summary>
    ''' Used as the TO_TIME column number in CopyDataForTransmit; it is not set in this class.
    ''' </summary>
    Protected m_intEndTimeColumn As Byte
#End Region

#Region "Variables"

    ' Column layout raed from controller- one structure per column
    Protected m_structColumnTemplate As ColumnTemplate

    ' Column layout for entire table
    Protected m_listColumnTemplate As Dictionary(Of Short, ColumnTemplate)

    ' Row data from controller- one struct per row
    Protected m_listRowsData As Dictionary(Of Short, RowLayout)
    ' A strucure that holds all basic layout for a row
    Protected m_structRowLayout As RowLayout


    ' Map of device number to device index
    Protected m_enumDeviceByColumn As SortedList(Of Short, UInt32)

    ' Total connected devices
    Protected m_intTableTotalDevices As Short

    Protected m_listTableConnectedDevices As Dictionary(Of String, List(Of Short))
    ''' <summary>
    ''' Scratch list, overwritten for each device group while CreateColumnsTemplates runs.
    ''' </summary>
    Protected m_listGroupConnectedDevices As List(Of Short)

    ' Texts and types of all header devices
    Protected m_listStrTableDevicesGroup As List(Of String)
    ''' <summary>
    ''' These lists run parallel to m_listStrTableDevicesGroup: index N in each describes the same
    ''' device group.
    ''' </summary>
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)

    'recieve/transmit index
    Protected m_intIndex As Short

    ' All devices' values with dynamic type
    Protected m_listDevicesValues
    ''' <summary>
    ''' Format string per column type; CreateColumnsTemplates throws KeyNotFoundException for any
    ''' group type missing here.
    ''' </summary>
    Private m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)
    ''' <summary>
    ''' Holds the fields of one row while it is copied to or from conv_buf.
    ''' </summary>
    Protected m_structDeviceData As structDeviceData

    ' Total connected devices
    Protected m_intTotalConectedDevices As Short

#End Region
#End Region

    'Table column templates
    Protected Sub CreateColumnsTemplates()
        ' Builds one template per fixed column and per connected device, numbered consecutively
        ' from 0, with each key equal to mColumnNumber. m_listColumnTemplate must be empty
        ' beforehand, or Add throws on key 0. For example, groups DAY, FROM_TIME, WATER with
        ' devices 1 and 3 connected give columns 0..3 and m_intTableTotalColumns = 4.
        m_intTableTotalColumns = 0
        ' Silo device numbers count 1, 2, ... across all silo groups, unlike other groups, which
        ' take their numbers from the devices manager.
        Dim m_intDeviceNumber As Byte = 1

        For iDeviceGroup As Integer = 0 To m_listStrTableDevicesGroup.Count - 1
            m_structColumnTemplate = New ColumnTemplate()
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(iDeviceGroup)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(iDeviceGroup))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup.Item(iDeviceGroup)
            ' Marks fixed columns; device branches below overwrite it or rebuild the template.
            m_structColumnTemplate.mDeviceNumber = -1
            'assign dta TimerStart, TimerEnd to all relevent deivces according
            'to column_type (which is only relevent for entryboxes with time 
            'or silos with pound)
            Select Case m_listenumTableDevicesGroup(iDeviceGroup)
                ' Day and time columns always get exactly one column each, with no device ID.
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME, COLUMN_TYPE.TO_TIME
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_intTableTotalColumns += 1
                Case COLUMN_TYPE.SILO
                    ' Silo columns exist only when feeding is by quantity; otherwise the silo
                    ' group adds no column and no device number is consumed.
                    If m_objProgramSetup.FeedByQuantity Then
                        m_structColumnTemplate = New ColumnTemplate()
                        m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(iDeviceGroup)
                        m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                        m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(iDeviceGroup))
                        m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup.Item(iDeviceGroup)
                        ' The silo device ID is derived from the group name and the running silo
                        ' counter, as a Mega output.
                        m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_structColumnTemplate.mDeviceName, m_intDeviceNumber, DeviceIOType.Mega_Output)
                        m_structColumnTemplate.mDeviceNumber = m_intDeviceNumber
                        m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)

                        ' Advance to next column
                        m_intTableTotalColumns += 1
                        m_intDeviceNumber += 1
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER
                    ' A dimmer group with no connected device adds no column.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup.Item(iDeviceGroup), m_listenumTableGroupsTypeOfIO(iDeviceGroup)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup.Item(iDeviceGroup), m_listenumTableGroupsCardsKind(iDeviceGroup), True)
                        ' Dimmer devices can sit on the group's own card kind and on extension
                        ' output cards, so both sets are merged.
                        m_listGroupConnectedDevices.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup.Item(iDeviceGroup), CARD_KIND.CODE_EXTOUTCARD, True))
                        ' Need to reorder list
                        m_listGroupConnectedDevices.Sort()
                        For Each iDeviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate()
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(iDeviceGroup)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(iDeviceGroup))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup.Item(iDeviceGroup)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, iDeviceNumber, m_listenumTableGroupsTypeOfIO(iDeviceGroup))
                            m_structColumnTemplate.mDeviceNumber = iDeviceNumber
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)

                            ' Advance to next column
                            m_intTableTotalColumns += 1
                        Next
                    End If

                Case Else
                    ' Water, feed, auger, light and any other non-negative type get one column per
                    ' connected device, in the order the devices manager returns them.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup.Item(iDeviceGroup), m_listenumTableGroupsTypeOfIO(iDeviceGroup)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup.Item(iDeviceGroup), m_listenumTableGroupsCardsKind(iDeviceGroup), True)
                        For Each iDeviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate()
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(iDeviceGroup)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(iDeviceGroup))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup.Item(iDeviceGroup)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, iDeviceNumber, m_listenumTableGroupsTypeOfIO(iDeviceGroup))
                            m_structColumnTemplate.mDeviceNumber = iDeviceNumber
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)

                            ' Advance to next column
                            m_intTableTotalColumns += 1
                        Next
                    End If

            End Select
        Next
    End Sub

    '================================================== Table Management

    Public Overrides Function TableMenuCanBeDisplay() As String
        '*This should check the condition under which this table
        '*menu should apear
        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Water", TypeOfIO.Mega_Output) Or
                m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Feed", TypeOfIO.Mega_Output) Or
                m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Auger", TypeOfIO.Mega_Output)) Then Return String.Empty
        ' An empty string means the menu may appear, which happens when any water, feed or auger
        ' Mega output is connected. Because Or does not short-circuit, all three groups are
        ' queried.
        Return "PP_Message_WaterAndFeed"
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The row count is fixed at 50, matching the loop bounds in CopyDataForReceive and
        ' CopyDataForTransmit.
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub

    'MDT fields
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' Language and web flag are not used; only Mega output device rows are added.
        Return MyBase.AddDevicesRowsToMDT(TypeOfIO.Mega_Output)
    End Function

    'Copy self-structure (m_tableList) values to the datagridview table
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Row keys are 0..Count-1, as CopyDataForReceive adds them.
        For Row As Integer = 0 To m_listRowsData.Count - 1
            Try
                ' Copy strucure to data grid
                m_structRowLayout = m_listRowsData.Item(Row)
                For Column As Integer = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    ' A row may lack a column number, for example when no TO_TIME value was added,
                    ' so missing keys are skipped instead of throwing.
                    If (m_structRowLayout.mRowColumnsData.ContainsKey(Column)) Then
                        m_structColumnTemplate = m_structRowLayout.mRowColumnsData.Item(Column)
                        If (m_structColumnTemplate.mColumnType = COLUMN_TYPE.SILO) Then
                            ' Silo values are stored in transmit units and converted for display
                            ' here; UpdateStruct converts them back with WeightToTransmit.
                            dg_table.AddData(WeightToView(m_structColumnTemplate.mValue), Row, Column)
                        Else
                            dg_table.AddData(m_structColumnTemplate.mValue, Row, Column)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' A failing row is logged and skipped, so the remaining rows are still copied.
                WriteErrorToFile("WaterFeedLightBaseClassNew", "ConvertDataFromStructureToDataTable", CType(m_intControllerID, Byte), CType(m_intTableCommandID, Integer), ex.ToString)
            End Try
        Next
        UpdateHelpArray(dg_table)
    End Sub

    'Copy data from received data buffer to self-structure (m_tableList) 
    Protected Overrides Sub CopyDataForReceive()
        Dim i As Integer
        ' m_intIndex is the buffer cursor handed to every ElementConverterA call. It starts at 1
        ' and is not reset between rows, so the rows are read back to back.
        m_intIndex = 1
        For iRowIndex As Integer = 0 To TABLE_TOTAL_ROWS - 1
            ' Every row shares the table's column templates to map values to column numbers.
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            m_listDevicesValues = New List(Of Single)
            Try
                ' Copy general data to struct
                ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.TransmitData, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.TransmitData, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.TransmitData, m_intIndex)
                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, m_structDeviceData.Day)
                m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, FromNumToTime(m_structDeviceData.StartTime))
                ' Only send for
                If (m_objProgramSetup.FeedByQuantity = 1 AndAlso (Me.GetType().Name <> "LightForFeedDaysNew" And Me.GetType().Name <> "LightForNoFeedDaysNew" And Me.GetType().Name <> "WaterAndFeedNew")) Then
                    m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, FromNumToTime(m_structDeviceData.EndTime))
                End If
                ' Devices data start
                For i = 1 To m_intTotalConectedDevices
                    ' Copy device info & value from struct
                    ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.TransmitData, m_intIndex)
                    ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.TransmitData, m_intIndex)
                    ' The device info read from the buffer is matched against template device IDs.
                    ' A value whose ID matches no template is dropped.
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)
                Next
                'Add row to the final list
                m_listRowsData.Add(iRowIndex, m_structRowLayout)
            Catch ex As Exception
                ' A failing row is logged and not added; later rows still read from wherever the
                ' cursor stopped.
                WriteErrorToFile("WaterFeedLightBaseClassNew", "CopyDataForReceive", CType(m_intControllerID, Byte), CType(m_intTableCommandID, Integer), ex.ToString)
            End Try
        Next
    End Sub

    'Copy data from self-structure (m_tableList) to the data buffer
    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Integer
        ' Device columns start after DAY (0) and FROM_TIME (1), so device i is at key 1 + i, for
        ' example device 1 at column 2.
        Dim iColumnIndex As Short = 1
        m_intIndex = 1 'May be changed !!
        ' end time present, under the same condition as in CopyDataForReceive
        If (m_objProgramSetup.FeedByQuantity = 1 AndAlso (Me.GetType().Name <> "LightForFeedDaysNew" And Me.GetType().Name <> "LightForNoFeedDaysNew" And Me.GetType().Name <> "WaterAndFeedNew")) Then
            ' Reads the TO_TIME value of whatever row m_structRowLayout holds before the loop; the
            ' loop overwrites EndTime per row. The lasting effect is shifting devices one column
            ' right, so device 1 is at column 3.
            m_structDeviceData.EndTime = FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn)))
            iColumnIndex += 1
        End If

        For iRowIndex As Integer = 0 To TABLE_TOTAL_ROWS - 1 'rows
            ' Start row
            m_structRowLayout = m_listRowsData.Item(iRowIndex)
            ' Copy common data
            m_structDeviceData.Day = CType(m_structRowLayout.GetColumsData("DAY", DAY_COLUMN), Short) ' Real number
            ' Start time
            m_structDeviceData.StartTime = FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN)))
            ' End time is taken from the grid only when TO_TIME exists; otherwise 0 is sent so
            ' every row keeps the same three leading fields.
            If (m_objProgramSetup.FeedByQuantity = 1) Then
                If (Me.GetType().Name <> "LightForFeedDaysNew" And Me.GetType().Name <> "LightForNoFeedDaysNew" And Me.GetType().Name <> "WaterAndFeedNew") Then
                    ' End time
                    m_structDeviceData.EndTime = FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn)))
                Else
                    ' These tables still send an end time of 0 so the row keeps its fixed
                    ' layout.
                    m_structDeviceData.EndTime = 0
                End If
            Else
                ' Do not update time not in use
                m_structDeviceData.EndTime = 0
            End If

            ' Copy common data
            ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.ReceiveData, m_intIndex)
            ' The write order mirrors the read order in CopyDataForReceive, and m_intIndex is
            ' again the running cursor.
            ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.ReceiveData, m_intIndex)
            ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.ReceiveData, m_intIndex)
            ' Devices Data - save only data used, stop after last connected device 
            For i = 1 To m_intTotalConectedDevices
                ' Column [iColumnIndex + i] = Matrix [iRowIndex,i + iColumnIndex -1]
                m_structDeviceData.Value = CType(m_structRowLayout.mRowColumnsData.Item(iColumnIndex + i).mValue, Short)
                m_structDeviceData.DeviceInfo = m_structRowLayout.mRowColumnsData.Item(iColumnIndex + i).mDeviceID
                ' Device info goes before value, the same pair order CopyDataForReceive reads.
                ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.ReceiveData, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.ReceiveData, m_intIndex)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies every grid cell back into m_listRowsData, column by column. Any exception, such as a
    ''' row lacking a column number, is logged and sets AbortTransmit. Cells processed before the
    ''' exception keep their new values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim Column, Row As Integer
        Try

            For Column = 0 To m_intTableTotalColumns - 1
                For Row = 0 To m_intTableTotalRows - 1
                    ' The third argument -1 is passed unchanged to datagridTable.Item.
                    Dim GetDoneValue As Object = dg_table.Item(Row, Column, -1)
                    ' Silo cells are converted from display weight to transmit units before
                    ' storage.
                    If (m_listRowsData(Row).mRowColumnsData(Column).mColumnType = COLUMN_TYPE.SILO) Then
                        m_listRowsData.Item(Row).UpdateColumnValue(Column, WeightToTransmit(GetDoneValue))
                    Else
                        m_listRowsData.Item(Row).UpdateColumnValue(Column, GetDoneValue)
                    End If
                Next
            Next
        Catch ex As Exception
            WriteErrorToFile("Device", "UpdateStruct", 0, 0, ex.Message)
            AbortTransmit = True
        End Try
    End Sub

    ''' <summary>
    ''' Describes one column: its device, type, position and format. Inside a RowLayout it also
    ''' carries that cell's value.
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
            'required default ctor
        End Sub

        ''' <summary>
        ''' Copies name, device number, value, type and column number, but not mDeviceID or mFormat.
        ''' A Nothing source, or one with an empty name, leaves all fields at their defaults.
        ''' </summary>
        Public Sub New(ByVal existObj As ColumnTemplate)
            'copy ctor
            If (Not IsNothing(existObj) AndAlso existObj.mDeviceName <> "") Then
                'valid?
                mDeviceName = existObj.mDeviceName
                mDeviceNumber = existObj.mDeviceNumber
                mValue = existObj.mValue
                mColumnType = existObj.mColumnType
                mColumnNumber = existObj.mColumnNumber
            End If
        End Sub

    End Class
    ''' <summary>
    ''' One table row, whose cells are keyed by column number and located through the shared table
    ''' templates.
    ''' </summary>
    Protected Class RowLayout

        ''' <summary>
        ''' Key is the column number from the matching template, so the keys can skip numbers that
        ''' were never added.
        ''' </summary>
        Public mRowColumnsData As Dictionary(Of Short, ColumnTemplate)
        Public mlistRawGroupsLayout As New Dictionary(Of String, Short)
        Public mlistRawParsedGroupsLayout As New Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()
        Public mColumnData As ColumnTemplate
        ''' <summary>
        ''' Reference to the table's template dictionary, set in the constructor and only read here.
        ''' </summary>
        Private mlistDevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate)

        ''' <summary>
        ''' First device-group name seen for each column type; GetDeviceGroupData uses it to look up
        ''' mlistRawGroupsLayout.
        ''' </summary>
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)
        Public Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate))
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Short, ColumnTemplate)
        End Sub


        ' Add column to the row
        Public Sub AddColumn(ByVal DeviceID As Integer, ByVal RawData As Object)
            'validate column name
            Dim TemplateColumn As ColumnTemplate
            Dim ColumnType As COLUMN_TYPE
            Dim DevID As Integer = DeviceID
            ' A negative ID is a COLUMN_TYPE value. For example, FROM_TIME (-2) finds the first
            ' FROM_TIME template, column 1, and the value is stored under key 1. A non-negative ID
            ' must equal a template's mDeviceID.
            If (DevID) < 0 Then
                ' Look by column type
                TemplateColumn = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mColumnType = DevID)
            Else
                ' Look by column number
                TemplateColumn = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mDeviceID = DevID)
            End If

            ' An ID with no matching template adds nothing and raises no error.
            If (Not IsNothing(TemplateColumn)) Then
                ColumnType = TemplateColumn.mColumnType
                If Not (mColumnTypeGroupName.ContainsKey(ColumnType)) Then
                    mColumnTypeGroupName.Add(ColumnType, TemplateColumn.mDeviceName)
                End If

                mColumnData = New ColumnTemplate()
                mColumnData.mColumnNumber = TemplateColumn.mColumnNumber
                mColumnData.mColumnType = ColumnType
                mColumnData.mDeviceName = TemplateColumn.mDeviceName
                mColumnData.mFormat = TemplateColumn.mFormat
                mColumnData.mDeviceID = DevID
                mColumnData.mValue = RawData
                ' Adding the same column twice to one row throws ArgumentException. Fixed columns
                ' keep their negative type as mDeviceID.
                mRowColumnsData.Add(TemplateColumn.mColumnNumber, mColumnData)
            End If

        End Sub

        ' Return the data for the requested column
        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Short) As Object
            ' Matches on both name and column number, so fixed columns need mDeviceName to equal
            ' the string passed, such as "DAY". With no match, mColumnData is Nothing and reading
            ' mValue throws NullReferenceException.
            mColumnData = mRowColumnsData.Values.FirstOrDefault(Function(x) x.mDeviceName = DeviceName And x.mColumnNumber = ColumnNumber)
            Return mColumnData.mValue
        End Function

        ''' <summary>
        ''' Returns group data in a form that depends on the type. Other types return Nothing.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE) As Object

            Dim GroupData As Object = Nothing
            Select Case columnType
                ' On/off groups yield 0 unless a group name was recorded by AddColumn. In that
                ' case the name must exist in mlistRawGroupsLayout, or Item throws.
                Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.AUGER, COLUMN_TYPE.LIGHT
                    GroupData = 0
                    If (mColumnTypeGroupName.ContainsKey(columnType)) Then
                        GroupData = mlistRawGroupsLayout.Item(mColumnTypeGroupName.Item(columnType))
                    Else

                    End If
                ' Silo values come back as a list in the dictionary's enumeration order, or
                ' Nothing when the row has no silo column.
                Case COLUMN_TYPE.SILO
                    Dim GroupDevices As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList()
                    If (GroupDevices.Count > 0) Then
                        GroupData = New List(Of Object)
                        For iDevice As Integer = 0 To GroupDevices.Count - 1
                            GroupData.Add(GroupDevices.Item(iDevice).mValue)
                        Next
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER
                    Dim GroupDevices As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList()
                    If (GroupDevices.Count > 0) Then
                        ' Maps dimmer device number to value through late binding on an Object; a
                        ' duplicate device number throws ArgumentException.
                        GroupData = New Dictionary(Of Short, Byte)
                        For iDevice As Integer = 0 To GroupDevices.Count - 1
                            GroupData.Add(GroupDevices.Item(iDevice).mDeviceNumber, GroupDevices.Item(iDevice).mValue)
                        Next
                    End If
            End Select
            Return GroupData
        End Function

        ' Update the value of the requested column
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Short, ByVal value As Object)
            ' Throws KeyNotFoundException for a column number the row lacks. The same object is
            ' re-added under the same key with only mValue changed.
            mColumnData = mRowColumnsData.Item(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub
    End Class

    ' Basic device data.
    Public Structure structDeviceData
        ''' <summary>
        ''' Field widths set the wire layout: three Shorts per row header, then an Integer device
        ''' info and a Short value per device.
        ''' </summary>
        Dim Day As Short
        Dim StartTime As Short
        Dim EndTime As Short
        Dim DeviceInfo As Integer
        Dim Value As Short
    End Structure
End Class
