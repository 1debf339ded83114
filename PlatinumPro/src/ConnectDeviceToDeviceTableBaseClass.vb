' Maps each device in a set of master device groups to at most one slave device from a single
' slave group, and moves that mapping between a byte buffer, a list of row structures and an
' editable grid. CopyDataForReceive reads records into m_listStructTableSetup; while reading, it
' fills the selected and available slave-number sets and takes snapshots of them.
' ConvertDataFromStructureToDataTable restores those snapshots and fills the grid. As the user
' edits, CheckValidation and ValidateSlaveComboSelection move slave numbers between the available
' and selected sets, so a number already in use is rejected. UpdateStruct reads the grid back into
' the rows and CopyDataForTransmit writes them to the buffer, but InitializeTable must run first
' because it sets the record size, row count and existing slave numbers the other steps use.
Imports DalnoMex

Public Class ConnectDeviceToDeviceTableBaseClass
    Inherits cPlatinumProTable
#Region "Variables"

    ''' <summary>
    ''' One row structure per table row; every loop over m_intTableTotalRows uses the row number
    ''' directly as the list index.
    ''' </summary>
    Protected m_listStructTableSetup As List(Of structChaneDevicesSetup) = New List(Of structChaneDevicesSetup)
    Protected m_structTableSetup As structChaneDevicesSetup

    ''' <summary>
    ''' Slave device numbers currently assigned to some row; CheckValidation rejects any number
    ''' already held here.
    ''' </summary>
    Protected m_listintSelecteSelaveDeviceNumbers As List(Of Short) = New List(Of Short)
    ''' <summary>
    ''' Snapshot of the selected numbers taken while reading, used to restore that set when the grid
    ''' is rebuilt.
    ''' </summary>
    Protected m_listintSelecteSelaveDeviceNumbersCopy As List(Of Short) = New List(Of Short)
    ''' <summary>
    ''' Every slave device number defined in the slave group, set by InitializeTable; a number
    ''' outside it is rejected as not defined.
    ''' </summary>
    Protected m_listExistSlaveDevicesNumber As SortedSet(Of Short)
    ''' <summary>
    ''' Existing numbers not yet assigned to a row; it is a sorted set, so its first element is the
    ''' lowest free number.
    ''' </summary>
    Protected m_listAvailbleSlaveDevicesNumber As SortedSet(Of Short)
    ''' <summary>
    ''' Snapshot of the available numbers taken while reading, restored by
    ''' ConvertDataFromStructureToDataTable.
    ''' </summary>
    Protected m_listAvailbleSlaveDevicesNumberCopy As SortedSet(Of Short)


    ''' <summary>
    ''' Grid column indexes; the feed type column is only filled when AdvanceFeed is set.
    ''' </summary>
    Protected Const MASTER_DEVICE_COLUMN As Byte = 0
    Protected Const SLAVE_DEVICE_SELECT_COLUMN As Byte = 1
    Protected Const SLAVE_DEVICE_NUMBER_COLUMN As Byte = 2
    Protected Const SLAVE_DEVICE_FEED_TYPE_COLUMN As Byte = 3
    ''' <summary>
    ''' Feed type given to a row when its slave is switched on with AdvanceFeed set.
    ''' </summary>
    Protected Const FEED_TYPE_BOTH As Byte = 3
    ''' <summary>
    ''' Bound to IsSlaveSelected in the constructor; accepts either a numeric flag or the group
    ''' display name.
    ''' </summary>
    Protected SlaveSelected As Func(Of Object, Boolean)

    ''' <summary>
    ''' Master groups whose devices form the table rows, counted in this order by
    ''' InitTableTotalRows.
    ''' </summary>
    Protected m_listStrMasterDevicesGroups As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Slave group name used for every device manager lookup; the value "Auger" changes the record
    ''' size, validation limits and error messages.
    ''' </summary>
    Protected m_strSlaveDeviceGroupName As String
    ''' <summary>
    ''' Compared with "Auger" to decide whether the feed type is read and written, and with select
    ''' cell values in IsSlaveSelected.
    ''' </summary>
    Protected m_strSlaveDeviceGroupDisplayName As String
    ''' <summary>
    ''' Card kind of the slave group; it chooses how UpdateStructWithChaneData turns a slave number
    ''' into a device ID.
    ''' </summary>
    Protected m_enumSlaveDeviceCardKind As CARD_KIND
    ''' <summary>
    ''' When True, each master group adds its maximum device count to the row count; otherwise it
    ''' adds only its connected devices.
    ''' </summary>
    Protected m_boolDisplayMasterMaxDevices As Boolean = False
    Protected m_intDisplayTableTotalRows As Integer = 4
