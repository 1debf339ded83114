' Base for PlatinumPro tables, adding configuration wiring, a copy dispatched by direction, and
' expansion of device placeholder rows in the metadata table. Assigning Configurator pulls the
' program, IO map and hardware setups from it, logging each failure on its own so one failed
' lookup does not stop the others. CopyData routes through m_objCopyData to overridable transmit
' and receive hooks. Both AddDevicesRowsToMDT overloads replace every metadata row whose FieldName
' contains "Device" with one row per device ID from DevicesGroupsManager, so that property must be
' set first.
Imports System.Windows.Forms
Imports ControllerConfiguration
Imports DevicesGroupsManager
Imports DalnoMex
Imports SolnoLio

Public Class cPlatinumProTable
    Inherits cPlatinumTable
    ''' <summary>
    ''' The two slots are filled in New: 0 for transmit and 1 for receive. CopyData indexes this
    ''' array with the numeric DataDirection value, so any value other than 0 or 1 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Protected m_objCopyData(1) As Action(Of DataDirection)

    Protected m_objDevicesGroupsManager As cDevicesGroupsManager
    Protected m_objConfigurator As clsControllerConfiguratorManager
    ''' <summary>
    ''' These are filled by the Configurator setter from the assigned manager.
    ''' </summary>
    Protected m_objProgramSetup As cProgramConfigData, m_objIOMap As IOMap, m_objHardwareSetup As CardsConfigData
    Protected m_intCardTotalChannels As Short
    Protected m_enumDataDirection As DataDirection

    Protected m_enumZoneInletOpMode As ZoneInletOperationMode = ZoneInletOperationMode.TwinMode

    Public Property Configurator() As clsControllerConfiguratorManager
        Set(value As clsControllerConfiguratorManager)
            Try
                m_objConfigurator = value
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign Manager:" & vbNewLine & ex.ToString)
            End Try


            ' If value is Nothing, each GetConfiguration call below throws and is only logged. The
            ' previous program, IO map and hardware fields then stay as they were.
            Try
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
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.Hardware)
            Catch ex As Exception
                WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While tring to assign Hardware Setup:" & vbNewLine & ex.ToString)
            End Try
        End Set
        Get
            Return m_objConfigurator
        End Get
    End Property

    Public Property DevicesGroupsManager() As cDevicesGroupsManager
        Set(value As cDevicesGroupsManager)
            m_objDevicesGroupsManager = value
        End Set
        Get
            Return m_objDevicesGroupsManager
        End Get
    End Property
    Public Property ZoneInletOpMode() As ZoneInletOperationMode
        Set(value As ZoneInletOperationMode)
            m_enumZoneInletOpMode = value
        End Set
        Get
            Return m_enumZoneInletOpMode
        End Get
    End Property

    ''' <summary>
    ''' Working fields that the scale tables read. The engine hands AsBroBre and ScaleModeBro on by
    ''' name through the preferences, and ProgramConfig sets them from the installation data.
    ''' </summary>
    Protected m_enumAsBroBre As BroAsBre
    Protected m_enumScaleModeBro As ScaleModeBro
    Protected m_enumCurveSelectorBre As CurveSelectorBre
    ''' <summary>
    ''' A trace line for the debugger's output window.
    ''' </summary>
    Protected Sub DebugPrint(ByVal Source As String, ByVal Message As String)
        Debug.WriteLine(Source & ": " & Message)
    End Sub
    ' The rest of the installation data that ProgramConfig copies out.
    Protected m_enumFeedByQuantity As Byte
    Protected m_enumTHI As THI_Mode
    Protected m_enumCoolRamping As Byte
    Protected m_enumLengthUnit As LengthUnits
    Public Property AsBroBre As BroAsBre
        Get
            Return m_enumAsBroBre
        End Get
        Set(value As BroAsBre)
            m_enumAsBroBre = value
        End Set
    End Property
    Public Property ScaleModeBro As ScaleModeBro
        Get
            Return m_enumScaleModeBro
        End Get
        Set(value As ScaleModeBro)
            m_enumScaleModeBro = value
        End Set
    End Property
    ' The breeder curve selection, which the bird weight tables read as CurveSelectorBre.
    Public Property CurveSelectorBre As CurveSelectorBre
        Get
            Return m_enumCurveSelectorBre
        End Get
        Set(value As CurveSelectorBre)
            m_enumCurveSelectorBre = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike ConfigurationData's setter, this one computes rows only when the size is read from
    ''' the controller. It reallocates conv_buf on every assignment.
    ''' </summary>
    Public Overrides Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' "/" is floating-point division, so a partial record is rounded rather than
                ' dropped when the result is stored as a whole number. For example, 14 bytes over
                ' 4-byte records gives 3.5, which is stored as 4.
                m_intTableTotalRows = m_intTotalTableDataSize / m_intRecordSize
            End If
            ' ReDim takes an upper bound, so conv_buf gets size + 1 bytes (indices 0 to size).
            ' This leaves room for data that starts at index 1.
            ReDim conv_buf(m_intTotalTableDataSize)
        End Set
    End Property

    Sub New()
        MyBase.New()

        'inseart a copy action
        m_objCopyData(0) = AddressOf CopyDataForTransmit
        ' The hooks take no parameter; VB's relaxed delegate conversion drops the argument, so
        ' hooks learn the direction from m_enumDataDirection.
        m_objCopyData(1) = AddressOf CopyDataForReceive

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The direction is stored before the hook runs so the hook can read it.
        m_enumDataDirection = data_direction
        m_objCopyData(data_direction).Invoke(data_direction)
    End Sub

    ''' <summary>
    ''' Empty by default; a table that does not override this copies nothing for transmit.
    ''' </summary>
    Protected Overridable Sub CopyDataForTransmit()

    End Sub

    ''' <summary>
    ''' Empty by default; a table that does not override this leaves its data unchanged on receive.
    ''' </summary>
    Protected Overridable Sub CopyDataForReceive()

    End Sub

    ''' <summary>
    ''' No-op unless a table overrides it to fill grid rows.
    ''' </summary>
    Public Overridable Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
    End Sub

    ''' <summary>
    ''' No-op unless a table overrides it to read grid edits back.
    ''' </summary>
    Public Overridable Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
    End Sub

    Protected Overrides Function AddDevicesRowsToMDT(deviceIOType As TypeOfIO) As Boolean
        Dim counter As Integer = 0
        ' This matches FieldName containing "Device" anywhere. The rows are sorted by FromCol and
        ' copied into a list first, because the loop inserts into and removes from MetadataTable
        ' while it runs.
        For Each row As DataRow In MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device")).ToList.OrderBy(Function(r) r.Item("FromCol")).ToList
            Try
                ' counter is the net number of columns that earlier expansions added. For example,
                ' a first placeholder with three devices leaves counter at 2, so a placeholder
                ' originally at column 6 starts at column 8. A negative count, left by a
                ' placeholder with no devices, is treated as zero.
                Dim fromColInDeviceRow As Integer = row.Item("FromCol") + If(counter > 0, counter, 0)
                ' The index is looked up per row because earlier insertions and removals shift
                ' positions.
                Dim rowIndex As Integer = MetadataTable.Rows.IndexOf(row)
                Dim fieldName = row.Item("FieldName")
                ' The kind is the text after the first underscore with "Device" removed:
                ' prefix_KindDevice gives Kind. A name with no underscore throws, which is logged,
                ' and the method returns False.
                Dim cardKind = fieldName.Split("_")(1).Replace("Device", "")
                ' If the list is empty, the template is still removed and no copy replaces it.
                Dim MDOnumbers As List(Of Integer) = m_objDevicesGroupsManager.GroupDevicesIDs(cardKind, deviceIOType, True)
                Dim id As Integer = 0
                For Each devNum As Integer In MDOnumbers
                    Dim devID As New DeviceID With {.DeviceID = devNum}

                    Dim curent_col As Short = fromColInDeviceRow.increase
                    Dim dr As DataRow = MetadataTable.NewRow()

                    'duplicate the row
                    dr.ItemArray = MetadataTable.Rows(rowIndex).ItemArray.Clone

                    ' "+" binds tighter than "&", so the suffix is the 1-based device number:
                    ' device number 0 gives "_1". A header of "0" means the number alone is shown.
                    dr("FieldName") = fieldName & "_" & devID.DeviceNumber + 1
                    dr("HeaderText") = If(dr("HeaderText") = "0", (devID.DeviceNumber + 1).ToString, String.Format("{0}{1}", dr("HeaderText"), devID.DeviceNumber + 1))
                    dr("MobileHeaderText") = If(dr("MobileHeaderText") = "0", (devID.DeviceNumber + 1).ToString, String.Format("{0}{1}", dr("MobileHeaderText"), devID.DeviceNumber + 1))

                    dr("FromCol") = curent_col
                    dr("ToCol") = curent_col


                    ' Copies are inserted after rowIndex, so the template stays at rowIndex for
                    ' the RemoveAt below.
                    MetadataTable.Rows.InsertAt(dr, rowIndex + 1 + id.increase)
                    counter += 1
                Next
                ' The template's own column is reused, so the net gain is the device count minus
                ' one.
                counter -= 1
                MetadataTable.Rows.RemoveAt(rowIndex)
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT",
                                                    m_intControllerID,
                                                    m_intTableCommandID,
                                                    ex.ToString)
                ' A failure ends the whole expansion and returns False. Rows and copies inserted
                ' before it stay in the table.
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' This is the same expansion, but IDs are fetched by card kind, with an optional virtual card
    ''' kind's devices gathered first. The IDs are then reordered by device number, and MDI relay
    ''' devices get a caret in their headers.
    ''' </summary>
    Protected Overrides Function AddDevicesRowsToMDT(cardKind As CARD_KIND, Optional ByVal virtualCard As CARD_KIND = CARD_KIND.CARD_NONE) As Boolean
        Dim counter As Integer = 0
        For Each row As DataRow In MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device")).ToList.OrderBy(Function(r) r.Item("FromCol")).ToList
            Try
                Dim fromColInDeviceRow As Integer = row.Item("FromCol") + If(counter > 0, counter, 0)
                Dim rowIndex As Integer = MetadataTable.Rows.IndexOf(row)
                Dim fieldName = row.Item("FieldName")
                Dim cardKindFromRow = fieldName.Split("_")(1).Replace("Device", "")

                Dim MDOnumbers As New List(Of Integer)
                If virtualCard <> CARD_KIND.CARD_NONE Then
                    MDOnumbers.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(cardKindFromRow, virtualCard, True))
                End If
                MDOnumbers.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(cardKindFromRow, cardKind, True))

                Dim id As Integer = 0

                ' With no devices the upper bound is -1, giving empty arrays and no copies.
                Dim devnums(MDOnumbers.Count - 1) As Integer
                Dim devnumsInOrder(MDOnumbers.Count - 1) As Integer

                For i = 0 To MDOnumbers.Count - 1
                    Dim devID As New DeviceID With {.DeviceID = MDOnumbers(i)}
                    devnums(i) = devID.DeviceNumber
                Next i

                Array.Sort(devnums)

                ' For each sorted number, the ID with that number is taken. The inner loop keeps
                ' the last match, so if two IDs share a device number, both slots get the later
                ' ID.
                For i = 0 To devnums.Count - 1
                    For idx As Integer = 0 To MDOnumbers.Count - 1
                        Dim devID As New DeviceID With {.DeviceID = MDOnumbers(idx)}
                        If devID.DeviceNumber = devnums(i) Then
                            devnumsInOrder(i) = devID.DeviceID
                        End If
                    Next
                Next

                MDOnumbers.Clear()
                MDOnumbers.AddRange(devnumsInOrder)


                For Each devNum As Integer In MDOnumbers
                    Dim devID As New DeviceID With {.DeviceID = devNum}

                    Dim curent_col As Short = fromColInDeviceRow.increase
                    Dim dr As DataRow = MetadataTable.NewRow()

                    'duplicate the row
                    dr.ItemArray = MetadataTable.Rows(rowIndex).ItemArray.Clone

                    dr("FieldName") = fieldName & "_" & devID.DeviceNumber + 1
                    ' A non-relay header is the number alone, or the header text followed by the
                    ' number.
                    If devID.IOType <> DeviceIOType.MDIRelay Then
                        dr("HeaderText") = If(dr("HeaderText") = "0", (devID.DeviceNumber + 1).ToString, String.Format("{0}{1}", dr("HeaderText"), devID.DeviceNumber + 1))
                        dr("MobileHeaderText") = If(dr("MobileHeaderText") = "0", (devID.DeviceNumber + 1).ToString, String.Format("{0}{1}", dr("MobileHeaderText"), devID.DeviceNumber + 1))
                    Else
                        ' For MDI relays, a bare header becomes "^ n". With a text prefix, the
                        ' desktop header gets no caret, while the mobile header gets "^n", for
                        ' example "^3" for device number 2.
                        dr("HeaderText") = If(dr("HeaderText") = "0", "^ " & (devID.DeviceNumber + 1).ToString, String.Format("{0}{1}", dr("HeaderText"), devID.DeviceNumber + 1))
                        dr("MobileHeaderText") = If(dr("MobileHeaderText") = "0",
                                                                            "^ " & (devID.DeviceNumber + 1).ToString,
                                                                            String.Format("{0}{1}", dr("MobileHeaderText"),
                                                                            "^" & devID.DeviceNumber + 1))
                    End If

                    dr("FromCol") = curent_col
                    dr("ToCol") = curent_col


                    MetadataTable.Rows.InsertAt(dr, rowIndex + 1 + id.increase)
                    counter += 1
                Next
                counter -= 1
                ' With zero devices counter drops by one, reflecting the removed column.
                MetadataTable.Rows.RemoveAt(rowIndex)
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT",
                                                    m_intControllerID,
                                                    m_intTableCommandID,
                                                    ex.ToString)
                Return False
            End Try
        Next
        Return True
    End Function
End Class
