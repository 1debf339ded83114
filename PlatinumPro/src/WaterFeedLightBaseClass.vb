' Converts a controller table of timed water, feed, auger, light, silo and light-dimmer settings
' into grid columns and back again. CreateColumnsTemplates builds one template per column from the
' parallel group lists. PrepareMDT emits one MDT entry per template, and each RowLayout uses the
' same templates to split a row's raw values into cells. Water, feed, auger and light arrive as
' one packed Int16 per group, where bit i belongs to device i+1. RowLayout unpacks that value into
' per-device 0/1 cells and packs it again whenever UpdateColumnValue changes one of those cells.
Imports ObjectsClass
Imports DalnoMex
Imports DevicesGroupsManager

Public Class WaterFeedLightBaseClass
    Inherits cPlatinumProTable

#Region "Class Consts"
    ''' <summary>
    ''' Fixed row count that SetRowsAndColsNum gives the table; the column count comes from
    ''' CreateColumnsTemplates instead.
    ''' </summary>
    Protected Const TABLE_TOTAL_ROWS As Int16 = 50
    Protected Const DAY_COLUMN As Byte = 0
    Protected Const FROM_TIME_COLUMN As Byte = 1
    Protected m_intEndTimeColumn As Byte
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Rows keyed by row index; ConvertDataFromStructureToDataTable reads keys 0 to Count-1 in
    ''' turn, so the keys must be contiguous from 0.
    ''' </summary>
    Protected m_listRowsData As Dictionary(Of Int16, RowLayout)
    ''' <summary>
    ''' Scratch row reused by ConvertDataFromStructureToDataTable for the row being copied.
    ''' </summary>
    Protected m_structRowLayout As RowLayout
    Protected m_enumDeviceByColumn As SortedList(Of Int16, UInt32)
    Protected m_intTableTotalDevices As Int16
    Protected m_listTableConnectedDevices As Dictionary(Of String, List(Of Int16))
    ''' <summary>
    ''' Scratch list holding the connected device numbers of the group currently being expanded in
    ''' CreateColumnsTemplates.
    ''' </summary>
    Protected m_listGroupConnectedDevices As List(Of Int16)
    ''' <summary>
    ''' Scratch template overwritten for every column built or copied; GetMinMaxValue reads whatever
    ''' template was left here last.
    ''' </summary>
    Protected m_structColumnTemplate As ColumnTemplate
    ''' <summary>
    ''' Column templates keyed by zero-based column number; the numbers run in the order
    ''' CreateColumnsTemplates adds them.
    ''' </summary>
    Protected m_listColumnTemplate As Dictionary(Of Int16, ColumnTemplate)
    ''' <summary>
    ''' This list and the three lists after it are read in parallel by CreateColumnsTemplates with
    ''' the same index, so the type, IO and card-kind lists must be at least as long as the
    ''' group-name list.
    ''' </summary>
    Protected m_listStrTableDevicesGroup As List(Of String)
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)
    Protected m_intIndex As Int16
    Protected m_listDevicesValues
#End Region

#Region "Class Properties"
    ''' <summary>
    ''' Maps each column type to its format string; PrepareMDT treats "Checkbox" and "Time"
    ''' specially, and a type missing here makes CreateColumnsTemplates throw KeyNotFoundException.
    ''' </summary>
    Private m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)
#End Region

