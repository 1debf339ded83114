' Lays out and reads a level table of inlet, attic, tunnel and curtain targets for a controller,
' extending the Layers version of the same table. InitializeTable counts the connected digital
' devices in each enabled group to size the table. CopyDataForReceive then parses one record per
' device from conv_buf and notes the first device number met in each group. SetDevicesColumnIndex
' places each record in a grid column, choosing the Layers or Bro layout by platform type, and
' UpdateStruct later copies edited grid values back into the records in that column order. The
' layout depends on the group counts and first device numbers, so the calls must run in that
' order.
Imports DalnoMex

Public Class VentAndCurtainLevelsBro
#Region "AC7000 power constructor"
    Inherits VentAndCurtainLevelsLayers

    ''' <summary>
    ''' Device number of the first AtticOpen record met while reading. It is set only while it is
    ''' still 0, and the attic column offset restarts when the layout meets this device again.
    ''' </summary>
    Private m_intFirstAtticDeviceNumber As Integer

    Public Sub New()
        MyBase.New()   
    End Sub


    '{{ ===================================================================
    '||  FUNCTION          : InitializeTable
    '||  DESCRIPTION       : Initialize table with controller params.
    '||  PARAMETERS        : ByVal TablePreferncesSet As Object -
    '||                       Table translation object
    '||                      ByVal RelatedObjects As List(Of Object) - Collection
    '||                       of dependencies objects (can be nothing)
    '||  RETURNS           : None
    '||
    '}} ===================================================================
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' Base initialization runs first, so the sizes set below are the ones left in force.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Two columns always exist, the target column and the inlet average, and each enabled
        ' group below adds its connected devices. Each record is 34 bytes: one UInt32 device type
        ' plus 30 one-byte target positions, as CopyDataForReceive reads them.
        m_intTableTotalColumns = 2
        m_intRecordSize = 34


        If (m_objProgramSetup.MinimumVentilation = YES_NO.YES) Then

            'Chack if Inlet low exist and add column accordingly
            If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.IO_DIGITAL)) Then
                ' One column is counted for zone inlets even outside ZONE mode, and in ZONE mode
                ' each connected device adds another, so 2 devices give 3. The Layers layout
                ' starts zone devices at column 3, so 2 plus this count is the next free column.
                m_intNumberOfZoneInlet = 1
                If (m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.ZONE) Then
                    m_intNumberOfZoneInlet += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.IO_DIGITAL)
                End If
                m_intTableTotalColumns += m_intNumberOfZoneInlet
            End If

            ' General inlets share a single column however many devices are connected.
            If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("InletOpen", TypeOfIO.IO_DIGITAL)) Then
                m_intNumberOfVent = 1
                m_intTableTotalColumns += m_intNumberOfVent
            End If

            'Chack if Attic exist and add column accordingly
            If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("AtticOpen", TypeOfIO.IO_DIGITAL)) Then
                m_intNumberOfAttic = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.IO_DIGITAL)
                m_intTableTotalColumns += m_intNumberOfAttic
            End If
        End If

        'Chack if Tunnel exist and add column accordingly
        If (m_objProgramSetup.TunnelVentilation = YES_NO.YES Or _
            m_objProgramSetup.SideVentSelection = SIDE_VENT.YES) Then

            ' Tunnel columns depend on tunnel or side vent selection, not on minimum ventilation.
            If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelOpen", TypeOfIO.IO_DIGITAL)) Then
                m_intNumberOfTunnel = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.IO_DIGITAL)
                m_intTableTotalColumns += m_intNumberOfTunnel
            End If
        End If

        'Chack if Curtains exist and add column accordingly
        If (m_objProgramSetup.NaturalVentilation = NaturalVent.OPEN_ONLY_CURTAIN Or _
            m_objProgramSetup.NaturalVentilation = NaturalVent.OPEN_ONLY_CURTAIN Or _
            m_objProgramSetup.NaturalVentilation = NaturalVent.OPEN_CURTAIN_AND_SIDE_VENTS) Then

            If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.IO_DIGITAL)) Then
                m_intNumberOfCurtains = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.IO_DIGITAL)
                m_intTableTotalColumns += m_intNumberOfCurtains
            End If
        End If

        ' Example: 2 fixed columns, zone inlet 3, inlet 1 and attic 2 give 8 columns, 8 * 34 = 272
        ' bytes and 6 device records to read.
        m_intTotalTableDataSize = m_intTableTotalColumns * m_intRecordSize
        m_intTotalDevicesForRead = m_intTableTotalColumns - 2  'Two for headers
    End Sub

#End Region

#Region "Save configuration to controller"


#End Region 'Save configuration functionallity



