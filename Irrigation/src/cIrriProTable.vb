' Models an irrigation-program table on top of the base irrigation table. It holds a configuration
' manager and the program, IO map and hardware setups fetched from it, plus a devices-groups
' manager used to expand metadata. CopyData records the direction and dispatches through a
' two-entry delegate array to the transmit or receive hooks, which, like the grid-row hooks, are
' empty here for subclasses to fill. The AddDevicesRowsToMDT overloads rewrite MetadataTable,
' replacing each field row whose name contains "Device" with one row per device in its group and
' shifting later columns by a running offset. Configurator must be set before the setup fields are
' used, and DevicesGroupsManager before any expansion.
Imports ControllerConfiguration
Imports DevicesGroupsManager
Imports DalnoMex
Public Class cIrriProTable
    Inherits SolnoLio.cIrrigationTable

#Region "Fields"
    ''' <summary>
    ''' Indexed by the integer value of DataDirection: entry 0 runs CopyDataForTransmit and entry 1
    ''' runs CopyDataForReceive. The declared bound 1 gives exactly two entries, so any other
    ''' direction value throws in CopyData. The lambdas ignore their argument.
    ''' </summary>
    Protected m_objCopyData() As Action(Of DataDirection) = New Action(Of DataDirection)(1) {
        Sub(data_direction As DataDirection)
            CopyDataForTransmit()
        End Sub, Sub(data_direction As DataDirection)
                     CopyDataForReceive()
                 End Sub
    }
    Protected m_objDevicesGroupsManager As cDevicesGroupsManager
    Protected m_objConfigurator As clsControllerConfiguratorManager
    Protected m_objProgramSetup As cProgramConfigData
    Protected m_objIOMap As IOMap
    Protected m_objHardwareSetup As CardsConfigData
    Protected m_intCardTotalChannels As Short
    Protected m_enumDataDirection As DataDirection

#End Region

#Region "Properties"
    Public Property Configurator() As clsControllerConfiguratorManager
        Set(objNewManager As clsControllerConfiguratorManager)
            ' Each step has its own Try, so a failed fetch is logged and the remaining fetches
            ' still run.
            Try
                m_objConfigurator = objNewManager
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign Manager:" & vbNewLine & ex.ToString)

            End Try
            Try
                ' All three fetches go through the manager just assigned. If it is Nothing, each
                ' call throws and is logged, and the setup fields keep whatever they held before.
                m_objProgramSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Program)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign Program Setup:" & vbNewLine & ex.ToString)

            End Try
            Try
                m_objIOMap = m_objConfigurator.GetConfiguration(ConfigurationType.IOMap)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign IO Map:" & vbNewLine & ex.ToString)

            End Try
            Try
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.HardwareSetup)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign Hardware Setup:" & vbNewLine & ex.ToString)

            End Try

        End Set
        Get
            Return m_objConfigurator
        End Get
    End Property
    Public Property DevicesGroupsManager() As cDevicesGroupsManager
        Set(objNewManager As cDevicesGroupsManager)
            m_objDevicesGroupsManager = objNewManager
        End Set
        Get
            Return m_objDevicesGroupsManager
        End Get
    End Property
    Public Overrides Property TableSize() As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            ' Row count is derived only when the controller supplies the size and a record size is
            ' known; for example, 120 bytes with 8-byte records gives 15 rows. Otherwise the
            ' existing row count stands.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intTableTotalRows = m_intTotalTableDataSize / m_intRecordSize
            End If
            ' ReDim without Preserve discards the old buffer contents. VB treats the value as the
            ' upper bound, so the buffer gets TableSize + 1 elements.
            ReDim conv_buf(m_intTotalTableDataSize)
        End Set
    End Property
#End Region

#Region "Methods"
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The direction is stored before dispatch because the hooks receive no argument and can
        ' read it only from this field.
        m_enumDataDirection = data_direction
        m_objCopyData(CInt(data_direction)).Invoke(data_direction)

    End Sub
    ''' <summary>
    ''' Empty hooks: the base class copies nothing in either direction unless a subclass overrides
    ''' these.
    ''' </summary>
    Protected Overridable Sub CopyDataForTransmit()
    End Sub
    Protected Overridable Sub CopyDataForReceive()
    End Sub
    ''' <summary>
    ''' Grid-row fill and read-back hooks are likewise no-ops at this level.
    ''' </summary>
    Public Overridable Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)

    End Sub
    Public Overridable Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

    End Sub
    Protected Overrides Function AddDevicesRowsToMDT(deviceIOType As TypeOfIO) As Boolean
        Dim DeviceIDToSet As New DeviceID()
        Dim offset As Integer = 0
        ' Template rows are those whose FieldName contains "Device". Sorting them by FromCol makes
        ' the running offset accumulate in column order.
        Dim rowsToProcess As DataRow() = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device"))
        Dim rowsListToProcess As List(Of DataRow) = (From row In rowsToProcess Order By row("FromCol")).ToList()
        For objRowIndex As Integer = 0 To rowsListToProcess.Count - 1
            Try
                'get the current column index to be set. (Deveice_1 = fromCOl of the relevant row in MDT, Device_2 = fromCol + 1, etc)
                Dim newCol As Integer = CInt(rowsListToProcess(objRowIndex)("FromCol") + If(offset > 0, offset, 0))
                'get the current row index in the metadata table
                Dim rowindex As Integer = MetadataTable.Rows.IndexOf(rowsListToProcess(objRowIndex))


                'get the current device number (to make the device ID of the current row of fromcol and tocol)
                Dim fName As Object = rowsListToProcess(objRowIndex)("FieldName")
                ' FieldName needs an underscore. The part after the first one, with "Device"
                ' removed, names the group; for example, "Valve_Device2" gives "2". Without an
                ' underscore, Split(...)(1) throws and the method returns False.
                Dim devName = fName.Split("_")(1).Replace("Device", "")
                ' If DevicesGroupsManager was never set, this call throws and the catch returns
                ' False.
                Dim foundDevicesList As List(Of Integer) = m_objDevicesGroupsManager.GroupDevicesIDs(devName, deviceIOType, True)
                Dim currentindexinDevicesList As Integer = 0

                For Each foundDeviceID As Integer In foundDevicesList

                    DeviceIDToSet.DeviceID = foundDeviceID
                    Dim tocol As Short = increase(newCol)
                    Dim newRow As DataRow = MetadataTable.NewRow
                    ' Each new row starts as a copy of the template's values, then gets a
                    ' per-device name, header and a single-column span.
                    newRow.ItemArray = DirectCast(MetadataTable.Rows(rowindex).ItemArray.Clone, Object())
                    ' Names and headers use DeviceNumber + 1, so DeviceNumber 2 yields the suffix
                    ' _3.
                    newRow("FieldName") = String.Concat(fName, "_", DeviceIDToSet.DeviceNumber + 1)
                    ' A header of "0" is replaced by the number alone; any other header gets the
                    ' number appended, so "V" becomes "V3".
                    newRow("HeaderText") = If(newRow("HeaderText") = "0", (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("HeaderText")}{DeviceIDToSet.DeviceNumber + 1}")
                    newRow("MobileHeaderText") = If(newRow("MobileHeaderText") = "0", (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("MobileHeaderText")}{DeviceIDToSet.DeviceNumber + 1}")
                    newRow("FromCol") = tocol
                    newRow("ToCol") = tocol
                    ' New rows are placed after the template, which still sits at rowindex until
                    ' the removal below.
                    MetadataTable.Rows.InsertAt(newRow, rowindex + 1 + increase(currentindexinDevicesList))
                    offset += 1
                Next
                ' A template with N devices is replaced by N rows, so later columns shift by N -
                ' 1. Offset nets +2 for three devices and -1 for none; the If on newCol treats a
                ' negative running total as no shift.
                offset -= 1
                ' The template is removed last so that rowindex stays valid for the cloning and
                ' inserts above; the new rows then move up one place.
                MetadataTable.Rows.RemoveAt(rowindex)

            Catch ex As Exception
                ' Rows already expanded before the failure stay in MetadataTable; the caller only
                ' sees False.
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, , , , , RNBL_ERRORS_CODES.NONE)
                Return False
            End Try
        Next
        Return True
    End Function
    ''' <summary>
    ''' Does the same expansion as the overload above, but devices come from a card kind plus an
    ''' optional virtual card and are ordered by device number before rows are built.
    ''' </summary>
    Protected Overrides Function AddDevicesRowsToMDT(cardKind As CARD_KIND, Optional virtualCard As CARD_KIND = CARD_KIND.NULL) As Boolean
        Dim DeviceIDToSet As New DeviceID()
        Dim offset As Integer = 0
        Dim rowsToProcess As DataRow() = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device"))
        Dim rowsListToProcess As List(Of DataRow) = (From row In rowsToProcess Order By row("FromCol")).ToList()
        Dim tempDeviceID As New DeviceID()
        For objRowIndex As Integer = 0 To rowsListToProcess.Count - 1
            Try
                'get the current column index to be set. (Deveice_1 = fromCOl of the relevant row in MDT, Device_2 = fromCol + 1, etc)
                Dim newCol As Integer = CInt(rowsListToProcess(objRowIndex)("FromCol") + If(offset > 0, offset, 0))
                'get the current row index in the metadata table
                Dim rowindex As Integer = MetadataTable.Rows.IndexOf(rowsListToProcess(objRowIndex))


                'get the current device number (to make the device ID of the current row of fromcol and tocol)
                Dim fName As Object = rowsListToProcess(objRowIndex)("FieldName")
                Dim devName = fName.Split("_")(1).Replace("Device", "")
                Dim foundDevicesTempList As New List(Of Integer)
                ' Virtual-card devices are added first, but the sort below reorders both sources
                ' together.
                If virtualCard <> CARD_KIND.NULL Then
                    foundDevicesTempList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(devName, virtualCard, True))
                End If
                foundDevicesTempList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(devName, cardKind, True))
                Dim currentindexinDevicesTempList As Integer = 0
                ' An empty list gives zero-length arrays, so no rows are added and the template is
                ' simply removed.
                Dim DeviceNumbers(foundDevicesTempList.Count - 1) As Integer
                Dim TempListOrdered(foundDevicesTempList.Count - 1) As Integer

                'Insert the device numbers into an array to sort them
                For i As Integer = 0 To foundDevicesTempList.Count - 1
                    tempDeviceID.DeviceID = foundDevicesTempList(i)
                    DeviceNumbers(i) = tempDeviceID.DeviceNumber
                Next
                'Sort the array
                Array.Sort(DeviceNumbers)

                'Insert in order the DeviceIDs into a new deviceList
                For j As Integer = 0 To DeviceNumbers.Count - 1
                    ' For each sorted number, the whole list is scanned for a matching ID. If two
                    ' IDs share a DeviceNumber, the later one in the list fills both slots and the
                    ' other is dropped.
                    For i As Integer = 0 To foundDevicesTempList.Count - 1
                        tempDeviceID.DeviceID = foundDevicesTempList(i)
                        If tempDeviceID.DeviceNumber = DeviceNumbers(j) Then
                            TempListOrdered(j) = tempDeviceID.DeviceID
                        End If
                    Next
                Next

                ' The list is refilled in number order; for example, IDs with numbers 4, 1, 2 come
                ' out as the IDs for 1, 2, 4.
                foundDevicesTempList.Clear()
                foundDevicesTempList.AddRange(TempListOrdered)
                For Each foundDeviceID As Integer In foundDevicesTempList

                    DeviceIDToSet.DeviceID = foundDeviceID
                    Dim tocol As Short = increase(newCol)
                    Dim newRow As DataRow = MetadataTable.NewRow
                    newRow.ItemArray = DirectCast(MetadataTable.Rows(rowindex).ItemArray.Clone, Object())
                    newRow("FieldName") = String.Concat(fName, "_", DeviceIDToSet.DeviceNumber + 1)
                    ' Program-channel outputs get a caret in their header text.
                    If DeviceIDToSet.IOType <> DeviceIOType.DO_PROGRAM_CHANNEL Then
                        newRow("HeaderText") = If(newRow("HeaderText") = "0", (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("HeaderText")}{DeviceIDToSet.DeviceNumber + 1}")
                        newRow("MobileHeaderText") = If(newRow("MobileHeaderText") = "0", (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("MobileHeaderText")}{DeviceIDToSet.DeviceNumber + 1}")


                    Else
                        ' A "0" header becomes "^ " plus the number; otherwise HeaderText just
                        ' gets the number appended without a caret.
                        newRow("HeaderText") = If(newRow("HeaderText") = "0", "^ " & (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("HeaderText")}{DeviceIDToSet.DeviceNumber + 1}")
                        ' In the mobile text, + binds tighter than &, so DeviceNumber 2 appends
                        ' "^3".
                        newRow("MobileHeaderText") = If(newRow("MobileHeaderText") = "0", "^ " & (DeviceIDToSet.DeviceNumber + 1).ToString(), $"{newRow("MobileHeaderText")}{"^" & DeviceIDToSet.DeviceNumber + 1}")

                    End If
                    newRow("FromCol") = tocol
                    newRow("ToCol") = tocol
                    MetadataTable.Rows.InsertAt(newRow, rowindex + 1 + increase(currentindexinDevicesTempList))
                    offset += 1
                Next
                ' Same bookkeeping as the first overload: offset nets N - 1 for each template.
                offset -= 1
                MetadataTable.Rows.RemoveAt(rowindex)

            Catch ex As Exception
                ' Logs under the same names as the other overload and stops at the first failing
                ' template, leaving earlier expansions in place.
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, , , , , RNBL_ERRORS_CODES.NONE)
                Return False
            End Try
        Next
        Return True
    End Function

#End Region
End Class
