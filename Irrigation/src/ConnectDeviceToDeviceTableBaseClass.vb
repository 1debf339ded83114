' Links each master device row to at most one slave input device and moves those links between the
' controller byte buffer and an editable grid. InitializeTable must run first: it loads the
' defined slave numbers and sizes the buffer from the row count. CopyDataForReceive decodes the
' rows, then ConvertDataFromStructureToDataTable fills the grid. UpdateStruct reads grid edits
' back, and CopyDataForTransmit encodes the rows again. Several methods share the lists of
' selected and still available slave numbers: reading fills them, validation edits them, and grid
' filling restores them from snapshots taken at read time.
Imports System.Linq
Imports DalnoMex

Public Class ConnectDeviceToDeviceTableBaseClass
    Inherits cIrriProTable

    ''' <summary>
    ''' One record per table row, in row order, so list index equals grid row.
    ''' </summary>
    Protected m_listStructTableSetup As New List(Of StructChaneDevicesSetup)
    Protected m_structTableSetup As StructChaneDevicesSetup
    ''' <summary>
    ''' Slave numbers currently assigned to some row, used by CheckValidation to reject a second row
    ''' taking the same slave.
    ''' </summary>
    Protected m_listintSelecteSelaveDeviceNumbers As New List(Of Short)
    ''' <summary>
    ''' Snapshot of the selected list as received, so each grid rebuild starts from buffer state
    ''' rather than from edits made during validation.
    ''' </summary>
    Protected m_listintSelecteSelaveDeviceNumbersCopy As New List(Of Short)
    ''' <summary>
    ''' Every slave number defined in the slave group, filled in InitializeTable; CheckValidation
    ''' rejects numbers outside it.
    ''' </summary>
    Protected m_listExistSlaveDevicesNumber As SortedSet(Of Short)
    Protected m_listAvailbleSlaveDevicesNumber As SortedSet(Of Short)
    ''' <summary>
    ''' Snapshot of the available set as received, restored together with the selected-list
    ''' snapshot.
    ''' </summary>
    Protected m_listAvailbleSlaveDevicesNumberCopy As SortedSet(Of Short)

    Protected Const MASTER_DEVICE_COLUMN As Byte = 0
    Protected Const SLAVE_DEVICE_SELECT_COLUMN As Byte = 1
    Protected Const SLAVE_DEVICE_NUMBER_COLUMN As Byte = 2
    Protected Const SLAVE_DEVICE_FEED_TYPE_COLUMN As Byte = 3
    Protected Const FEED_TYPE_BOTH As Byte = 3

    ''' <summary>
    ''' Held as a protected field so the "is this row's slave selected" test used by CheckValidation
    ''' can be replaced by assigning another function.
    ''' </summary>
    Protected SlaveSelected As Func(Of Object, Boolean) = AddressOf IsSlaveSelected

    Protected m_listStrMasterDevicesGroups As New List(Of String)
    Protected m_strSlaveDeviceGroupName As String
    Protected m_strSlaveDeviceGroupDisplayName As String
    Protected m_enumSlaveDeviceCardKind As CARD_KIND
    ''' <summary>
    ''' Chooses which count InitTableTotalRows sums per master group: maximum input capacity when
    ''' True, connected output devices when False.
    ''' </summary>
    Protected m_boolDisplayMasterMaxDevices As Boolean = False
    Protected m_intDisplayTableTotalRows As Integer = 4

#Region "Declarations For Parameters Receive And Send"

    ''' <summary>
    ''' In-memory row: the wire record plus the decoded slave device number, where 0 means no slave
    ''' is linked.
    ''' </summary>
    Structure StructChaneDevicesSetup
        Dim mStructDatacesChangeData As StructDevicesChangeData
        Dim mSlaveDeviceNumber As Byte
    End Structure

    ''' <summary>
    ''' Wire record as device IDs; only master and slave IDs are read and written.
    ''' </summary>
    Structure StructDevicesChangeData
        Dim mMasterDeviceID As Integer
        Dim mSlaveDeviceID As Integer
        Dim mFeedType As Integer
    End Structure