#End Region

    Public Sub New()
        Utilities.DisposeObject(m_objDtForDownGrid)
        ' SlaveSelected must be bound before any validation call uses it.
        SlaveSelected = New Func(Of Object, Boolean)(AddressOf IsSlaveSelected)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Setup record size:
        If m_strSlaveDeviceGroupName = "Auger" Then
            ' The feed type field is part of a record only for the Auger slave group with
            ' Table_Version 2 or later; in every other case its length is subtracted from the
            ' struct length.
            If Table_Version >= 2 Then
                m_intRecordSize = Len(m_structTableSetup.mStructDatacesChangeData)
            Else
                m_intRecordSize = Len(m_structTableSetup.mStructDatacesChangeData) - Len(m_structTableSetup.mStructDatacesChangeData.mFeedType)
            End If
        Else
            m_intRecordSize = Len(m_structTableSetup.mStructDatacesChangeData) - Len(m_structTableSetup.mStructDatacesChangeData.mFeedType)
        End If
        ' Existing slave numbers come from the slave group, and all start available until
        ' CopyDataForReceive marks the assigned ones.
        m_listExistSlaveDevicesNumber = New SortedSet(Of Short)(m_objDevicesGroupsManager.GroupDevicesNumbers(m_strSlaveDeviceGroupName, m_enumSlaveDeviceCardKind, True))
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listExistSlaveDevicesNumber)

        'Calculate total table data size:
        m_intTotalTableDataSize = 0
        InitTableTotalRows()
        ' Total size is rows times record size; for instance, 6 rows of an 8-byte record give 48
        ' bytes.
        m_intTotalTableDataSize = CInt(m_intTableTotalRows * m_intRecordSize)
    End Sub

    ''' <summary>
    ''' Sums the row count over the master groups; two groups with 4 and 2 connected devices give 6
    ''' rows. With m_boolDisplayMasterMaxDevices set, each group adds its maximum instead. Stores
    ''' the result in m_intTableTotalRows and returns it.
    ''' </summary>
    Protected Function InitTableTotalRows() As Integer
        m_intTableTotalRows = 0
        For Each strMasterDevicesGroup As String In m_listStrMasterDevicesGroups
            If (m_boolDisplayMasterMaxDevices = True) Then
                m_intTableTotalRows += m_objDevicesGroupsManager.MaxDevicesInGroup(strMasterDevicesGroup, TypeOfIO.NONE)
            Else
                m_intTableTotalRows += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(strMasterDevicesGroup, TypeOfIO.UNDEFINED)
            End If
        Next

        Return m_intTableTotalRows
    End Function

    Protected Overrides Sub CopyDataForReceive()
        ' The buffer position starts at 1; index is passed by reference through every read so each
        ' field follows the one before it.
        Dim index As Integer = 1

        ' Rows are appended, so a row's list index equals its row number only when the list starts
        ' empty.
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            'Clear table row data:
            m_structTableSetup = New structChaneDevicesSetup
            ReadChaneData(m_structTableSetup, index)

            m_listStructTableSetup.Add(m_structTableSetup)
        Next
    End Sub

    ''' <summary>
    ''' Reads master ID, slave ID and, for the Auger display name with Table_Version 2 or later, the
    ''' feed type from conv_buf. A slave ID above zero that is not NONE_DEVICE_ID counts as
    ''' assigned: its device number moves from the available to the selected set and is stored on
    ''' the struct. Otherwise mSlaveDeviceNumber stays 0.
    ''' </summary>
    Protected Sub ReadChaneData(ByRef ChaneDataStruct As structChaneDevicesSetup, _
                                ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromByteArrayToElement, index)
        Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.FromByteArrayToElement, index)
        If m_strSlaveDeviceGroupDisplayName = "Auger" And Table_Version >= 2 Then
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mFeedType, DataDirection.FromByteArrayToElement, index)
        End If

        ' With no existing slave devices, nothing is marked assigned and every row shows as
        ' unassigned.
        If m_listExistSlaveDevicesNumber.Count > 0 Then
            If ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID > 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                m_listintSelecteSelaveDeviceNumbers.Add(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
                m_listAvailbleSlaveDevicesNumber.Remove(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))

                ChaneDataStruct.mSlaveDeviceNumber = CByte(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
            End If
        End If


        ' The snapshots are retaken after each row, so once the last row is read they hold the
        ' sets for the whole table.
        m_listintSelecteSelaveDeviceNumbersCopy = New List(Of Short)
        m_listintSelecteSelaveDeviceNumbersCopy.AddRange(m_listintSelecteSelaveDeviceNumbers)

        m_listAvailbleSlaveDevicesNumberCopy = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumber)
    End Sub

    ''' <summary>
    ''' Writes one record in the same field order ReadChaneData reads. A slave ID of 0 or
    ''' NONE_DEVICE_ID is written as NONE_DEVICE_ID, so an unassigned row always goes out with the
    ''' none marker. The feed type follows under the same Auger and Table_Version condition in both
    ''' branches.
    ''' </summary>
    Protected Sub WriteChaneData(ByVal ChaneDataStruct As structChaneDevicesSetup, _
                                 ByRef index As Integer)
        If ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromElementToByteArray, index)
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.FromElementToByteArray, index)

            If m_strSlaveDeviceGroupDisplayName = "Auger" And Table_Version >= 2 Then
                Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mFeedType, DataDirection.FromElementToByteArray, index)
            End If
        Else
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromElementToByteArray, index)
            Utilities.ElementConverterA(conv_buf, m_objDevicesGroupsManager.NONE_DEVICE_ID, DataDirection.FromElementToByteArray, index)

            If m_strSlaveDeviceGroupDisplayName = "Auger" And Table_Version >= 2 Then
                Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mFeedType, DataDirection.FromElementToByteArray, index)
            End If
        End If
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Requires m_listStructTableSetup to hold at least m_intTableTotalRows rows, as filled by
        ' CopyDataForReceive.
        Dim index As Integer = 1

        For row_num As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row_num)
            WriteChaneData(m_structTableSetup, index)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Only these four product types get 4 columns, or 5 with AdvanceFeed; any other product
        ' gets 3, which covers the master, select and slave number columns.
        If (CType(PlatinumType, PRODUCT_PLATINUM) = PRODUCT_PLATINUM.PRODUCT_PLATINUM_III_50) Or _
           (CType(PlatinumType, PRODUCT_PLATINUM) = PRODUCT_PLATINUM.PRODUCT_PLATINUM_RIO_LIGHT) Or _
           (CType(PlatinumType, PRODUCT_PLATINUM) = PRODUCT_PLATINUM.PRODUCT_PLATINUM_DCS) Or _
           (CType(PlatinumType, PRODUCT_PLATINUM) = PRODUCT_PLATINUM.PRODUCT_PLATINUM_MAX) Then
            If AdvanceFeed = True Then
                m_intTableTotalColumns = 5
            Else
                m_intTableTotalColumns = 4
            End If

        Else
            m_intTableTotalColumns = 3
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                             SelectedLanguage As Lang)
        ' Restores the selected and available sets from the snapshots taken while reading, so
        ' changes made by validation since then are discarded before the grid is refilled.
        m_listintSelecteSelaveDeviceNumbers.Clear()
        m_listintSelecteSelaveDeviceNumbers.AddRange(m_listintSelecteSelaveDeviceNumbersCopy)
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumberCopy)

        For row_num As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row_num)
            AddChanelDataToTable(m_structTableSetup, dg_table, row_num)
        Next
        ' CheckValidation treats help_array as each cell's previous value when it reverts a
        ' rejected edit.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Fills one grid row. The master cell is a language-key string; for a master in group "Fan"
    ''' numbered 2 it is "LangKey_ParametersOnly_2||$DeviceGroup_Fan||2". A slave number of 0 shows
    ''' as select 0 and "---"; any other number shows as select 1 and the number itself.
    ''' </summary>
    Protected Overridable Sub AddChanelDataToTable(ByVal ChaneDataStruct As structChaneDevicesSetup, _
                                                   ByRef dg_table As datagridTable, _
                                                   ByVal row As Short)
        Dim strName As String = String.Format("{0}{1}", "DeviceGroup_", m_objDevicesGroupsManager.GroupNameForDisplay(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID))
        Dim strValue As String = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", strName, "||", m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID))
        ' From MemoryVersion 11, masters on a DCS card get a leading "~" on their cell text.
        If MemoryVersion >= 11 Then

            If m_objDevicesGroupsManager.GetDeviceCardType(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID) = CARD_KIND.DCS Then
                strValue = "~" & strValue
            End If
        End If
        dg_table.AddData(strValue, row, MASTER_DEVICE_COLUMN)

        If ChaneDataStruct.mSlaveDeviceNumber = 0 Then
            dg_table.AddData(0, row, SLAVE_DEVICE_SELECT_COLUMN)
        Else
            dg_table.AddData(1, row, SLAVE_DEVICE_SELECT_COLUMN)
        End If

        If ChaneDataStruct.mSlaveDeviceNumber = 0 Then
            dg_table.AddData("---", row, SLAVE_DEVICE_NUMBER_COLUMN)
            ' The feed type cell is written only with AdvanceFeed; unassigned rows show feed type
            ' 0.
            If AdvanceFeed = True Then
                dg_table.AddData(0, row, SLAVE_DEVICE_FEED_TYPE_COLUMN)
            End If
        Else
            dg_table.AddData(ChaneDataStruct.mSlaveDeviceNumber, row, SLAVE_DEVICE_NUMBER_COLUMN)
            If AdvanceFeed = True Then
                dg_table.AddData(ChaneDataStruct.mStructDatacesChangeData.mFeedType, row, SLAVE_DEVICE_FEED_TYPE_COLUMN)
            End If
        End If

    End Sub
    
    ''' <summary>
    ''' Rows are structures, so each is taken out, updated by reference and inserted back; RemoveAt
    ''' followed by Insert at the same index keeps the list order.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, _
                                      Optional ByRef AbortTransmit As Boolean = False)

        For row_num As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row_num)
            m_listStructTableSetup.RemoveAt(row_num)

            UpdateStructWithChaneData(m_structTableSetup, dg_table, row_num)

            m_listStructTableSetup.Insert(row_num, m_structTableSetup)
        Next
    End Sub

    
    ''' <summary>
    ''' Reads one grid row back: "---" becomes slave number 0, and the feed type is taken only with
    ''' AdvanceFeed.
    ''' </summary>
    Protected Sub UpdateStructWithChaneData(ByRef ChaneDataStruct As structChaneDevicesSetup, _
                                            ByRef dg_table As datagridTable, _
                                            ByVal row As Short)
        If dg_table.Item(row, SLAVE_DEVICE_NUMBER_COLUMN) = "---" Then
            ChaneDataStruct.mSlaveDeviceNumber = 0
        Else
            ChaneDataStruct.mSlaveDeviceNumber = CType(dg_table.Item(row, SLAVE_DEVICE_NUMBER_COLUMN), Byte)
        End If
        ' Reset to NONE_DEVICE_ID first, so a row with no slave number keeps the none marker that
        ' WriteChaneData sends.
        ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
        If AdvanceFeed = True Then
            ChaneDataStruct.mStructDatacesChangeData.mFeedType = CType(dg_table.Item(row, SLAVE_DEVICE_FEED_TYPE_COLUMN), Byte)
        End If


        If ChaneDataStruct.mSlaveDeviceNumber > 0 Then
            ' PWM-card slaves resolve through their analog input, augers (relays) as the device map
            ' gives them, all others through their digital input.
            If m_enumSlaveDeviceCardKind = CARD_KIND.PWM Then
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.Analog_In)
            ElseIf m_enumSlaveDeviceCardKind = CARD_KIND.Auger Then
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, TypeOfIO.Output)
            Else
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.Digital_In)
            End If

        End If
    End Sub
    

    ''' <summary>
    ''' Gives the limits for a cell. The slave number column runs from 0 to the Auger group's
    ''' connected count, or to the group maximum for other groups; every other column gets 0 to 999.
    ''' The same shared object is reset and returned on each call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, _
                                             ByVal col_num As Integer, _
                                             ByVal dt_table As DataTable, _
                                             ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case SLAVE_DEVICE_NUMBER_COLUMN
                m_objNumricMinMaxValue.MinValue = 0
                If (m_strSlaveDeviceGroupName = "Auger") Then
                    m_objNumricMinMaxValue.MaxValue = CInt(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(m_strSlaveDeviceGroupName, TypeOfIO.UNDEFINED))
                Else
                    m_objNumricMinMaxValue.MaxValue = CInt(m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.NONE))
                End If
            Case Else
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999

        End Select

        Return m_objNumricMinMaxValue
    End Function
    
    ''' <summary>
    ''' Validates one edited cell and returns the shared result, whose CheckValidationChanges is a
    ''' copy of the table before the change. A rejected cell is set back to its help_array value.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, _
                                              ByVal row_num As Integer, _
                                              ByVal col_num As Integer, _
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim Min As Object = 0
        Dim Max As Object = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        ' The select column goes to ValidateSlaveComboSelection and the feed type column is
        ' accepted as entered; neither gets the default check.
        If col_num = SLAVE_DEVICE_SELECT_COLUMN Then

            ValidateSlaveComboSelection(row_num, col_num, m_objCheckValidationResult, CType(value, Byte))
            Return m_objCheckValidationResult

        ElseIf col_num = SLAVE_DEVICE_FEED_TYPE_COLUMN Then

            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            Return m_objCheckValidationResult
        End If

        ' A value failing the default check is reverted while ErrorCode stays NO_ERROR.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case col_num
            Case SLAVE_DEVICE_NUMBER_COLUMN
                ' With no slave group name, any slave number is accepted without limits.
                If String.IsNullOrEmpty(m_strSlaveDeviceGroupName) = True Then
                    help_array(row_num, col_num) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    Return m_objCheckValidationResult
                End If
                Min = 0
                ' The Auger upper bound is fixed at 4; other groups use the group maximum.
                If m_strSlaveDeviceGroupName = "Auger" Then
                    Max = 4
                Else
                    Max = m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.NONE)
                End If

                ' Duplicates are checked before existence; re-entering the row's own current
                ' number also lands here, since that number is already in the selected list.
                If m_listintSelecteSelaveDeviceNumbers.Contains(CShort(value)) = True Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.DEVICE_SELECTED_IN_OTHER_PLACE
                    m_objCheckValidationResult.ErrorMsg = m_strSlaveDeviceGroupName & " device is already assigned"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                ElseIf (m_listExistSlaveDevicesNumber.Contains(CShort(value)) = False) Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.DEVICE_NOT_DEFINED
                    If (m_strSlaveDeviceGroupName = "Auger") Then
                        m_objCheckValidationResult.ErrorMsg = "Device is not Defined in Relay Layout Table"
                    Else
                        m_objCheckValidationResult.ErrorMsg = "Device is not Defined in Analog Input Table"
                    End If

                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If

                ' The sets change only when the row's select cell is on: the new number moves to
                ' the selected set, and a different nonzero previous number goes back to
                ' available. For example, changing a row from 2 to 5 with available {5,7} leaves
                ' available {2,7} and selected holding 5.
                If SlaveSelected(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_SELECT_COLUMN)) = True Then

                    m_listintSelecteSelaveDeviceNumbers.Add(CShort(value))
                    m_listAvailbleSlaveDevicesNumber.Remove(CShort(value))

                    If help_array(row_num, col_num) <> 0 And help_array(row_num, col_num) <> value Then
                        m_listAvailbleSlaveDevicesNumber.Add(CShort(help_array(row_num, col_num)))
                        m_listintSelecteSelaveDeviceNumbers.Remove(CShort(help_array(row_num, col_num)))
                    End If

                    ' An out-of-range value is reverted and reported as OUT_OF_RANGE.
                    If Utilities.CheckMinMaxValue(value, Min, Max) = True Then
                        help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    Else
                        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OUT_OF_RANGE
                        m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                        Return m_objCheckValidationResult
                    End If
                End If
            Case Else
                Min = 0
                Max = 999
        End Select

        Return m_objCheckValidationResult
    End Function
    
    ''' <summary>
    ''' A numeric value counts as selected when it equals 1; any other value counts when it equals
    ''' the slave group display name.
    ''' </summary>
    Private Function IsSlaveSelected(ByVal value As Object) As Boolean
        If IsNumeric(value) Then
            Return value = 1
        Else
            Return value = m_strSlaveDeviceGroupDisplayName
        End If
    End Function

    ''' <summary>
    ''' Handles a change of the select cell. Switching on a row whose slave number is "---" gives it
    ''' the lowest available number and sets its feed type to FEED_TYPE_BOTH when AdvanceFeed is
    ''' set. It mirrors those cells into help_array and moves the number to the selected set; with
    ''' available {2,5}, the row gets 2 and available becomes {5}. Switching on a row that already
    ''' has a number changes nothing.
    ''' </summary>
    Private Sub ValidateSlaveComboSelection(ByVal row_num As Integer,
                                            ByVal col_num As Integer,
                                            ByRef objCheckValidationResult As CheckValidationResult,
                                            ByVal newValue As Object)

        Dim intOldSlaveDeviceNumber As Object = objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_NUMBER_COLUMN)


        If SlaveSelected(newValue) = True Then

            If intOldSlaveDeviceNumber = "---" Then
                ' Update fields with default slave device to avoid out of range violation
                If m_listAvailbleSlaveDevicesNumber.Count = 0 Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.DEVICE_NOT_DEFINED
                    If (m_strSlaveDeviceGroupName = "Auger") Then
                        m_objCheckValidationResult.ErrorMsg = "PP_Relay_Device_Not_Define"
                    Else
                        m_objCheckValidationResult.ErrorMsg = "PP_Analog_In_Device_Not_Define"
                    End If

                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Else
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_NUMBER_COLUMN) = m_listAvailbleSlaveDevicesNumber.ElementAtOrDefault(0)
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = newValue
                    If AdvanceFeed = True Then
                        objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_FEED_TYPE_COLUMN) = FEED_TYPE_BOTH
                    End If

                    help_array(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = m_listAvailbleSlaveDevicesNumber.ElementAtOrDefault(0)
                    help_array(row_num, SLAVE_DEVICE_SELECT_COLUMN) = newValue
                    If AdvanceFeed = True Then
                        help_array(row_num, SLAVE_DEVICE_FEED_TYPE_COLUMN) = FEED_TYPE_BOTH
                    End If

                    m_listintSelecteSelaveDeviceNumbers.Add(m_listAvailbleSlaveDevicesNumber.ElementAtOrDefault(0))
                    m_listAvailbleSlaveDevicesNumber.Remove(CShort(objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_NUMBER_COLUMN)))
                End If
            End If
        Else
            ' Switching off acts only when the previous select value was on and the row held a
            ' number. That number returns to available, and the row's cells and help_array reset
            ' to "---" or 0.
            If SlaveSelected(help_array(row_num, col_num)) And intOldSlaveDeviceNumber <> 0 Then
                m_listintSelecteSelaveDeviceNumbers.Remove(CShort(intOldSlaveDeviceNumber))
                m_listAvailbleSlaveDevicesNumber.Add(CShort(intOldSlaveDeviceNumber))

                objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_NUMBER_COLUMN) = "---"
                objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = 0
                If AdvanceFeed = True Then
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(SLAVE_DEVICE_FEED_TYPE_COLUMN) = 0
                End If

                help_array(row_num, col_num) = 0
                help_array(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = 0
                If AdvanceFeed = True Then
                    help_array(row_num, SLAVE_DEVICE_FEED_TYPE_COLUMN) = 0
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Row structure: the raw record plus the slave device number shown in the grid, where 0 means
    ''' no slave.
    ''' </summary>
    Public Structure structChaneDevicesSetup
        Public mStructDatacesChangeData As structDevicesChangeData
        Public mSlaveDeviceNumber As Byte
    End Structure

    ''' <summary>
    ''' Raw record fields in buffer order; mFeedType is transferred only for the Auger case with
    ''' Table_Version 2 or later.
    ''' </summary>
    Public Structure structDevicesChangeData
        Public mMasterDeviceID As Integer
        Public mSlaveDeviceID As Integer
        Public mFeedType As Integer
    End Structure

End Class
