' Holds the controller's nest table as rows, each with a nest time and one ID/value pair per
' connected NestOpen digital input, and converts it between a byte buffer, per-row column
' dictionaries and a grid. InitializeTable sizes a record from the connected device count, inserts
' the NestOpen group at m_intIndex into the parallel group lists, and builds column templates with
' CreateColumnsTemplates, which both copy routines rely on. CopyDataForReceive parses conv_buf
' into RowLayout objects in m_listRowsData. ConvertDataFromStructureToDataTable shows them in the
' grid, UpdateStruct writes edited cells back, and CopyDataForTransmit serialises them in the same
' byte order. NestMode comes first in the buffer and also decides which list of values PrepareMDT
' offers.
Option Explicit On 

Imports SolnoLio
Imports System.Text
Imports DalnoMex


Public Class NestsVer24
    Inherits cPlatinumProTable

#Region "Members"
    ''' <summary>
    ''' First byte of the table buffer. PrepareMDT and FillListOfValues treat 0 as active mode and
    ''' any other value as simulation.
    ''' </summary>
    Private NestMode As Byte
    Private m_intTotalNest As Byte

    ''' <summary>
    ''' The lists and dictionary below are parallel, indexed by group position.
    ''' CreateColumnsTemplates reads entry i of each list together, so an insert into one must be
    ''' matched in all four, as InitializeTable does.
    ''' </summary>
    Protected m_listIntDevicesID As List(Of Integer)
    Private TABLE_TOTAL_ROWS As Integer
    Private m_ListNestCoulmns As Dictionary(Of Int16, Integer)
    Private m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)

    Protected m_structColumnTemplate As ColumnTemplate
    Protected m_listColumnTemplate As Dictionary(Of Int16, ColumnTemplate)
    Protected m_listStrTableDevicesGroup As List(Of String)
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)

    Protected m_listGroupConnectedDevices As List(Of Short)

    Protected m_listRowsData As Dictionary(Of Short, RowLayout)
    Protected m_structRowLayout As RowLayout

    Protected Const ROW_COLUMN As Byte = 0
    Protected Const TIME_COLUMN As Byte = 1

    Protected m_structDeviceData As structDeviceData

    ''' <summary>
    ''' Number of ID/value pairs stored in each row of the buffer, taken from the NestOpen group at
    ''' initialisation.
    ''' </summary>
    Protected m_intTotalConectedDevices As Short

    Protected m_intIndex As Short  'index in list of tables to add this one to dict in SET_DATAGRID


#End Region

#Region "Column template"

    ''' <summary>
    ''' Negative values mark the fixed ROW and TO_TIME columns. RowLayout.AddColumn uses the sign to
    ''' tell a column type from a device ID.
    ''' </summary>
    Protected Enum COLUMN_TYPE As Short
        ROW = -2
        TO_TIME = -1
        NESTOPEN = 0
    End Enum


    Protected Class ColumnTemplate
        ''' <summary>Name of controller device description</summary>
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
        ''' Copies only when the source exists and has a non-empty device name; otherwise every
        ''' field stays at its default. mDeviceID and mFormat are never copied.
        ''' </summary>
        Public Sub New(existObj As ColumnTemplate)
            If existObj IsNot Nothing AndAlso existObj.mDeviceName <> "" Then
                mDeviceName = existObj.mDeviceName
                mDeviceNumber = existObj.mDeviceNumber
                mValue = existObj.mValue
                mColumnType = existObj.mColumnType
                mColumnNumber = existObj.mColumnNumber
            End If
        End Sub

    End Class


    ''' <summary>
    ''' One table row: mRowColumnsData maps a column number to a ColumnTemplate carrying that cell's
    ''' value, resolved against the shared template dictionary passed to the constructor.
    ''' </summary>
    Protected Class RowLayout
        Public mRowColumnsData As Dictionary(Of Short, ColumnTemplate)
        Public mlistRawGroupsLayout As Dictionary(Of String, Short)
        Public mlistRawParsedGroupsLayout As Dictionary(Of String, Byte())

        Public mbyteGroupDevicesLayoutAndValue As Byte()
        Public mColumnData As ColumnTemplate
        Private mlistDevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate)
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)

        ''' <summary>
        ''' Stores the caller's template dictionary by reference, so later changes to
        ''' m_listColumnTemplate are seen by rows already built.
        ''' </summary>
        Public Sub New(DevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate))

            mlistRawGroupsLayout = New Dictionary(Of String, Short)
            mlistRawParsedGroupsLayout = New Dictionary(Of String, Byte())

            mlistDevicesColumnsTemplate = DevicesColumnsTemplate

            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Short, ColumnTemplate)
        End Sub


        ''' <param name="DeviceID">if less than 0 value is column type value else value is device id</param>
        Public Sub AddColumn(DeviceID As Integer, RawData As Object)

            Dim columnType As COLUMN_TYPE
            Dim foundTemplate As ColumnTemplate

            If DeviceID < 0 Then
                ' The column type is matched against the signed DeviceID. For example,
                ' AddColumn(COLUMN_TYPE.TO_TIME, t) passes -1 and finds the TO_TIME template.
                foundTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mColumnType = DeviceID)
            Else
                foundTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mDeviceID = DeviceID)
            End If

            ' When no template matches, the value is silently dropped and the row simply has no
            ' cell for it.
            If Not IsNothing(foundTemplate) Then

                columnType = foundTemplate.mColumnType

                ' Only the first device name seen for each column type is remembered, for
                ' GetDeviceGroupData.
                If Not mColumnTypeGroupName.ContainsKey(columnType) Then
                    mColumnTypeGroupName.Add(columnType, foundTemplate.mDeviceName)
                End If

                mColumnData = New ColumnTemplate
                mColumnData.mColumnNumber = foundTemplate.mColumnNumber
                mColumnData.mColumnType = columnType
                mColumnData.mDeviceName = foundTemplate.mDeviceName
                mColumnData.mFormat = foundTemplate.mFormat
                mColumnData.mDeviceID = DeviceID
                mColumnData.mValue = RawData

                ' Dictionary.Add throws if this column number is already in the row, so each
                ' column may be added once per RowLayout.
                mRowColumnsData.Add(foundTemplate.mColumnNumber, mColumnData)
            End If
        End Sub


        Public Function GetColumsData(DeviceName As String, ColumnNumber As Short) As Object
            ' Both the name and the column number must match. When nothing does, mColumnData is
            ' Nothing and reading mValue throws.
            mColumnData = mRowColumnsData.Values.FirstOrDefault(Function(x) x.mDeviceName = DeviceName And x.mColumnNumber = ColumnNumber)
            Return mColumnData.mValue
        End Function

        ''' <summary>
        ''' Returns 0 unless a column of this type was added. Otherwise it looks up the group name
        ''' in mlistRawGroupsLayout, and Item throws if that name was never stored there.
        ''' </summary>
        Public Function GetDeviceGroupData(columnType As COLUMN_TYPE) As Object
            Dim retval As Object

            retval = Nothing
            retval = 0
            If mColumnTypeGroupName.ContainsKey(columnType) Then
                retval = mlistRawGroupsLayout.Item(mColumnTypeGroupName.Item(columnType))
            End If

            Return retval
        End Function


        ''' <summary>
        ''' Item throws when the column number is absent. The same object is mutated and re-added
        ''' under its key, so other references to it also see the new value.
        ''' </summary>
        Public Sub UpdateColumnValue(ColumnNumber As Short, value As Object)
            mColumnData = mRowColumnsData.Item(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Assigns consecutive column numbers from 0. Example: groups ROW, TO_TIME, NESTOPEN with three
    ''' connected devices give columns 0, 1, then 2, 3, 4 for the devices in the order
    ''' GroupDevicesNumbers returns.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        Dim intTableGroupIndex As Integer
        Dim enumColumnType As COLUMN_TYPE
        Dim shortDeviceNumber As Short

        m_intTableTotalColumns = 0

        ' m_listStrColumnsForamt must hold a format for every column type used, or the lookup
        ' throws. m_listColumnTemplate.Add throws on a column number it already holds.
        For intTableGroupIndex = 0 To m_listStrTableDevicesGroup.Count - 1

            m_structColumnTemplate = New ColumnTemplate()
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intTableGroupIndex)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intTableGroupIndex))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intTableGroupIndex)
            m_structColumnTemplate.mDeviceNumber = -1

            enumColumnType = m_listenumTableDevicesGroup(intTableGroupIndex)

            Select Case enumColumnType

                ' Fixed columns get a single template with device number -1 and no device ID.
                Case COLUMN_TYPE.ROW, COLUMN_TYPE.TO_TIME

                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_intTableTotalColumns += 1

                Case Else

                    ' A device group with no connected device adds no columns at all, so later
                    ' column numbers shift down.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(intTableGroupIndex), m_listenumTableGroupsTypeOfIO(intTableGroupIndex)) Then

                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(intTableGroupIndex), m_listenumTableGroupsCardsKind(intTableGroupIndex), True)

                        For Each shortDeviceNumber In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate()
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intTableGroupIndex)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intTableGroupIndex))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intTableGroupIndex)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, shortDeviceNumber, m_listenumTableGroupsTypeOfIO(intTableGroupIndex))
                            m_structColumnTemplate.mDeviceNumber = shortDeviceNumber
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If
            End Select
        Next
    End Sub
   
    ''' <summary>
    ''' Steps must stay in this order: the base call must run before m_objDevicesGroupsManager is
    ''' used. The group lists must contain NestOpen before CreateColumnsTemplates walks them.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intTotalConectedDevices = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", TypeOfIO.DIGITAL_INPUT)

        m_structDeviceData = New structDeviceData
        ' Record size per row = (DeviceData + DeviceValue) × connected devices + NestTime. If
        ' Sizeof gives 4 for the Int32 and 2 for each Short, three devices give (4+2)×3+2 = 20
        ' bytes.
        m_intRecordSize = (Utilities.Sizeof(m_structDeviceData.DeviceData) + Utilities.Sizeof(m_structDeviceData.DeviceValue)) * m_intTotalConectedDevices
        m_intRecordSize += Utilities.Sizeof(m_structDeviceData.NestTime)

        ' The total adds the single NestMode byte to all rows. With 20-byte records that is
        ' rows×20+1.
        m_intTotalTableDataSize = (TABLE_TOTAL_ROWS * m_intRecordSize) + Utilities.Sizeof(NestMode)

        m_listStrTableDevicesGroup.Insert(m_intIndex, "NestOpen")
        m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.NESTOPEN)
        m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.DIGITAL_INPUT)
        m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.REGULAR_INPUT)

        m_intTableTotalRows = TABLE_TOTAL_ROWS

        ' Cleared because CopyDataForReceive adds rows by index with Dictionary.Add, which throws
        ' on an index already present.
        m_listRowsData.Clear()

        CreateColumnsTemplates()
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim intListRowsColIndex As Integer
        Dim intRowIndex As Integer
        Dim intColumnIndex As Integer

        Const LOW As Byte = 1
        ' Parsing starts at offset 1, and the same offset variable is passed to every conversion.
        ' Reads must follow the buffer layout exactly: NestMode, then for each row NestTime
        ' followed by DeviceData/DeviceValue pairs.
        intListRowsColIndex = LOW

        m_structRowLayout = New RowLayout(m_listColumnTemplate)

        Utilities.ElementConverterA(conv_buf, NestMode, DataDirection.FromByteArrayToElement, intListRowsColIndex)


        For intRowIndex = 0 To TABLE_TOTAL_ROWS - 1

            ' A new RowLayout is built per row; the one created before the loop is discarded.
            m_structRowLayout = New RowLayout(m_listColumnTemplate)

            ' A failure in one row is logged and that row is not added, and the loop carries on
            ' with the next row index.
            Try

                Utilities.ElementConverterA(conv_buf, m_structDeviceData.NestTime, DataDirection.FromByteArrayToElement, intListRowsColIndex)

                m_structRowLayout.AddColumn(COLUMN_TYPE.ROW, intRowIndex + 1)
                m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, Utilities.FromNumToTime(m_structDeviceData.NestTime))

                For intColumnIndex = 1 To m_intTotalConectedDevices
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceData, DataDirection.FromByteArrayToElement, intListRowsColIndex)
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceValue, DataDirection.FromByteArrayToElement, intListRowsColIndex)

                    ' The Int32 read as DeviceData is used as the device ID, so it must match an
                    ' mDeviceID in the templates; otherwise the value is dropped.
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceData, m_structDeviceData.DeviceValue)
                Next

                m_listRowsData.Add(intRowIndex, m_structRowLayout)

            Catch ex As Exception
                Utilities.WriteErrorToFile("Nest Table", "CopyDataForReceive", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Mirrors CopyDataForReceive field for field and in the same order. Every row index from 0
    ''' must be present in m_listRowsData, or the lookup throws.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim intColumnIndex As Integer
        Dim intListRowIndex As Integer
        Dim intDeviceIndex As Integer

        Const LOW As Byte = 1

        intColumnIndex = LOW

        Utilities.ElementConverterA(conv_buf, NestMode, DataDirection.FromElementToByteArray, intColumnIndex)


        For intListRowIndex = 0 To TABLE_TOTAL_ROWS - 1

            m_structRowLayout = m_listRowsData(intListRowIndex)

            ' Relies on the TO_TIME column being named "TO_TIME" in m_listStrTableDevicesGroup and
            ' sitting at column 1.
            m_structDeviceData.NestTime = Utilities.FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", TIME_COLUMN))
            Utilities.ElementConverterA(conv_buf, m_structDeviceData.NestTime, DataDirection.FromElementToByteArray, intColumnIndex)

            For intDeviceIndex = 1 To m_intTotalConectedDevices

                ' Device i (1-based) is read from column i+1 because columns 0 and 1 are ROW and
                ' TO_TIME. For example, the first device is column 2. This assumes the NestOpen
                ' columns follow the two fixed columns directly.
                m_structDeviceData.DeviceData = m_structRowLayout.mRowColumnsData.Item(1 + intDeviceIndex).mDeviceID
                ' mValue is an Object, so it is converted implicitly to Short. After UpdateStruct
                ' it holds whatever the grid cell contained.
                m_structDeviceData.DeviceValue = m_structRowLayout.mRowColumnsData.Item(1 + intDeviceIndex).mValue

                Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceData, DataDirection.FromElementToByteArray, intColumnIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceValue, DataDirection.FromElementToByteArray, intColumnIndex)

            Next
        Next
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Dim row As DataRow

        ' Active mode offers the open-device field only when both NestOpen and NestClose have a
        ' connected input. Simulation needs NestOpen alone. Otherwise the field is removed from
        ' the metadata.
        If NestMode = 0 Then        ' if nest mode is active 
            If Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", TypeOfIO.DIGITAL_INPUT) And Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestClose", TypeOfIO.DIGITAL_INPUT) Then
                row = GetRowMDTByFieldName("NestDevice_NestOpenDevice")
                FillListOfValues(row)
            Else            ' no connected devices
                RemoveRowMDTByFieldName("NestDevice_NestOpenDevice")
            End If
        Else                                       ' if nest mode is simulation 
            If Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", TypeOfIO.DIGITAL_INPUT) Then
                row = GetRowMDTByFieldName("NestDevice_NestOpenDevice")
                FillListOfValues(row)
            Else            ' no connected devices
                RemoveRowMDTByFieldName("NestDevice_NestOpenDevice")
            End If
        End If

        Return AddDevicesRowsToMDT(TypeOfIO.DIGITAL_INPUT)
    End Function

    Public Sub FillListOfValues(ByRef row As DataRow)
        Dim metadataRow As DataRow
        Dim strListOfValues As New System.Text.StringBuilder
        Dim strShortList As New System.Text.StringBuilder
        Dim strLangKeys As String

        metadataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "NestDevice_NestOpenDevice")).FirstOrDefault
        strLangKeys = metadataRow("LangKey").ToString
        Try
            strShortList.AppendFormat("<ListOfValues>")

            ' The long list holds "key:value;" pairs. For example, active mode gives
            ' "LangKey_NONE:0;LangKey_O:1;LangKey_C:2" after the trailing semicolon is trimmed
            ' below.
            If NestMode = 0 Then        ' if nest mode is active 
                ' Create long list of mod values
                strListOfValues.AppendFormat("{0}:{1};", "LangKey_NONE", 0)
                strListOfValues.AppendFormat("{0}:{1};", "LangKey_O", 1)
                strListOfValues.AppendFormat("{0}:{1};", "LangKey_C", 2)
                ' Create short list of mod values
                strShortList.AppendFormat("{0}:{1}:{2}", "LangKey_NONE", "LangKey_O", "LangKey_C")
            Else                ' if nest mode is simulation 
                ' Create long list of mod values
                strListOfValues.AppendFormat("{0}:{1};", "LangKey_Off", 0)
                strListOfValues.AppendFormat("{0}:{1};", "LangKey_On", 1)
                ' Create short list of mod values
                strShortList.AppendFormat("{0}:{1}", "LangKey_Off", "LangKey_On")
            End If

            ' Keeps the LangKey text before its "<ListOfValues>" marker. If the marker is missing,
            ' IndexOf returns -1, Substring throws, and the error is logged while strLangKeys
            ' keeps the full text.
            strLangKeys = strLangKeys.Substring(0, metadataRow.Item("LangKey").IndexOf("<ListOfValues>"))

        Catch ex As Exception
            Utilities.WriteErrorToFile("Nests", "FillListOfValues", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try

        strListOfValues.Remove(strListOfValues.Length - 1, 1)

        metadataRow("ListOfValues") = strListOfValues.ToString

        ' Example: LangKey "Nest<ListOfValues>x" in simulation mode becomes
        ' "Nest<ListOfValues>LangKey_Off:LangKey_On".
        metadataRow("LangKey") = strLangKeys & strShortList.ToString
        metadataRow("MobileLangKey") = strLangKeys & strShortList.ToString
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim intColumnNumber As Integer
        Dim listIndex As Integer

        For listIndex = 0 To m_listRowsData.Count - 1
            Try
                m_structRowLayout = m_listRowsData(listIndex)
                ' Visits column numbers 0 to Count-1. ContainsKey skips a number that has no cell
                ' in this row, such as one whose template AddColumn could not find.
                For intColumnNumber = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    If m_structRowLayout.mRowColumnsData.ContainsKey(intColumnNumber) Then
                        m_structColumnTemplate = m_structRowLayout.mRowColumnsData(intColumnNumber)
                        dg_table.AddData(m_structColumnTemplate.mValue, listIndex, intColumnNumber)
                    End If
                Next
            Catch ex As Exception
                Utilities.WriteErrorToFile("NestVer24", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
            End Try
        Next

        ' Runs after all rows are copied, even if some rows failed and were only logged.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Copies cells column by column into the matching row's ColumnTemplate. Every row index and
    ''' column number must exist in m_listRowsData.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim dataInCell As Object
        Dim intrawIndex As Integer
        Dim intColumnIndex As Integer
        Try
            For intColumnIndex = 0 To m_intTableTotalColumns - 1
                For intrawIndex = 0 To m_intTableTotalRows - 1
                    dataInCell = dg_table.Item(intrawIndex, intColumnIndex)
                    m_listRowsData(intrawIndex).UpdateColumnValue(intColumnIndex, dataInCell)
                Next intrawIndex
            Next intColumnIndex

        Catch ex As Exception
            Utilities.WriteErrorToFile("Device", "UpdateStruct", 0, 0, ex.Message)
            AbortTransmit = True
        End Try
    End Sub

    ''' <summary>
    ''' An empty string lets the table menu be shown. Otherwise the message key explaining why it
    ''' cannot be shown is returned.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", TypeOfIO.DIGITAL_INPUT) Then
            Return String.Empty
        Else
            Return "PP_Message_Nest"
        End If
    End Function


    ''' <summary>
    ''' The field types set the byte width each field takes in the table buffer and in the record
    ''' size computed by InitializeTable.
    ''' </summary>
    Public Class structDeviceData
        Public NestTime As Short
        Public DeviceData As Int32
        Public DeviceValue As Short

    End Class

End Class
