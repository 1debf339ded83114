Imports DalnoMex

''' <summary>
''' CommunicationManager's jobs over each protocol: RNP (GalneNix's clsRNP) on the serial line, and the
''' request folders (RNMultiCommPortAdapter's VelvonoNetAPI) served by the gateway stand-in, both from one farm.
''' </summary>
Public Class CommunicationManagerTests
    Implements IClassFixture(Of Farm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As Farm)
        m_farm = farm
    End Sub

    Private Function ConnectedRNP() As CommunicationManager
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.GalneNix, TransportersType.Serial)
        manager.Connect(5000, m_farm.HostPty, 9600)
        Return manager
    End Function

    ' Pings, finds the table's size, reads it, writes another table and reads that back.
    Private Sub ReadWriteAndReadBack(assembly As MessageAssembly, command As Short)
        Dim size(4) As Byte
        Assert.True(assembly.GetCommandSize(size, 1, 5, 4, 1))
        Assert.Equal(300, BitConverter.ToInt32(size, 1))

        Dim table(300) As Byte
        Assert.True(assembly.ReadMessage(table, 1, 5, 300, 0, 1))
        Assert.Equal(Farm.Command5, table.Skip(1).ToArray())

        Dim written(200) As Byte
        For i = 1 To 200
            written(i) = CByte(255 - i)
        Next
        Assert.True(assembly.TransmitMessage(written, 1, command, 200, 0, 1))
        Dim readBack(200) As Byte
        Assert.True(assembly.ReadMessage(readBack, 1, command, 200, 0, 1))
        Assert.Equal(written.Skip(1).ToArray(), readBack.Skip(1).ToArray())
        Assert.Equal(written.Skip(1).ToArray(), File.ReadAllBytes(Path.Combine(m_farm.FarmFolder, "1", command & ".bin")))
    End Sub

    <Fact>
    Public Sub RNP_ConnectsPingsAndReadsWritesAndReadsBackATable()
        Dim manager As CommunicationManager = ConnectedRNP()
        Try
            Assert.Equal(CInt(BaseTransport.Connection_Status.CONNECTED), manager.ConnectionStatus)
            Assert.Equal(m_farm.HostPty, manager.PortInUse)
            Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
            Dim version, unitType As Integer
            Dim bigEndian As Boolean
            Assert.True(assembly.Ping(2, version, unitType, bigEndian))
            Assert.Equal(40, unitType)
            Assert.True(bigEndian)
            Assert.Equal(6, version)
            ReadWriteAndReadBack(assembly, 6)
        Finally
            manager.CloseCommunicationPort()
        End Try
    End Sub

    <Fact>
    Public Sub RNP_ReadsHistoryDatabaseAndMainScreenBlocks()
        Dim manager As CommunicationManager = ConnectedRNP()
        Try
            Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
            Dim history(20) As Byte
            Assert.True(assembly.ReadHistoryMessage(history, 1, 5, 20, 40, 1, 20, 300))
            Assert.Equal(Farm.Command5.Skip(40).Take(20).ToArray(), history.Skip(1).ToArray())
            ' Both are read into the buffer from index 0; the database read adds its checksum byte.
            Dim record(16) As Byte
            Assert.True(assembly.ReadDBMessage(record, 1, 5, 16, 2, 1))
            Assert.Equal(Farm.Command5.Skip(32).Take(16).ToArray(), record.Take(16).ToArray())
            Dim screen(10) As Byte
            Assert.True(assembly.ReadMainScreen(screen, 1, 5, 10, 100, 1))
            Assert.Equal(Farm.Command5.Skip(100).Take(10).ToArray(), screen.Take(10).ToArray())
        Finally
            manager.CloseCommunicationPort()
        End Try
    End Sub

    <Fact>
    Public Sub RNP_DisconnectRequestStopsReadsUntilConnectedAgain()
        Dim events As New clsEventsManager()
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.GalneNix, TransportersType.Serial, events:=events)
        manager.Connect(5000, m_farm.HostPty, 9600)
        Try
            Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
            Dim table(10) As Byte
            events.Raise_Event(clsEventsManager.Events.DisconnectRequestByUser)
            Assert.False(assembly.ReadMessage(table, 1, 5, 10, 0, 1))
            manager.Connect(5000, m_farm.HostPty, 9600)
            Assert.True(assembly.ReadMessage(table, 1, 5, 10, 0, 1))
        Finally
            manager.CloseCommunicationPort()
        End Try
        Assert.Equal(CInt(BaseTransport.Port_Status.PORT_CLOSE), manager.PortStatus(m_farm.HostPty))
    End Sub

    <Fact>
    Public Sub Serial_MissingPortIsReportedAsTheCommunicationError()
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.GalneNix, TransportersType.Serial)
        manager.Connect(5000, Path.Combine(m_farm.Folder, "noSuchPort"), 9600)
        Assert.Equal(CommunicationErrorCodes.CE_ComPortNotExist, manager.CommunicationError.ErrorCode)
        Assert.Equal(CInt(BaseTransport.Connection_Status.DISCONNECTED), manager.ConnectionStatus)
    End Sub

    <Fact>
    Public Sub RNP_AbsentUnitTimesOut()
        Dim manager As CommunicationManager = ConnectedRNP()
        Try
            Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
            Dim version, unitType As Integer
            Assert.False(assembly.Ping(9, version, unitType, False))
            Dim table(10) As Byte
            Assert.False(assembly.ReadMessage(table, 9, 5, 10, 0, 1))
        Finally
            manager.CloseCommunicationPort()
        End Try
    End Sub

    <Fact>
    Public Sub RequestFolders_PingReadWriteAndReadBackATable()
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.VelvonoNetMultiPortAdapter, TransportersType.None)
        Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
        Dim version, unitType As Integer
        Dim bigEndian As Boolean = True
        Assert.True(assembly.Ping(1, version, unitType, bigEndian))
        Assert.Equal(20, unitType)
        Assert.False(bigEndian)
        ReadWriteAndReadBack(assembly, 7)
    End Sub

    <Fact>
    Public Sub RequestFolders_FindHousesAndRooms()
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.VelvonoNetXMLMultiPortAdapter, TransportersType.None)
        Dim houses As New XElement("XMLRequest")
        Assert.True(manager.GetHouses(houses, "GetHouses"))
        Dim found = houses.Descendants("Entity").Where(Function(e) CStr(e.Attribute("name")) = "GetHouses").Single()
        Assert.Equal({"1", "2"}, Addresses(found))

        Dim rooms As New XElement("XMLRequest")
        Assert.True(manager.GetRooms(rooms, 1, "GetRooms"))
        Assert.Equal({"1", "2", "3"}, Addresses(rooms.Descendants("Entity").Where(Function(e) CStr(e.Attribute("name")) = "GetRooms").Single()))
    End Sub

    Private Shared Function Addresses(list As XElement) As String()
        Return list.Descendants("Property").Where(Function(p) CStr(p.Attribute("name")) = "DeviceAddress").Select(Function(p) CStr(p.Attribute("value"))).OrderBy(Function(a) a).ToArray()
    End Function

    <Fact>
    Public Sub RequestFolders_ControllerErrorFileGivesItsCode()
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.VelvonoNetMultiPortAdapter, TransportersType.None)
        Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
        Dim table(10) As Byte
        Assert.False(assembly.ReadMessage(table, 2, 5, 10, 0, 1))
        Assert.Equal(ProtocolError.NackAdd, assembly.GetProtocolError())
    End Sub

    <Fact>
    Public Sub RequestFolders_NoGatewayTimesOut()
        Dim unserved As String = Path.Combine(m_farm.Folder, "unserved")
        Dim manager As CommunicationManager = m_farm.NewManager(Protocols.VelvonoNetMultiPortAdapter, TransportersType.None,
                                                                Function(name) Path.Combine(unserved, name) & Path.DirectorySeparatorChar)
        Dim assembly = DirectCast(manager.MessageAssembly, MessageAssembly)
        Dim table(10) As Byte
        Assert.False(assembly.ReadMessage(table, 1, 5, 10, 0, 1))
        Assert.Equal(ProtocolError.NackTimeout, assembly.GetProtocolError())
    End Sub
End Class