#Region "Read structure from datagrid object if changes occured"


#End Region


#Region "Reading data from controller"
    Protected Overrides Sub CopyDataForReceive()

        ' Reading starts at offset 1 of conv_buf, and the same offset variable is passed to every
        ' ElementConverterA call in the loop.
        Dim intbuff As Integer = 1
        Dim objStruct As VentAndCurtain
        Dim DeviceName As String = ""
        Dim uiGenericVal As UInt32
        Dim ubGenericVal As Byte

        Try
            ' The list is rebuilt on each read, so repeated reads do not pile up records.
            m_listStructVentAndCurtain.Clear()

            For X = 0 To m_intTotalDevicesForRead - 1
                objStruct = New VentAndCurtain(30)

                ' The leading UInt32 is the device's IO type. NOT_CONNECTED_IO marks a record with
                ' no device, which becomes the inlet average column.
                DalnoMex.Utilities.ElementConverterA(conv_buf, uiGenericVal, DataDirection.Read, intbuff)
                objStruct.VentType = uiGenericVal

                If objStruct.VentType <> DalnoMex.Utilities.NOT_CONNECTED_IO Then
                    DeviceName = m_objDevicesGroupsManager.GroupKeyName(objStruct.VentType)
                End If

                ' Only the first record seen in each group sets that group's first device number,
                ' with 0 meaning not seen yet. The layout methods reset their offset when they
                ' reach that device.
                Select Case DeviceName
                    Case "CurtainOpen"
                        If m_intFirstCurtainDeviceNumber = 0 Then
                            m_intFirstCurtainDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(objStruct.VentType)
                        End If

                    Case "TunnelOpen"
                        If m_intFirstTunnelDeviceNumber = 0 Then
                            m_intFirstTunnelDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(objStruct.VentType)
                        End If
                    Case "ZoneInletOpen"

                        If m_intFirstZoneDeviceNumber = 0 Then
                            m_intFirstZoneDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(objStruct.VentType)
                        End If

                    Case "AtticOpen"

                        If m_intFirstAtticDeviceNumber = 0 Then
                            m_intFirstAtticDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(objStruct.VentType)
                        End If

                End Select

                ' The 30 bytes after the type are the target positions, one per table row.
                For B As Byte = 1 To 30
                    DalnoMex.Utilities.ElementConverterA(conv_buf, ubGenericVal, DataDirection.Read, intbuff)
                    objStruct.listTargetPosition.Add(ubGenericVal)
                Next

                If objStruct.VentType <> DalnoMex.Utilities.NOT_CONNECTED_IO Then
                    Me.GetGridColumnHeaderString(objStruct.VentType, objStruct.DeviceColumnHeader)
                Else
                    objStruct.DeviceColumnHeader = "Inlet Avg."
                End If
                m_listStructVentAndCurtain.Add(objStruct)
            Next

            ' Columns are assigned only after the whole list and every group's first device number
            ' are known.
            SetDevicesColumnIndex()
        Catch ex As Exception
            ' Errors are logged and not rethrown, which leaves the records added before the
            ' failure in the list and skips the column layout.
            DalnoMex.Utilities.WriteErrorToFile("VentAndCurtainLevelsBro", "CopyDataForReceive", 0, 0, _
                             ex.Message, , , , , , )
        End Try
    End Sub

    Protected Overrides Sub SetDevicesColumnIndex()
        ' The 400 Digital and 400 Mini platforms use the layout with zone inlet columns. Every
        ' other platform uses the Bro layout.
        If (m_enumPlatinumType = DalnoMex.PlatinumType.Layers_400Digital) Or (m_enumPlatinumType = DalnoMex.PlatinumType.Layers_400Mini) Then
            SetDevicesColumnIndexLayers()
        Else
            SetDevicesColumnIndexBro()
        End If
    End Sub

    ''' <summary>
    ''' Columns run as follows: inlet average at 2, then attic devices, one inlet column, tunnel
    ''' devices, then curtains. Example with 2 attics, 1 inlet and 3 tunnels: attics take 2 and 3,
    ''' the inlet takes 4, tunnels take 5 to 7, and curtains start at 8. OffsetIndex counts within a
    ''' group and restarts at the group's first device, so each group's records are expected to
    ''' arrive together.
    ''' </summary>
    Protected Sub SetDevicesColumnIndexBro()
        Dim ChoosenVent As VentAndCurtain
        Dim ColumnIndex As Integer
        Dim OffsetIndex As Integer
        Dim DeviceName As String = String.Empty
        ColumnIndex = 1
        m_SortedstructVentAndCurtain.Clear()

        For Each ChoosenVent In m_listStructVentAndCurtain
            ' A record with no device is the inlet average and is placed at column 2.
            If ChoosenVent.VentType = DalnoMex.Utilities.NOT_CONNECTED_IO Then
                ColumnIndex = 2
            Else
                DeviceName = m_objDevicesGroupsManager.GroupKeyName(ChoosenVent.VentType)
            End If
            Select Case DeviceName
                Case "CurtainOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstCurtainDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + m_intNumberOfAttic + m_intNumberOfVent + m_intNumberOfTunnel + OffsetIndex
                    OffsetIndex += 1

                Case "AtticOpen"  'AMount of colums that alwayse exists (Target and inlet avg)
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstAtticDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + OffsetIndex
                    OffsetIndex += 1

                Case "InletOpen"
                    ColumnIndex = 2 + m_intNumberOfAttic

                Case "TunnelOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstTunnelDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + m_intNumberOfAttic + m_intNumberOfVent + OffsetIndex
                    OffsetIndex += 1
            End Select
            ChoosenVent.DeviceColumnIndex = ColumnIndex
            ' Keys are one less than the column, so the sorted list follows column order.
            m_SortedstructVentAndCurtain.Add(ColumnIndex - 1, ChoosenVent)
        Next
    End Sub

    ''' <summary>
    ''' This layout puts zone inlet columns first: inlet average at 2, zone devices from 3, then
    ''' attic, inlet, tunnel and curtain columns, each starting after the counts before it. Example
    ''' with zone count 3 (two devices) and 2 attics: zones take 3 and 4, attics take 5 and 6, and
    ''' the inlet takes 7. ColumnIndex and OffsetIndex are Byte here.
    ''' </summary>
    Protected Sub SetDevicesColumnIndexLayers()
        Dim ChoosenVent As VentAndCurtain
        Dim ColumnIndex As Byte
        Dim OffsetIndex As Byte
        Dim DeviceName As String = ""

        m_SortedstructVentAndCurtain.Clear()
        ColumnIndex = 1
        For Each ChoosenVent In m_listStructVentAndCurtain
            If ChoosenVent.VentType = DalnoMex.Utilities.NOT_CONNECTED_IO Then
                ColumnIndex = 2
            Else
                DeviceName = m_objDevicesGroupsManager.GroupKeyName(ChoosenVent.VentType)
            End If
            Select Case DeviceName
                Case "ZoneInletOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstZoneDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 3 + OffsetIndex
                    OffsetIndex += 1

                Case "AtticOpen"  'Amount of columns that alwayse exists (Target and inlet avg)
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstAtticDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + m_intNumberOfZoneInlet + OffsetIndex
                    OffsetIndex += 1

                Case "InletOpen"
                    ColumnIndex = 2 + m_intNumberOfZoneInlet + m_intNumberOfAttic

                Case "TunnelOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstTunnelDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + OffsetIndex
                    OffsetIndex += 1

                Case "CurtainOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(ChoosenVent.VentType) = m_intFirstCurtainDeviceNumber Then
                        OffsetIndex = 0
                    End If
                    ColumnIndex = 2 + m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + m_intNumberOfTunnel + OffsetIndex
                    OffsetIndex += 1

            End Select

            ChoosenVent.DeviceColumnIndex = ColumnIndex
            ' Here the key is the column itself. When two records map to one column, only the
            ' first is stored, but later ones still keep the DeviceColumnIndex they were given.
            If Not m_SortedstructVentAndCurtain.ContainsKey(ColumnIndex) Then
                m_SortedstructVentAndCurtain.Add(ColumnIndex, ChoosenVent)
            End If
        Next
    End Sub


#End Region

    ''' <summary>
    ''' Copies edited grid values back into the device records, walking the sorted records in column
    ''' order.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim target, colIdx As Integer

            Dim ChoosenVent As VentAndCurtain
            For colIdx = 2 To m_intTableTotalColumns - 1

                ' Keys(colIdx - 2) picks records by position in the sorted list, so the loop
                ' visits m_intTableTotalColumns - 2 records starting from the lowest column.
                ChoosenVent = m_SortedstructVentAndCurtain.Item(m_SortedstructVentAndCurtain.Keys(colIdx - 2))


                For target = 0 To 30 - 1
                    ' Each of the 30 target rows is taken from the grid column that the layout
                    ' gave this device.
                    ChoosenVent.listTargetPosition.Item(target) = dg_table.Item(target, ChoosenVent.DeviceColumnIndex)
                Next

           
            Next
        Catch ex As Exception
            ' Unlike reading, errors here are logged with the full exception text and rethrown to
            ' the caller.
            DalnoMex.Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
            Throw
        End Try

    End Sub

End Class