#End Region

    Sub New()
        MyBase.New
        DalnoMex.Utilities.DisposeObject(m_objDtForDownGrid)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Record size comes from the structure layout less the feed type, which this table neither
        ' reads nor writes, and the total buffer size is rows times record size. For example, 10
        ' rows need 10 × m_intRecordSize bytes.
        m_intRecordSize = Len(m_structTableSetup.mStructDatacesChangeData) - Len(m_structTableSetup.mStructDatacesChangeData.mFeedType)
        ' Available numbers start as a full copy of the defined ones and shrink as rows claim
        ' slaves.
        m_listExistSlaveDevicesNumber = New SortedSet(Of Short)(m_objDevicesGroupsManager.GroupDevicesNumbers(m_strSlaveDeviceGroupName, m_enumSlaveDeviceCardKind, True))
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listExistSlaveDevicesNumber)
        m_intTotalTableDataSize = 0
        ' Must run before the size is computed, because the size depends on m_intTableTotalRows.
        InitTableTotalRows()
        m_intTotalTableDataSize = m_intTableTotalRows * m_intRecordSize
    End Sub

    ''' <summary>
    ''' Sums the row count over all master groups; for example, groups with 4 and 6 connected output
    ''' devices give 10 rows.
    ''' </summary>
    Protected Function InitTableTotalRows() As Integer
        m_intTableTotalRows = 0
        For Each MasterDeviceGroupName As String In m_listStrMasterDevicesGroups
            If m_boolDisplayMasterMaxDevices Then
                m_intTableTotalRows += m_objDevicesGroupsManager.MaxDevicesInGroup(MasterDeviceGroupName, TypeOfIO.INPUT)
            Else
                m_intTableTotalRows += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(MasterDeviceGroupName, TypeOfIO.OUTPUT)
            End If
        Next
        Return m_intTableTotalRows
    End Function

    ''' <summary>
    ''' Rebuilds every row from conv_buf starting at offset 1, so byte 0 is not part of any record;
    ''' indx is advanced by each read. Selection state is reset first so the rows rebuild it from
    ''' scratch.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim row As Integer
        Dim indx As Integer = 1  ' Current index in the byte array
        m_listStructTableSetup.Clear()
        m_listintSelecteSelaveDeviceNumbers.Clear()
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listExistSlaveDevicesNumber)
        For row = 0 To m_intTableTotalRows - 1
            ' Cleared so mSlaveDeviceNumber stays 0 when ReadChaneData finds no linked slave.
            m_structTableSetup = Nothing
            ReadChaneData(m_structTableSetup, indx)
            m_listStructTableSetup.Add(m_structTableSetup)
        Next
    End Sub

    ''' <summary>
    ''' Reads master then slave ID, each advancing index. The slave counts as linked only when the
    ''' slave group has devices and the ID is positive and not NONE_DEVICE_ID; its number is then
    ''' marked selected and taken out of the available set.
    ''' </summary>
    Protected Sub ReadChaneData(ByRef ChaneDataStruct As StructChaneDevicesSetup, ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromByteArray, index)
        Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.FromByteArray, index)
        If m_listExistSlaveDevicesNumber.Count > 0 AndAlso ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID > 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            m_listintSelecteSelaveDeviceNumbers.Add(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
            m_listAvailbleSlaveDevicesNumber.Remove(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
            ChaneDataStruct.mSlaveDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID)
        End If
        ' Snapshots are rebuilt after every row, so after the last row they hold the complete
        ' received state.
        m_listintSelecteSelaveDeviceNumbersCopy = New List(Of Short)
        m_listintSelecteSelaveDeviceNumbersCopy.AddRange(m_listintSelecteSelaveDeviceNumbers)
        m_listAvailbleSlaveDevicesNumberCopy = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumber)
    End Sub

    ''' <summary>
    ''' Writes exactly two IDs per row, matching the layout ReadChaneData expects; a slave ID of 0
    ''' or NONE_DEVICE_ID is sent as NONE_DEVICE_ID, so an unlinked row always carries NONE.
    ''' </summary>
    Protected Sub WriteChaneData(ByVal ChaneDataStruct As StructChaneDevicesSetup, ByRef index As Integer)
        If ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.ToByteArray, index)
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.ToByteArray, index)
        Else
            Utilities.ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.ToByteArray, index)
            Utilities.ElementConverterA(conv_buf, m_objDevicesGroupsManager.NONE_DEVICE_ID, DataDirection.ToByteArray, index)
        End If

    End Sub

    ''' <summary>
    ''' Encodes rows in list order from offset 1, mirroring CopyDataForReceive.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim row As Integer
        Dim indx As Integer = 1  ' Current index in the byte array
        For row = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            WriteChaneData(m_structTableSetup, indx)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Grid columns are master name, select flag and slave number.
        m_intTableTotalColumns = 3
    End Sub

    ''' <summary>
    ''' Restores selection state from the received snapshots before filling rows, then refreshes the
    ''' help array so validation can fall back to the values shown.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim row As Integer
        m_listintSelecteSelaveDeviceNumbers.Clear()
        m_listintSelecteSelaveDeviceNumbers.AddRange(m_listintSelecteSelaveDeviceNumbersCopy)
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumberCopy)
        For row = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            AddChanelDataToTable(m_structTableSetup, dg_table, row)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Protected Overridable Sub AddChanelDataToTable(ChaneDataStruct As StructChaneDevicesSetup, ByRef dg_table As datagridTable, row As Short)
        ' With the device number appended, the key has the form
        ' "LangKey_ParametersOnly_2||$DeviceGroup_<group>||<number>", to be resolved by the
        ' language layer.
        Dim MasterDeviceName As String = String.Format("{0}{1}", "DeviceGroup_", m_objDevicesGroupsManager.GroupNameForDisplay(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID))
        Dim MasterDeviceDisplayName As String = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", New String() {"||", MasterDeviceName, "||", m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID)})
        ' From memory version 11, a "~" prefix marks masters on dry-contact cards.
        If MemoryVersion >= 11 Then
            If m_objDevicesGroupsManager.GetDeviceCardType(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID) = CARD_KIND.DRY_CONTACT_CARD Then
                MasterDeviceDisplayName = "~" + MasterDeviceDisplayName
            End If
        End If
        dg_table.AddData(MasterDeviceDisplayName, row, MASTER_DEVICE_COLUMN)

        ' Slave number 0 shows as unselected with "---"; UpdateStructWithChaneData turns "---"
        ' back into 0.
        If (ChaneDataStruct.mSlaveDeviceNumber = 0) Then
            dg_table.AddData(0, row, SLAVE_DEVICE_SELECT_COLUMN)
        Else
            dg_table.AddData(1, row, SLAVE_DEVICE_SELECT_COLUMN)
        End If

        If ChaneDataStruct.mSlaveDeviceNumber = 0 Then
            dg_table.AddData("---", row, SLAVE_DEVICE_NUMBER_COLUMN)
        Else
            dg_table.AddData(ChaneDataStruct.mSlaveDeviceNumber, row, SLAVE_DEVICE_NUMBER_COLUMN)
        End If
    End Sub

    ''' <summary>
    ''' List elements are structures, so indexing returns a copy; each row is updated and put back
    ''' at the same index to keep the change.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable,
                                      Optional ByRef AbortTransmit As Boolean = False)
        Dim row As Integer
        For row = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            m_listStructTableSetup.RemoveAt(row)
            UpdateStructWithChaneData(m_structTableSetup, dg_table, row)
            m_listStructTableSetup.Insert(row, m_structTableSetup)
        Next
    End Sub

    ''' <summary>
    ''' Only the slave fields change; the master ID is kept from the received data.
    ''' </summary>
    Protected Sub UpdateStructWithChaneData(ByRef ChaneDataStruct As StructChaneDevicesSetup, ByRef dg_table As datagridTable, ByVal row As Int16)

        If dg_table(row, SLAVE_DEVICE_NUMBER_COLUMN) = "---" Then
            ChaneDataStruct.mSlaveDeviceNumber = 0
        Else
            ' CByte requires a number from 0 to 255.
            ChaneDataStruct.mSlaveDeviceNumber = CByte(dg_table(row, SLAVE_DEVICE_NUMBER_COLUMN))
        End If
        'Input Device Data
        ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
        ' The slave ID stays NONE_DEVICE_ID unless a number was chosen, which is then converted as
        ' a digital or analog input according to the slave card kind.
        If ChaneDataStruct.mSlaveDeviceNumber > 0 Then
            ' Digital Data
            If m_enumSlaveDeviceCardKind = CARD_KIND.DIGITAL_INPUT_CARD Then
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = CInt(m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.DIGITAL_INPUT))
            Else
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = CInt(m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.ANALOG_INPUT))
            End If
        End If

    End Sub

    ''' <summary>
    ''' The slave number column is limited to 0 through the slave group's maximum input devices;
    ''' other columns get 0 to 999.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer,
                                             ByVal col_num As Integer,
                                             ByVal dt_table As System.Data.DataTable,
                                             ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case SLAVE_DEVICE_NUMBER_COLUMN
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.INPUT)
            Case Else
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String,
                                              ByVal row_num As Integer,
                                              ByVal col_num As Integer,
                                              ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minResult As Object = 0
        Dim maxResult As Object = 0

        ' Changes start as a copy of the table before the edit; every rejection puts the
        ' help_array value back in the edited cell.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""
        If col_num = SLAVE_DEVICE_SELECT_COLUMN Then
            ' Handled before the default check, and the value is passed on as received.
            ValidateSlaveComboSelection(row_num, col_num, m_objCheckValidationResult, value)
            Return m_objCheckValidationResult
        End If
        ' Feed type is accepted as entered, with no range check.
        If col_num = SLAVE_DEVICE_FEED_TYPE_COLUMN Then
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Return m_objCheckValidationResult
        End If
        '
        ' if value is null or empty, put a default value from the helping array
        '
        If (Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case col_num
            Case SLAVE_DEVICE_NUMBER_COLUMN
                ' With no slave group configured, any value is accepted.
                If String.IsNullOrEmpty(m_strSlaveDeviceGroupName) Then
                    help_array(row_num, col_num) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    Return m_objCheckValidationResult
                End If
                minResult = 0
                maxResult = m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.INPUT)
                ' For example, if row 2 holds 3 and another row enters 3, the edit is rejected as
                ' not unique.
                If m_listintSelecteSelaveDeviceNumbers.Contains(CShort(value)) Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Error_Not_Unique
                    m_objCheckValidationResult.ErrorMsg = m_strSlaveDeviceGroupName & " device is already assigned"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
                If Not m_listExistSlaveDevicesNumber.Contains(CShort(value)) Then
                    ' the device is not defined
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Error_Device_Not_Defined
                    m_objCheckValidationResult.ErrorMsg = "Device is not Defined in Analog Input Table"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
                ' For example, a row holding 2 that enters 5 marks 5 selected and removes it from
                ' available, then returns 2 to available. The lists are updated before the range
                ' check below.
                If SlaveSelected(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(SLAVE_DEVICE_SELECT_COLUMN)) Then
                    m_listintSelecteSelaveDeviceNumbers.Add(CShort(value))
                    m_listAvailbleSlaveDevicesNumber.Remove(CShort(value))
                    If help_array(row_num, col_num) <> 0 _
                        And help_array(row_num, col_num) <> value Then
                        m_listAvailbleSlaveDevicesNumber.Add(CShort(help_array(row_num, col_num)))
                        m_listintSelecteSelaveDeviceNumbers.Remove(CShort(help_array(row_num, col_num)))
                    End If
                    If Utilities.CheckMinMaxValue(value, minResult, maxResult) Then
                        help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    Else
                        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Error_Value_Not_In_Range
                        m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                        Return m_objCheckValidationResult
                    End If
                End If
            Case Else
                minResult = 0
                maxResult = 999
        End Select


        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' The select cell may hold a number, where 1 means selected, or text, where the slave group
    ''' display name means selected.
    ''' </summary>
    Private Function IsSlaveSelected(value As Object) As Boolean
        If IsNumeric(value) Then
            Return value = 1
        Else
            Return value = m_strSlaveDeviceGroupDisplayName
        End If
    End Function

    Private Sub ValidateSlaveComboSelection(ByVal row_num As Integer,
                                            ByVal col_num As Integer,
                                            ByRef objCheckValidationResult As CheckValidationResult,
                                            ByVal newValue As Object)
    End Sub

End Class