#Region "Class Procedure"

    ''' <summary>
    ''' Create the columns template List.
    ''' Results are saved in field: m_listColumnTemplate
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CreateColumnsTemplates()
        ' Column numbers restart at 0, so m_listColumnTemplate is expected to be empty;
        ' Dictionary.Add throws when a column number is already present.
        m_intTableTotalColumns = 0
        For Index = 0 To m_listStrTableDevicesGroup.Count - 1
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(Index)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(Index))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(Index)
            ' Day and time columns belong to no device, so they keep device number -1; device
            ' columns get their real number below.
            m_structColumnTemplate.mDeviceNumber = -1

            'In case of SILO, when FeedByQuantity in program setup is 0, no silo columns are added; otherwise a column is added for each silo.
            Select Case m_listenumTableDevicesGroup(Index)
                ' Each fixed column takes exactly one position, e.g. day at 0, from-time at 1 and
                ' to-time at 2 when the groups start in that order.
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME, COLUMN_TYPE.TO_TIME
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_intTableTotalColumns += 1
                Case COLUMN_TYPE.SILO
                If Not m_objProgramSetup.FeedByQuantity = 0 Then

                    ' Silo columns are numbered 1 to MaxDevicesInGroup("Silo") without checking
                    ' whether each silo is connected, so the count is fixed by the group size.
                    For iDevice = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Silo")
                        m_structColumnTemplate = New ColumnTemplate

                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(Index)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(Index))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(Index)
                            m_structColumnTemplate.mDeviceNumber = iDevice
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1

                    Next
                End If
                Case Else
                    ' A group adds columns only when at least one of its devices is connected;
                    ' otherwise it takes no column positions and later groups move left.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(Index), m_listenumTableGroupsTypeOfIO(Index)) = True Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(Index), m_listenumTableGroupsCardsKind(Index), True)
                        ' One column is added per connected device number, and each column keeps
                        ' that device number so RowLayout can find its bit in the packed group
                        ' value.
                        For Each bDeviceNumber In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(Index)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(Index))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(Index)
                            m_structColumnTemplate.mDeviceNumber = bDeviceNumber
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If
            End Select
        Next
    End Sub
#End Region

#Region "Class Methods"

    ''' <summary>
    ''' This procedure set the MDT data for each columens
    ''' MDT data will be used to create hidden fields in the webpage.
    ''' Hidden fields are check for data validity and display min max range when needed.
    ''' </summary>
    ''' <param name="SelectedLanguage"></param>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' An extra hidden integer entry comes before the per-column entries, with 0 in the two
            ' slots where the loop passes the column index.
            AddRowToMDTTable("", -1, -1, 0, 0, "", "{0:0}", "{0:0}", 0, 0, MDT_DataTypes.INTEGER, MDT_FieldTypes.Hidden, MDT_UnitTypes.NONE, "", "", "", "")

            ' One MDT entry is made per template and in column order, so CreateColumnsTemplates
            ' must run first to set m_intTableTotalColumns.
            For iColumn = 0 To m_intTableTotalColumns - 1
                Select Case m_listColumnTemplate(iColumn).mFormat
                    Case "Checkbox"
                        AddRowToMDTTable("", -1, -1, iColumn, iColumn, "", "", "", 0, 0, MDT_DataTypes.ENUM, MDT_FieldTypes.Radio, MDT_UnitTypes.NONE, "", "", "", "", False, True)
                    Case "Time"
                        AddRowToMDTTable("", -1, -1, iColumn, iColumn, "", "{hh:mm}", "{hh:mm}", 0, 0, MDT_DataTypes.Time, MDT_FieldTypes.Hidden, MDT_UnitTypes.Time, "", "", "", "", False)
                    Case Else
                        AddRowToMDTTable("", -1, -1, iColumn, iColumn, "", "{0:0}", "{0:0}", 0, 0, MDT_DataTypes.INTEGER, MDT_FieldTypes.Hidden, MDT_UnitTypes.NONE, "", "", "", "", False)
                End Select
            Next iColumn
            Return True
        Catch ex As Exception
            WriteErrorToFile("WaterFeedLightBaseClass", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, , , , Nothing)
            ' Any exception is logged and reported as False instead of being rethrown.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Set the constant total rows for the table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub

    ''' <summary>
    ''' Convert data to viewable data and place it in the relevant position in the DataGridView.
    ''' </summary>
    ''' <param name="dg_table">Instance of the DataGridView to work with.</param>
    ''' <param name="SelectedLanguage">The language needed for the application.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Each row is copied inside its own Try, so a missing row key or a failing cell is logged
        ' and the remaining rows are still copied.
        For aRowNum = 0 To m_listRowsData.Count - 1
            Try
                m_structRowLayout = m_listRowsData(aRowNum)

                ' Cells are looked up by position 0 to Count-1 in the row's column dictionary, so
                ' a row with a gap in its column numbers throws and is logged.
                For aColNum = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(aColNum)
                    dg_table.AddData(m_structColumnTemplate.mValue, aRowNum, aColNum)
                Next
            Catch ex As Exception
                WriteErrorToFile("WaterFeedLightBaseClass", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, , , , Nothing)
            End Try
        Next aRowNum
        ' Runs once after all rows have been copied, whether or not some rows failed.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Get the minimum and maximum values for the cell with the input column and row numbers.
    ''' </summary>
    ''' <param name="row_num">The input row number.</param>
    ''' <param name="col_num">The input column number.</param>
    ''' <param name="dt_table">Data table of the source table.</param>
    ''' <param name="UserUnitSettings">The current user unit settings.</param>
    ''' <returns>Numeric MIN MAX value object.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        'The default value is 0.
        m_objNumricMinMaxValue.MaxValue = 0
        ' Every type not listed below keeps the range 0 to 0 and an empty message.
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' The range comes from the column type of the template last stored in
        ' m_structColumnTemplate; row_num, col_num, dt_table and UserUnitSettings are not read.
        Select Case m_structColumnTemplate.mColumnType
            Case COLUMN_TYPE.DAY
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999
            Case COLUMN_TYPE.SILO
                m_objNumricMinMaxValue.MinValue = 0
                ' The silo maximum is 9999 passed through WeightToView, so the shown limit follows
                ' the weight unit that function applies.
                m_objNumricMinMaxValue.MaxValue = WeightToView(9999)
            Case COLUMN_TYPE.LIGHT_DIMMER
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100
        End Select

        Return m_objNumricMinMaxValue
    End Function

