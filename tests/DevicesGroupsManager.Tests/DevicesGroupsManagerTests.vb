Public Class DevicesGroupsManagerTests

    <Fact>
    Public Sub DeviceConnectedToGroupIsCountedAndFoundByChannel()
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 2, 7))
        Dim intID As Integer = manager.ToDeviceID(TUNNEL_FAN, 2, DeviceIOType.OUTPUT)

        Assert.Equal(1S, manager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output))
        Assert.Equal(1S, manager.TotalOutputDevicesConnected())
        Assert.Equal(1S, manager.TotalOutputDevicesConnectedForDisplay())
        Assert.Equal(1S, manager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.OUTPUT_Relay))
        Assert.True(manager.IsDeviceConnected("TunnelFan", 2, TypeOfIO.Output))
        Assert.False(manager.IsDeviceConnected("TunnelFan", 1, TypeOfIO.Output))
        Assert.Equal(intID, manager.GetDeviceIDByChannel(TypeOfIO.Output, CARD_KIND.OUTPUT_Relay, 7))
        Assert.Equal(7S, manager.RelayNumberByDeviceID(CUInt(intID)))
        Assert.Equal(New List(Of Integer) From {intID}, manager.GroupDevicesIDs("TunnelFan", TypeOfIO.Output))
        ' The group finds the device by its channel as well, and a channel no device holds gives 0.
        Dim group As cDeviceGroup = manager.GetGroup("TunnelFan", TypeOfIO.Output)
        Dim byChannel = GetType(cDeviceGroup).GetMethod("DeviceIDByChannelNumber", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.Equal(intID, CInt(byChannel.Invoke(group, {7US})))
        Assert.Equal(0, CInt(byChannel.Invoke(group, {9US})))
    End Sub

    <Fact>
    Public Sub DisconnectedDeviceIsNoLongerCountedOrFound()
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 2, 7), Relay(TUNNEL_FAN, 3, 8))

        manager.DisconnectDevice("TunnelFan", 2, TypeOfIO.Output)

        Assert.Equal(1S, manager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output))
        Assert.False(manager.IsDeviceConnected("TunnelFan", 2, TypeOfIO.Output))
        Assert.Equal(0, manager.GetDeviceIDByChannel(TypeOfIO.Output, CARD_KIND.OUTPUT_Relay, 7))
        Assert.NotEqual(0, manager.GetDeviceIDByChannel(TypeOfIO.Output, CARD_KIND.OUTPUT_Relay, 8))
    End Sub

    <Fact>
    Public Sub MergedDefinitionIsSavedUnderItsSignatureAndReadBack()
        Dim house As ControllerInfo = NewHouse()
        Dim first As cDevicesGroupsManager = NewManager(house, "SIG1")
        Assert.True(first.NewGroupDefinition)
        Assert.True(first.LoadDevicesGroupsDefinition(GroupMap(), Names()))
        Assert.True(first.SaveDeviceDefinition())

        Dim again As cDevicesGroupsManager = NewManager(house, "SIG1")
        Assert.False(again.NewGroupDefinition)
        Assert.False(again.SaveDeviceDefinition())
        Assert.Equal(4S, again.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output))
        Assert.Equal(2S, again.MaxDevicesInGroup("Temperature", TypeOfIO.Input))
        ' Groups the controller's map does not hold were dropped from the definition.
        Assert.False(again.IsGroupExist("Heat", TypeOfIO.Output))

        ' A new signature starts again from the base definition and deletes the older copy.
        Dim changed As cDevicesGroupsManager = NewManager(house, "SIG2")
        Assert.True(changed.NewGroupDefinition)
        Assert.True(changed.IsGroupExist("Heat", TypeOfIO.Output))
        Assert.Empty(Directory.GetFiles(modConsts.SettingFolder, "*SIG1*", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub AnAC2000DefinitionSavedUnderItsSignatureIsReadBack()
        Dim house As ControllerInfo = NewHouse()
        Dim first As cDevicesGroupsManager = NewManager(house, "SIG1", ControllerType.AC2000_BROILER)
        Assert.True(first.LoadDevicesGroupsDefinition(GroupMap(), Names()))
        Assert.True(first.SaveDeviceDefinition())

        Dim again As cDevicesGroupsManager = NewManager(house, "SIG1", ControllerType.AC2000_BROILER)
        Assert.False(again.NewGroupDefinition)
        Assert.Equal(4S, again.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output))
    End Sub

    <Fact>
    Public Sub ADeviceOfAGroupNotDefinedIsSkippedAndAnIDDisconnectsItsOwnDevice()
        ' Group 99 is not defined: its relay is passed over and the relays after it are connected.
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(99, 1, 5), Relay(TUNNEL_FAN, 2, 7), Relay(TUNNEL_FAN, 3, 8))
        Assert.True(manager.IsDeviceConnected("TunnelFan", 3, TypeOfIO.Output))

        manager.DisconnectDevice(CUInt(manager.ToDeviceID(TUNNEL_FAN, 2, DeviceIOType.OUTPUT)), New CardAttribute With {.CardKind = CARD_KIND.RELAY_CARD})

        Assert.False(manager.IsDeviceConnected("TunnelFan", 2, TypeOfIO.Output))
        Assert.True(manager.IsDeviceConnected("TunnelFan", 3, TypeOfIO.Output))
    End Sub

    <Fact>
    Public Sub MaximumByGroupNameAloneLooksInInputsThenOutputs()
        Dim manager As cDevicesGroupsManager = NewManager(NewHouse(), "SIG1")
        Assert.True(manager.LoadDevicesGroupsDefinition(GroupMap(), Names()))

        Assert.Equal(4S, manager.MaxDevicesInGroup("TunnelFan"))
        Assert.Equal(2S, manager.MaxDevicesInGroup("Temperature"))
        Assert.Equal(0S, manager.MaxDevicesInGroup("NoSuchGroup"))
    End Sub

    <Fact>
    Public Sub MissingDefinitionFileLeavesNoGroups()
        Dim house As ControllerInfo = NewHouse()
        File.Delete(modConsts.DBFolder & DB_FILE)
        Dim manager As cDevicesGroupsManager = NewManager(house, "SIG1")

        Assert.False(manager.LoadIOMap(New IOMap))
        Assert.Empty(manager.GetAllGroupID())
    End Sub

    <Fact>
    Public Sub DeviceIDCarriesGroupNumberAndIOType()
        Dim manager As cDevicesGroupsManager = LoadedManager()
        Dim lngID As Long = manager.ToDeviceID("TunnelFan", 3, DeviceIOType.OUTPUT)

        Assert.Equal(TUNNEL_FAN, manager.GroupID(CUInt(lngID)))
        Assert.Equal(3S, manager.DeviceNumber(CInt(lngID)))
        Assert.Equal(DeviceIOType.OUTPUT, manager.GroupIOType(CInt(lngID)))
        ' The slot's own ID carries the same group and number.
        Assert.Equal(3S, manager.DeviceNumber(CInt(manager.GroupDeviceIDByDeviceNumber("TunnelFan", 3, TypeOfIO.Output))))
        Assert.Equal(0, manager.GroupIDByDeviceID(CUInt(manager.NONE_DEVICE_ID)))
    End Sub

    <Fact>
    Public Sub ActiveStatusIsKeptPerDeviceAndUnknownGroupsAreRefused()
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 2, 7))

        Assert.True(manager.UpdateDeviceActiveStatus("TunnelFan", 2, True, TypeOfIO.Output))
        Assert.True(manager.IsDeviceActive("TunnelFan", 2, TypeOfIO.Output))
        Assert.False(manager.IsDeviceActive("TunnelFan", 1, TypeOfIO.Output))
        Assert.True(manager.UpdateDeviceActiveStatus(TUNNEL_FAN, 2, False, TypeOfIO.Output))
        Assert.False(manager.IsDeviceActive(TUNNEL_FAN, 2, TypeOfIO.Output))

        Assert.False(manager.UpdateDeviceActiveStatus("NoSuchGroup", 1, True, TypeOfIO.Output))
        Assert.False(manager.IsDeviceConnected("NoSuchGroup", 1, TypeOfIO.Output))
    End Sub

    <Fact>
    Public Sub GroupAndZoneNamesFollowTheLanguage()
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 1, 3))
        manager.SetDevicesMultiLanguageNames(Names())
        Dim intID As Integer = manager.GetDeviceIDByChannel(TypeOfIO.Output, CARD_KIND.OUTPUT_Relay, 3)

        Assert.Equal("Tunnel Fan", manager.GroupNameForDisplay(CUInt(intID)))
        Assert.Equal("Ventilador de tunel", manager.GroupNameForDisplay(CUInt(intID), Lang.SPANISH))
        Assert.Equal("", manager.GroupNameForDisplay(CUInt(manager.NONE_DEVICE_ID)))
        Assert.Equal(New List(Of String) From {"Tunnel Fan"}, manager.GetGroupsNamesByCardKind(TypeOfIO.Output, Lang.ENGLISH, CARD_KIND.OUTPUT_Relay))
        Assert.Equal("Zona 2", manager.ZoneDisplayName(2, Lang.SPANISH))
        Assert.Equal("", manager.ZoneDisplayName(3, Lang.SPANISH))
    End Sub

    <Fact>
    Public Sub EmergencyCardListsItsRelaysBySlot()
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 1, 3), Relay(TUNNEL_FAN, 2, 17, RelayCardType.Emergency_Card, 2))

        Dim emergency As Dictionary(Of Short, EmergencyDevicesData) = manager.EmergencyCardDevices()

        Assert.Equal(New Short() {2}, emergency.Keys.ToArray)
        Assert.Equal(17S, emergency(2).Channel)
        Assert.Equal(2S, emergency(2).DeviceNumber)
        Assert.Equal("TunnelFan", emergency(2).GroupKeyName)
    End Sub

    <Fact>
    Public Sub AGroupAskedForWithNoListIsFoundByItsNameInEitherList()
        ' The tables ask with TypeOfIO.NONE for groups that may sit on either side.
        Dim manager As cDevicesGroupsManager = LoadedManager(Relay(TUNNEL_FAN, 2, 7))
        Assert.Equal(4S, manager.MaxDevicesInGroup("TunnelFan", TypeOfIO.NONE))
        Assert.Equal(2S, manager.MaxDevicesInGroup("Temperature", TypeOfIO.NONE))
        Assert.Equal(1S, manager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.NONE))
        Assert.True(manager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.NONE))
    End Sub

    <Fact>
    Public Sub TheRelayLayoutListsTheRelayGroupsLeftByTheControllersDefinition()
        ' After the controller's definition only tunnel fans (a relay group) and temperature remain.
        Dim manager As cDevicesGroupsManager = LoadedManager()
        Assert.Equal({New KeyValuePair(Of String, Byte)("Tunnel Fan", TUNNEL_FAN)}, manager.GetGroupIDsGroupNamesForRelay())
    End Sub
End Class
