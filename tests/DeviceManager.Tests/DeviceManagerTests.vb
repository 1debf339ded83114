Imports DalnoMex

Public Class DeviceManagerTests

    Private Shared Function GroupName(ByVal GroupID As Byte) As String
        Return "Group " & GroupID
    End Function

    ''' <summary>
    ''' Groups 1 (4 relays) and 2 (2 relays), built the way the managers are fed: translator first,
    ''' then the groups.
    ''' </summary>
    Private Shared Function NewManager(Of T As {clsIOTypeManager, New})() As T
        Dim objManager As New T
        objManager.DevicesGroupIDsTranslator = AddressOf GroupName
        objManager.AddGroup(New structDeviceGroupAttribute(1, 4, enumIOType.Relay))
        objManager.AddGroup(New structDeviceGroupAttribute(2, 2, enumIOType.Relay))
        Return objManager
    End Function

    Private Shared Function ID(ByVal GroupID As Byte, ByVal Number As Short) As Integer
        Return DeviceIDBuilder(GroupID, Number, enumIOType.Relay).DeviceID
    End Function

    <Fact>
    Public Sub DeviceIDBuilderPacksGroupAndNumberThatTheParserReadsBack()
        Dim intID As Integer = DeviceIDBuilder(2, 5, enumIOType.AnalogOutput).DeviceID

        Dim objParsed As DeviceID = DeviceIDParser(intID)

        Assert.Equal(CByte(2), objParsed.GroupID)
        Assert.Equal(CShort(5), objParsed.DeviceNumber)
        Assert.Equal(2 + 5 * 256 + 1 * 16777216, intID)
    End Sub

    <Fact>
    Public Sub IOTypeManagerConnectsDevicesToIOsAndFindsThemBack()
        Dim objManager = NewManager(Of clsIOTypeManager)()

        objManager.ConnectDeviceToIO(ID(1, 2), 7)

        Assert.Equal(7, objManager.GetDeviceIONumber(ID(1, 2)))
        Dim strctAttr = objManager.GetIOAttributeByIONumber(7)
        Assert.Equal(ID(1, 2), strctAttr.DeviceID.DeviceID)
        Assert.True(objManager.DeviceExist(1, 2))
        Assert.True(objManager.GroupExist(1))
        Assert.False(objManager.GroupExist(2))

        objManager.DisconnectDeviceFromIO(ID(1, 2))

        Assert.Equal(0, objManager.GetDeviceIONumber(ID(1, 2)))
        Assert.Equal(0, objManager.GetIOAttributeByIONumber(7).DeviceID.DeviceID)
        Assert.False(objManager.GroupExist(1))
    End Sub

    <Fact>
    Public Sub AnIOHeldByOneDeviceMovesToTheNextDeviceConnectedToIt()
        Dim objManager = NewManager(Of clsIOTypeManager)()
        objManager.ConnectDeviceToIO(ID(1, 1), 9)

        objManager.ConnectDeviceToIO(ID(2, 0), 9)

        Assert.Equal(ID(2, 0), objManager.GetIOAttributeByIONumber(9).DeviceID.DeviceID)
        Assert.False(objManager.DeviceExist(1, 1))
        Assert.False(objManager.GroupExist(1))
        Assert.True(objManager.GroupExist(2))
    End Sub

    <Fact>
    Public Sub GroupsWithNoDevicesOrARepeatedIDAreNotAdded()
        Dim objManager = NewManager(Of clsIOTypeManager)()

        objManager.AddGroup(New structDeviceGroupAttribute(3, 0, enumIOType.Relay))
        objManager.AddGroup(New structDeviceGroupAttribute(1, 9, enumIOType.Relay))

        Assert.Equal(New Byte() {1, 2}, objManager.DevicesGroupIDs)
        Assert.Equal(6, objManager.DeviceMap().Count)
        ' A device of a group that does not exist has no IO, and connecting it throws.
        Assert.Equal(0, objManager.GetDeviceIONumber(ID(3, 0)))
        Assert.Throws(Of KeyNotFoundException)(Sub() objManager.ConnectDeviceToIO(ID(3, 0), 4))
    End Sub

    <Fact>
    Public Sub ConnectedDevicesAreStillFoundAfterAGroupWithNoDevicesIsOffered()
        Dim objManager = NewManager(Of clsIOTypeManager)()
        objManager.ConnectDeviceToIO(ID(1, 2), 7)

        objManager.AddGroup(New structDeviceGroupAttribute(3, 0, enumIOType.Relay))

        Assert.True(objManager.DeviceExist(1, 2))
        Assert.False(objManager.DeviceExist(3, 0))
    End Sub

    <Fact>
    Public Sub DeviceAndIOMapsListTheGroupsDevices()
        Dim objManager = NewManager(Of clsIOTypeManager)()
        objManager.ConnectDeviceToIO(ID(2, 1), 12)
        Dim objMap As SortedList(Of Integer, structIOAttribute) = Nothing

        objManager.IOMap(objMap)

        Assert.Equal(New Integer() {12}, objMap.Keys.ToArray())
        Assert.Equal("Group 2", objMap(12).DeviceGroupName)
        Assert.Equal(DeviceStatus.Connected, objMap(12).IOStatus)
        Dim lstDevices = objManager.DeviceMap()
        Assert.Equal(ID(1, 0), lstDevices(0).DeviceID.DeviceID)
        Assert.Equal(DeviceStatus.Disconnected, lstDevices(0).IOStatus)
    End Sub

    <Fact>
    Public Sub RelayManagerCountsActiveRelaysPerGroupAndInAll()
        Dim objManager = NewManager(Of clsRelayDeviceManager)()

        objManager.ConnectDeviceToRelay(ID(1, 0), 3, IO_STATE.IO_On)
        objManager.ConnectDeviceToRelay(ID(2, 1), 4, IO_STATE.IO_On)
        objManager.ConnectDeviceToRelay(ID(1, 3), 5)

        Assert.Equal(2, objManager.NumberOfActiveRelays())
        Assert.Equal(1, objManager.NumberOfActiveRelays(1))
        Assert.Equal(0, objManager.NumberOfActiveRelays(7))
        Assert.Equal(IO_STATE.IO_On, objManager.RelayStatus(ID(1, 0)))
        Assert.Equal(IO_STATE.IO_Off, objManager.RelayStatus(ID(1, 3)))
        Assert.Equal(6, objManager.TotalRelays)
    End Sub

    <Fact>
    Public Sub SettingARelayStatusKeepsTheActiveCountInStep()
        Dim objManager = NewManager(Of clsRelayDeviceManager)()
        objManager.ConnectDeviceToRelay(ID(1, 0), 3, IO_STATE.IO_On)

        objManager.RelayStatus(ID(1, 0)) = IO_STATE.IO_Off
        objManager.RelayStatus(ID(1, 2)) = IO_STATE.IO_NotConnect

        Assert.Equal(IO_STATE.IO_Off, objManager.RelayStatus(ID(1, 0)))
        Assert.Equal(0, objManager.NumberOfActiveRelays())
        objManager.RelayMode(ID(1, 0)) = RELAY_MODE.Auto
        Assert.Equal(RELAY_MODE.Auto, objManager.RelayMode(ID(1, 0)))
    End Sub

End Class
