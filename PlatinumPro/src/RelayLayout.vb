' Builds the relay output table, including a normally-closed flag for each relay. UpdateStruct
' reads group, device number and NC from the grid, skipping relays on error cards;
' CopyDataForTransmit writes the assigned records into conv_buf, and UpdateTempDT then rewrites
' the cancel copy. ConvertDataFromStructureToDataTable builds the grid only while no cancel copy
' exists and caches it; later calls restore that copy. PrepareMDT builds the device-group list,
' and TransmitData sends with the table delay and then marks the helper as saved.
Imports DalnoMex.Utilities
Imports ControllerConfiguration.clsControllerConfiguratorManager
Public Class RelayLayout
    Inherits cPlatinumProDevicesTableBaseClass

    ''' <summary>
    ''' One relay record of DeviceID, zero-based ChannelNumber and NC flag, which Len sizes at 7
    ''' bytes.
    ''' </summary>
    Private Structure RelayStructForTransmit
        Public DeviceID As Integer
        Public ChannelNumber As Short
        Public IsNormalyClose As Byte
    End Structure

    'Structure Object for Transmit , mStructRelayDataForTransmit
    Private _mStructRelayDataForTransmit As RelayStructForTransmit
    ''' <summary>
    ''' Filled in row order without error-card rows, so a list index can differ from the row;
    ''' ChannelNumber holds the real row.
    ''' </summary>
    Private _mListObjRelayDataForTransmit As New List(Of RelayStructForTransmit)

    ''' <summary>
    ''' Grid column of the NC flag; SetRowsAndColsNum adds this extra column.
    ''' </summary>
    Const NcColumm As Byte = 3 'NC  Column
    Const None As Byte = 0
    Const Open As Byte = 1
    Const Close As Byte = 2

    Protected Overrides Property CardKind As DalnoMex.CARD_KIND
    Protected Overrides Property IOType As DalnoMex.DeviceIOType

    Protected Overrides Property ListDeviceDataForCard As List(Of Object)

    Protected Overrides Property TableStructData As Object

    Protected Overrides Property TypeOfIO As DalnoMex.TypeOfIO

    Public Sub New()
        MyBase.New()

        'Per table 
        Me.CardKind = DalnoMex.CARD_KIND.RELAY_CARD

        IOType = DalnoMex.DeviceIOType.OutputDevice
        TypeOfIO = DalnoMex.TypeOfIO.Digital

        ' Table command ID 50 identifies the relay table.
        m_intTableCommandID = 50

        m_intRecordSize = Len(_mStructRelayDataForTransmit)

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Only a positive extension card number sets the first extension channel, as channels per
        ' card times card number plus 1; e.g. 8 channels per card and card 2 give channel 17.
        If m_objProgramSetup.ExtensionFirstCardNumber > 0 Then
            m_intExtansionFirstChannelNumber = m_objConfigurator.NumberOfChannelsPerCard(DalnoMex.CARD_KIND.RELAY_CARD) * m_objProgramSetup.ExtensionFirstCardNumber + 1
        End If
    End Sub

    ''' <summary>
    ''' CopyDataForTransmit
    ''' </summary>
    ''' <remarks>Copy Relay Data to Struct for Transmission</remarks>
    Protected Overrides Sub CopyDataForTransmit()

        Dim indexOffset As Integer
        MyBase.CopyDataForTransmit()
        ' Buffer position for ElementConverterA, starting at 1 on each call.
        Dim i As Integer = 1

        ' Insert all Relay-table to internal buffer of 'conv_buf' for transfer to controller
        For indexOffset = 0 To _mListObjRelayDataForTransmit.Count - 1

            _mStructRelayDataForTransmit = _mListObjRelayDataForTransmit(indexOffset)
            ' isErrCard takes the one-based channel; relays on error cards, with device 0 or with
            ' NONE_DEVICE_ID write nothing.
            If isErrCard(_mStructRelayDataForTransmit.ChannelNumber + 1) Then
            ElseIf _mStructRelayDataForTransmit.DeviceID = 0 Then
            ElseIf _mStructRelayDataForTransmit.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            Else

                ' The three fields are written in structure order: DeviceID, ChannelNumber, NC.
                Call ElementConverterA(conv_buf, _mStructRelayDataForTransmit.DeviceID, DalnoMex.DataDirection.Write, i)
                Call ElementConverterA(conv_buf, _mStructRelayDataForTransmit.ChannelNumber, DalnoMex.DataDirection.Write, i)
                Call ElementConverterA(conv_buf, _mStructRelayDataForTransmit.IsNormalyClose, DalnoMex.DataDirection.Write, i)
            End If
        Next

        UpdateTempDT()
    End Sub


    ''' <summary>
    ''' Uses each record's ChannelNumber as the cancel-copy row; group and one-based device number
    ''' are always written, but NC is written only for non-header rows and comes from the
    ''' configurator's stored value (one-based channel), not from the grid.
    ''' </summary>
    Public Sub UpdateTempDT()
        Dim DeviceID As DalnoMex.DeviceID
        Dim NC As Byte

        For indexOffset = 0 To _mListObjRelayDataForTransmit.Count - 1

            _mStructRelayDataForTransmit = _mListObjRelayDataForTransmit(indexOffset)

            DeviceID.DeviceID = _mStructRelayDataForTransmit.DeviceID
            Dim rowIndex As Integer = _mStructRelayDataForTransmit.ChannelNumber

            m_dtTempForCancel(rowIndex)(1) = DeviceID.GroupID
            m_dtTempForCancel(rowIndex)(2) = DeviceID.DeviceNumber + 1

            If Not header_rows_list.Contains(rowIndex) Then
                NC = m_objConfigurator.DeviceSpecailDataValue(rowIndex + 1, DeviceSpecailData.NC)
                m_dtTempForCancel(rowIndex)(NcColumm) = NC
            End If

        Next


    End Sub


    ''' <summary>
    ''' PrepareMDT
    ''' </summary>
    ''' <remarks>For Device column, fill ddl (=data grid combo box) source by data source with groups.
    ''' Make ddl 'visible' and set it's values </remarks>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Dim currentRow As DataRow
        Dim str_values As Text.StringBuilder
        Try

            ' A missing RelayLayout_Device row leaves currentRow as Nothing, so the write below
            ' throws into the Catch and returns False.
            currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RelayLayout_Device")).FirstOrDefault

            str_values = New Text.StringBuilder
            Dim group_key_pair_list As List(Of KeyValuePair(Of String, Byte)) = m_objDevicesGroupsManager.GetGroupIDsGroupNamesForRelay
            ' The None entry with value 0 always comes first, so the list is never empty and there
            ' is always a trailing semicolon to remove below.
            group_key_pair_list.Insert(0, New KeyValuePair(Of String, Byte)(LANG_KEY_NONE, 0))
            For Each kvp As KeyValuePair(Of String, Byte) In group_key_pair_list
                Dim group_name As String = kvp.Key

                If group_name <> LANG_KEY_NONE Then
                    ' Only real groups get the DeviceGroup_ prefix; e.g. a group Fans with ID 3
                    ' after None gives "LANG_KEY_NONE:0;DeviceGroup_Fans:3" once the final
                    ' semicolon is removed.
                    str_values.AppendFormat("{0}:{1};", String.Format("DeviceGroup_{0}", group_name), kvp.Value)
                Else
                    str_values.AppendFormat("{0}:{1};", group_name, kvp.Value)
                End If
            Next

            str_values = str_values.Remove(str_values.Length - 1, 1) 'remove last semicolon

            currentRow("ListOfValues") = str_values.ToString

            If isWeb Then
                currentRow("IsReadOnly") = "TRUE"

                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RelayLayout_DeviceNo")).FirstOrDefault
                currentRow("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RelayLayout_NormallyClose")).FirstOrDefault
                currentRow("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RelayLayout_RelayNo")).FirstOrDefault
                currentRow("IsReadOnly") = "TRUE"
            End If

            Return True
        Catch ex As Exception
            WriteErrorToFile("RelayLayout", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' UpdateDevices runs on every call; with no cached copy, the grid is filled, NC is set from
    ''' the configurator for non-header rows, and the result is cached with the help array and
    ''' change tracker updated; otherwise the cached copy replaces the grid's table.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        UpdateDevices()
        If m_dtTempForCancel Is Nothing Then
            FillCommonData(dg_table)
            For i As Int16 = 0 To m_intTableTotalRows - 1
                If header_rows_list.Contains(i) Then
                    Continue For
                Else
                    Dim NC As Byte = m_objConfigurator.DeviceSpecailDataValue(i + 1, DeviceSpecailData.NC)
                    dg_table.AddData(NC, i, 3)
                End If
            Next
            m_dtTempForCancel = New DataTable
            ' Stored as a copy, so later grid edits leave the cancel table untouched until
            ' UpdateTempDT rewrites it.
            m_dtTempForCancel = dg_table.TheDataTable.Copy()
            Call UpdateHelpArray(dg_table)

            UpdateChangesMonitorTracker(dg_table)
        Else
            dg_table.TheDataTable = m_dtTempForCancel.Copy()
        End If
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' One column more than the base count, for NC.
        m_intTableTotalColumns += 1
    End Sub

    ''' <summary>
    ''' Rebuilds the records from the grid; the grid's one-based device number is stored zero-based
    ''' and combined with the group and the OutputDevice type into one DeviceID; e.g. group 2,
    ''' device 5 becomes DeviceNumber 4.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        _mListObjRelayDataForTransmit.Clear()

        For RelayIndex As Integer = 0 To m_intTableTotalRows - 1
            If Not isErrCard(RelayIndex + 1) Then
                Dim DeviceID As DalnoMex.DeviceID
                DeviceID.GroupID = dg_table.Item(RelayIndex, 1)
                DeviceID.DeviceNumber = dg_table.Item(RelayIndex, 2) - 1
                DeviceID.IOType = DalnoMex.DeviceIOType.OutputDevice

                _mStructRelayDataForTransmit = New RelayStructForTransmit

                m_intChannelNumber = m_objHelper.ConnectedChannels(RelayIndex)

                ' The zero-based row index becomes the channel number, which is why isErrCard and
                ' the configurator receive it plus 1.
                _mStructRelayDataForTransmit.ChannelNumber = RelayIndex
                _mStructRelayDataForTransmit.DeviceID = DeviceID.DeviceID
                _mStructRelayDataForTransmit.IsNormalyClose = dg_table.Item(RelayIndex, NcColumm)

                _mListObjRelayDataForTransmit.Add(_mStructRelayDataForTransmit)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates to the overload that takes TableDelayTime, and sets IsAfterSave whether or not
    ''' transmission succeeded.
    ''' </summary>
    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        Dim result As Boolean
        result = TransmitData(Primery, offset, TableDelayTime)
        m_objHelper.IsAfterSave = True

        Return result
    End Function

End Class