#End Region

    ''' <summary>
    ''' Values run from DAY = 0 to LIGHT_DIMMER = 9. WATER, FEED, AUGER and LIGHT are packed bitmask
    ''' groups, SILO and LIGHT_DIMMER carry one value per device, and START_OF_INPUT_DEVICES never
    ''' produces a cell in RowLayout.
    ''' </summary>
    Protected Enum COLUMN_TYPE
        DAY = 0
        [FROM_TIME] = 1
        TO_TIME
        WATER
        FEED
        AUGER
        LIGHT
        START_OF_INPUT_DEVICES
        SILO
        LIGHT_DIMMER
    End Enum

    ''' <summary>
    ''' A reference type: RowLayout changes mValue on the instance it holds, and the class is used
    ''' both as a column template and as a row cell.
    ''' </summary>
    Protected Class ColumnTemplate
        Public mDeviceName As String
        Public mDeviceNumber As Int16
        Public mValue
        Public mColumnType As COLUMN_TYPE
        Public mColumnNumber As Int16
        Public mFormat As String
    End Class

    ''' <summary>
    ''' Holds one table row as cells keyed by column number. For each packed group it also keeps the
    ''' Int16 mask and a 16-entry 0/1 array, both keyed by group name.
    ''' </summary>
    Protected Class RowLayout
        Public mRowColumnsData As Dictionary(Of Int16, ColumnTemplate)
        Private mColumnData As ColumnTemplate
        Private mlistDevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate)
        Public mlistRawGroupsLayout As New Dictionary(Of String, Int16)
        Public mlistRawParsedGroupsLayout As New Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()

        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)

        ''' <summary>
        ''' Packs the cached 0/1 array back into an Int16, weighting entry i by 2^i. For example,
        ''' [1,1,1,0,...] gives 7. When bit 15 is set, the sum exceeds 32767 and 65536 is
        ''' subtracted, so device 16 alone gives -32768.
        ''' </summary>
        Private Sub ParseDeviceLayoutOutputData()
            Dim bTotalLayout As Int32 = 0
            mbyteGroupDevicesLayoutAndValue = mlistRawParsedGroupsLayout(mColumnData.mDeviceName)

            For iDevice As Int32 = 0 To mbyteGroupDevicesLayoutAndValue.Length - 1
                bTotalLayout = CInt(bTotalLayout + 2 ^ iDevice * mbyteGroupDevicesLayoutAndValue(iDevice))
            Next
            ' The old mask is removed before the new one is added, because Dictionary.Add throws
            ' on an existing key.
            mlistRawGroupsLayout.Remove(mColumnData.mDeviceName)
            mlistRawGroupsLayout.Add(mColumnData.mDeviceName, CShort(If(bTotalLayout > Short.MaxValue, bTotalLayout - 65536, bTotalLayout)))
        End Sub

        ''' <summary>
        ''' Sets this cell's value to its device's bit, and parses the group mask only once per
        ''' group. The first device of the group has no cached array, so the Int16 is written as 16
        ''' binary digits and reversed so that index 0 is bit 0. For example, 5 becomes
        ''' "0000000000000101" and then [1,0,1,0,...], which gives device 1 = 1, device 2 = 0 and
        ''' device 3 = 1.
        ''' </summary>
        Private Sub ParseDeviceLayoutInputData()
            If mlistRawParsedGroupsLayout.ContainsKey(mColumnData.mDeviceName) Then
                mbyteGroupDevicesLayoutAndValue = mlistRawParsedGroupsLayout(mColumnData.mDeviceName)
                mlistRawParsedGroupsLayout.Remove(mColumnData.mDeviceName)
            Else
                ' Convert.ToString(Int16, 2) writes negative values as 16-bit two's complement, so
                ' -1 becomes sixteen 1s and the padding leaves it unchanged.
                Dim ary As String = Convert.ToString(mlistRawGroupsLayout(mColumnData.mDeviceName), 2)
                ary = ary.PadLeft(16, "0"c)
                mbyteGroupDevicesLayoutAndValue = ary.Select(Function(x As Char) Byte.Parse(x)).ToArray
                mbyteGroupDevicesLayoutAndValue = mbyteGroupDevicesLayoutAndValue.AsEnumerable.Reverse.ToArray
            End If

            ' Device numbers are 1-based, so only 1 to 16 fall inside the array; any other number
            ' throws.
            mColumnData.mValue = mbyteGroupDevicesLayoutAndValue(mColumnData.mDeviceNumber - 1)
            ' The array is cached again so the next device of the same group reuses it instead of
            ' parsing the mask again.
            mlistRawParsedGroupsLayout.Add(mColumnData.mDeviceName, mbyteGroupDevicesLayoutAndValue)
        End Sub
        Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate))
            ' The table's template dictionary is held by reference, and AddColumn looks up column
            ' numbers, device names and formats in it.
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Int16, ColumnTemplate)
        End Sub

        ''' <summary>
        ''' Adds the cells for one column type from its raw value. Nothing is added when the table
        ''' has no template of that type, for example a group with no connected devices.
        ''' </summary>
        Public Sub AddColumn(ByVal columnType As COLUMN_TYPE, ByVal RawData As Object)
            Dim columnTemplateData As ColumnTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mColumnType = columnType)
            If Not IsNothing(columnTemplateData) Then
                ' The first template's group name is recorded per type; GetDeviceGroupData uses it
                ' to find the group's packed mask.
                If Not mColumnTypeGroupName.ContainsKey(columnType) Then
                    mColumnTypeGroupName.Add(columnType, columnTemplateData.mDeviceName)
                End If
                Select Case columnType
                    Case COLUMN_TYPE.START_OF_INPUT_DEVICES
                        Exit Sub
                    Case COLUMN_TYPE.[FROM_TIME], COLUMN_TYPE.TO_TIME, COLUMN_TYPE.DAY
                        mColumnData = New ColumnTemplate
                        mColumnData.mColumnNumber = columnTemplateData.mColumnNumber
                        mColumnData.mColumnType = columnType
                        mColumnData.mDeviceName = columnTemplateData.mDeviceName
                        mColumnData.mFormat = columnTemplateData.mFormat
                        mColumnData.mValue = RawData
                        mRowColumnsData.Add(columnTemplateData.mColumnNumber, mColumnData)
                    Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.LIGHT, COLUMN_TYPE.AUGER
                        Dim listGroupDevicesTemplate As List(Of ColumnTemplate) = mlistDevicesColumnsTemplate.Values.Where(Function(x) x.mColumnType = columnType).ToList

                        'Play with this "magic"
                        mlistRawGroupsLayout.Add(listGroupDevicesTemplate(0).mDeviceName, RawData)

                        ' Each device column of the group receives its own bit from the one shared
                        ' mask.
                        For iDevice = 0 To listGroupDevicesTemplate.Count - 1
                            mColumnData = New ColumnTemplate
                            mColumnData.mColumnNumber = listGroupDevicesTemplate(iDevice).mColumnNumber
                            mColumnData.mColumnType = listGroupDevicesTemplate(iDevice).mColumnType
                            mColumnData.mDeviceName = listGroupDevicesTemplate(iDevice).mDeviceName
                            mColumnData.mDeviceNumber = listGroupDevicesTemplate(iDevice).mDeviceNumber
                            mColumnData.mFormat = listGroupDevicesTemplate(iDevice).mFormat
                            'Play with this "magic"
                            ParseDeviceLayoutInputData()
                            mRowColumnsData.Add(mColumnData.mColumnNumber, mColumnData)
                        Next
                    Case COLUMN_TYPE.SILO, COLUMN_TYPE.LIGHT_DIMMER
                        Dim listGroupDevicesTemplate As List(Of ColumnTemplate) = mlistDevicesColumnsTemplate.Values.Where(Function(x) x.mColumnType = columnType).ToList

                        For iDevice = 0 To listGroupDevicesTemplate.Count - 1
                            mColumnData = New ColumnTemplate
                            mColumnData.mColumnNumber = listGroupDevicesTemplate(iDevice).mColumnNumber
                            mColumnData.mColumnType = listGroupDevicesTemplate(iDevice).mColumnType
                            mColumnData.mDeviceName = listGroupDevicesTemplate(iDevice).mDeviceName
                            mColumnData.mDeviceNumber = listGroupDevicesTemplate(iDevice).mDeviceNumber
                            mColumnData.mFormat = listGroupDevicesTemplate(iDevice).mFormat
                            'Play with this "magic"

                            If columnType = COLUMN_TYPE.SILO Then
                                ' Silo raw data is read by position among the silo columns,
                                ' starting at 0, which is the same order GetDeviceGroupData
                                ' returns.
                                mColumnData.mValue = RawData(iDevice)
                            Else
                                ' Dimmer raw data is indexed by device number rather than by
                                ' position, which matches the dictionary keys that
                                ' GetDeviceGroupData builds.
                                mColumnData.mValue = RawData(mColumnData.mDeviceNumber)
                            End If

                            mRowColumnsData.Add(mColumnData.mColumnNumber, mColumnData)
                        Next
                    Case Else
                        Exit Sub
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Returns the value of the cell that matches both the device name and the column number;
        ''' when no cell matches, FirstOrDefault gives Nothing and reading mValue throws.
        ''' </summary>
        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Int16)
            mColumnData = mRowColumnsData.Values.FirstOrDefault(Function(x) x.mDeviceName = DeviceName And x.mColumnNumber = ColumnNumber)
            Return mColumnData.mValue
        End Function

        ''' <summary>
        ''' Rebuilds the raw form of a group for writing back. The result is the packed Int16 mask
        ''' for bitmask groups (0 if the type was never added), a positional List for silos, and a
        ''' device-number-to-Byte Dictionary for dimmers. Any other type, or a silo or dimmer type
        ''' with no cells, yields Nothing.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE)
            Dim returnObject = Nothing

            Select Case columnType
                Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.AUGER, COLUMN_TYPE.LIGHT
                    returnObject = 0
                    If mColumnTypeGroupName.ContainsKey(columnType) Then
                        returnObject = mlistRawGroupsLayout(mColumnTypeGroupName(columnType))
                    Else
                        'Dev exception
                    End If
                Case COLUMN_TYPE.START_OF_INPUT_DEVICES
                Case COLUMN_TYPE.SILO
                    Dim listValueColumns As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList
                    If listValueColumns.Count > 0 Then
                        returnObject = New List(Of Object)
                        For iDevice = 0 To listValueColumns.Count - 1
                            returnObject.Add(listValueColumns(iDevice).mValue)
                        Next
                    Else
                        'Dev exception
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER
                    Dim listValueColumns As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList
                    If listValueColumns.Count > 0 Then
                        returnObject = New Dictionary(Of Int16, Byte)
                        For iDevice = 0 To listValueColumns.Count - 1
                            returnObject.Add(listValueColumns(iDevice).mDeviceNumber, listValueColumns(iDevice).mValue)
                        Next
                    End If
            End Select
            Return returnObject
        End Function

        ''' <summary>
        ''' The column number must already exist in the row, otherwise the lookup throws
        ''' KeyNotFoundException.
        ''' </summary>
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Int16, ByVal value As Object)
            mColumnData = mRowColumnsData(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)

            ' For bitmask groups, the new value also goes into the cached 0/1 array and is packed
            ' again, so GetDeviceGroupData returns the updated mask. For example, if mask 5 has
            ' device 2 set to 1, the mask becomes 7. The value is expected to be 0 or 1, because
            ' each entry is weighted by its power of two.
            If IsOutputDeviceColumn() Then
                mbyteGroupDevicesLayoutAndValue = mlistRawParsedGroupsLayout(mColumnData.mDeviceName)
                mlistRawParsedGroupsLayout.Remove(mColumnData.mDeviceName)
                mbyteGroupDevicesLayoutAndValue(mColumnData.mDeviceNumber - 1) = value
                mlistRawParsedGroupsLayout.Add(mColumnData.mDeviceName, mbyteGroupDevicesLayoutAndValue)
                ParseDeviceLayoutOutputData()
            End If

        End Sub

        ''' <summary>
        ''' Checks the cell last stored in mColumnData, so it must be called right after that field
        ''' is set.
        ''' </summary>
        Private Function IsOutputDeviceColumn() As Boolean
            If mColumnData.mColumnType = COLUMN_TYPE.WATER Then
                Return True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.FEED Then
                Return True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.AUGER Then
                Return True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.LIGHT Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class


End Class
