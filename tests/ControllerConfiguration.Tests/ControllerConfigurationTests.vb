Public Class ControllerConfigurationTests
    Private Shared ReadOnly Signatures As String() = {"SYS1", "PRG1", "IO1", "FD1"}

    Private Shared Function House() As ControllerInfo
        Return New ControllerInfo With {.ControllerID = 3, .ControllerMemoryVersion = 24}
    End Function

    Private Shared Function NewManager(Folder As String, ParamArray Signature() As String) As clsControllerConfiguratorManager
        Return New clsControllerConfiguratorManager(Folder, "", House(), Signature(0), Signature(1), Signature(2), Signature(3))
    End Function

    ''' <summary>An 8-relay card in the zero-based slot, its relays numbered on from slot 0's.</summary>
    Private Shared Function RelayCard(Slot As Byte, Kind As RelayCardType) As CardAttribute
        Return New CardAttribute With {.CardKind = CARD_KIND.RELAY_CARD, .CardSlotNumber = Slot, .CardEnumNum = Slot, .CardFirstAbsChannel = Slot * 8 + 1, .CardTotalChannels = 8, .CardSubType = Kind}
    End Function

    Private Shared Function TwoRelayCards() As CardsConfigData
        Dim map As New CardsConfigData
        map.CardsMap = New List(Of CardAttribute) From {RelayCard(0, RelayCardType.NormalyOpen), RelayCard(1, RelayCardType.Emergency)}
        Return map
    End Function

    <Fact>
    Public Sub ConfigurationSavedUnderSignatureIsLoadedBackAndChangedSignatureIsSeen()
        Dim strFolder As String = NewSettingFolder()
        Dim first As clsControllerConfiguratorManager = NewManager(strFolder, Signatures)
        ' Nothing is saved under these signatures yet, so the card map must be read again.
        Assert.True(first.SignatureHasChanged(SignatureType.System))
        first.UpdateConfiguration(ConfigurationType.Hardware, TwoRelayCards())
        first.SaveSignature(SignatureType.System)
        Assert.False(first.SignatureHasChanged(SignatureType.System))

        Dim again As clsControllerConfiguratorManager = NewManager(strFolder, Signatures)
        Assert.False(again.SignatureHasChanged(SignatureType.System))
        Assert.Equal(2S, again.TotalCards(CARD_KIND.RELAY_CARD))
        Assert.Equal(16S, again.TotalRelays)
        Assert.IsType(Of CardsConfigData)(again.GetConfiguration(ConfigurationType.Hardware))

        Dim strInfo As String = ""
        again.CheckAndUpdateAllSignatures(New List(Of String) From {"SYS2", "PRG1", "IO1", "FD1"}, strInfo)
        Assert.True(again.SignatureHasChanged())
        Assert.Equal("[HRADWARE]", strInfo)
        Assert.Equal("SYS2", again(SignatureType.System))

        Dim changed As clsControllerConfiguratorManager = NewManager(strFolder, "SYS2", "PRG1", "IO1", "FD1")
        Assert.True(changed.SignatureHasChanged(SignatureType.System))
        Assert.Equal(0S, changed.TotalCards(CARD_KIND.RELAY_CARD))
    End Sub

    <Fact>
    Public Sub CheckWithoutUpdateReportsNothingAndKeepsTheSignatures()
        Dim manager As clsControllerConfiguratorManager = NewManager(NewSettingFolder(), Signatures)
        manager.SaveSignature(SignatureType.System)
        manager.SaveSignature(SignatureType.Program)
        Dim strInfo As String = ""

        manager.CheckAndUpdateAllSignatures(New List(Of String) From {"SYS2", "PRG2", "IO1", "FD1"}, strInfo, False)

        Assert.Equal("", strInfo)
        Assert.Equal("SYS1", manager(SignatureType.System))
        Assert.False(manager.SignatureHasChanged(SignatureType.Program))
    End Sub

    <Fact>
    Public Sub FactoryDefaultsChangeIsSeenApartAndClearedWhenEqualAgain()
        Dim manager As clsControllerConfiguratorManager = NewManager(NewSettingFolder(), Signatures)
        For Each enumType As SignatureType In {SignatureType.System, SignatureType.Program, SignatureType.IOMAP}
            manager.SaveSignature(enumType)
        Next
        Dim strInfo As String = ""

        manager.CheckAndUpdateAllSignatures(New List(Of String) From {"SYS1", "PRG1", "IO1", "FD2"}, strInfo)
        Assert.True(manager.SignatureHasChanged(SignatureType.FactoryDefaults))
        Assert.False(manager.SignatureHasChanged())
        Assert.Equal("", strInfo)

        manager.CheckAndUpdateAllSignatures(New List(Of String) From {"SYS1", "PRG1", "IO1", "FD2"}, strInfo)
        Assert.False(manager.SignatureHasChanged(SignatureType.FactoryDefaults))
    End Sub

    <Fact>
    Public Sub UpdateSignatureNamesTheFileTheNextUpdateSavesTo()
        Dim strFolder As String = NewSettingFolder()
        Dim manager As clsControllerConfiguratorManager = NewManager(strFolder, Signatures)
        manager.UpdateSignature(SignatureType.System, "SYS9")
        ' UpdateConfiguration stamps the configuration with the manager's own signature again.
        manager.CheckAndUpdateAllSignatures(New List(Of String) From {"SYS9", "PRG1", "IO1", "FD1"})
        manager.UpdateConfiguration(ConfigurationType.Hardware, TwoRelayCards())

        Assert.Equal(2S, NewManager(strFolder, "SYS9", "PRG1", "IO1", "FD1").TotalCards(CARD_KIND.RELAY_CARD))
        Assert.Equal(0S, NewManager(strFolder, Signatures).TotalCards(CARD_KIND.RELAY_CARD))
    End Sub

    <Fact>
    Public Sub ProgramSettingsAreSavedAndLoadedBack()
        Dim strFolder As String = NewSettingFolder()
        Dim program As New cProgramConfigData(CType(24, Memory_Version))
        NewManager(strFolder, Signatures).UpdateConfiguration(ConfigurationType.Program, program)

        Dim again As clsControllerConfiguratorManager = NewManager(strFolder, Signatures)
        Assert.False(again.SignatureHasChanged(SignatureType.Program))
        Assert.IsType(Of cProgramConfigData)(again.GetConfiguration(ConfigurationType.Program))
    End Sub

    <Fact>
    Public Sub WrongConfigurationObjectIsRefusedAndTheOldOneKept()
        Dim manager As clsControllerConfiguratorManager = NewManager(NewSettingFolder(), Signatures)
        Dim map As CardsConfigData = TwoRelayCards()
        manager.UpdateConfiguration(ConfigurationType.Hardware, map)

        manager.UpdateConfiguration(ConfigurationType.Hardware, "not a card map")

        Assert.Same(map, manager.GetConfiguration(ConfigurationType.Hardware))
        Assert.Equal(2S, manager.TotalCards(CARD_KIND.RELAY_CARD))
    End Sub

    <Fact>
    Public Sub RelayLookupsFollowTheCardsAndTheirSlots()
        Dim manager As clsControllerConfiguratorManager = NewManager(NewSettingFolder(), Signatures)
        manager.UpdateConfiguration(ConfigurationType.Hardware, TwoRelayCards())

        Assert.Equal(1S, manager.CardSlotNumber(CARD_KIND.RELAY_CARD, 8))
        Assert.Equal(2S, manager.CardSlotNumber(CARD_KIND.RELAY_CARD, 9))
        Assert.Equal(8S, manager.ActualChannelNumber(CARD_KIND.RELAY_CARD, 16))
        Assert.Equal(1S, manager.ActualChannelNumber(CARD_KIND.RELAY_CARD, 9))
        Assert.Equal(RelayCardType.NormalyOpen, manager.RelayCardTypebyRelayNumber(8))
        Assert.Equal(RelayCardType.Emergency, manager.RelayCardTypebyRelayNumber(9))
        Assert.Equal(1S, manager.TotalEmergencyCard)
        Assert.Equal(9, manager.GetCardAttributeByChannel(CARD_KIND.RELAY_CARD, 12).CardFirstAbsChannel)
        Assert.True(manager.CardExist(CARD_KIND.RELAY_CARD, CByte(2)))
        Assert.False(manager.CardExist(CARD_KIND.RELAY_CARD, CByte(3)))
        Assert.False(manager.CardExist(CARD_KIND.ANALOG_IN_CARD))
        Assert.Equal(0S, manager.TotalAnalogInChannels)
    End Sub

    <Fact>
    Public Sub EmergencyRelaysAndExtensionChannelsFollowTheCurrentCardMap()
        Dim manager As clsControllerConfiguratorManager = NewManager(NewSettingFolder(), Signatures)
        manager.UpdateConfiguration(ConfigurationType.Hardware, WithExtensionCard(1))
        ' The emergency card in the second slot switches that slot's eight relays.
        Assert.Equal(Enumerable.Range(9, 8).Select(Function(i) CShort(i)), manager.EmergencyCardsSlotsAndRelaysNumber(2S))
        Assert.Equal("E1 1", manager.ExtensionAbsChannelsPerCard(8)(17))

        manager.UpdateConfiguration(ConfigurationType.Hardware, WithExtensionCard(2))
        Assert.Equal("E2 1", manager.ExtensionAbsChannelsPerCard(8)(17))
    End Sub

    Private Shared Function WithExtensionCard(Box As Byte) As CardsConfigData
        Dim map As CardsConfigData = TwoRelayCards()
        map.CardsMap.Add(New CardAttribute With {.CardKind = CARD_KIND.RELAY_CARD, .CardBox = Box, .CardFirstAbsChannel = 17, .CardTotalChannels = 8})
        Return map
    End Function

    <Fact>
    Public Sub IOMapSavedUnderItsSignatureGivesTheChannelsSpecialData()
        Dim strFolder As String = NewSettingFolder()
        Dim map As New IOMap
        map.OutputDevicesMap.Add(New DeviceConfigData With {.CardKind = CARD_KIND.RELAY_CARD, .AbsChannel = 3, .NormalyClose = 1})
        map.OutputDevicesMap.Add(New DeviceConfigData With {.CardKind = CARD_KIND.ANALOG_OUT_CARD, .AbsChannel = 2, .MinimumVolt_Out = 1.5, .MaximumVolt_Out = 9})
        NewManager(strFolder, Signatures).UpdateConfiguration(ConfigurationType.IOMap, map)

        Dim manager As clsControllerConfiguratorManager = NewManager(strFolder, Signatures)
        Assert.False(manager.SignatureHasChanged(SignatureType.IOMAP))
        Assert.Equal(2, CType(manager.GetConfiguration(ConfigurationType.IOMap), IOMap).OutputDevicesMap.Count)
        Assert.Equal(CByte(1), manager.DeviceSpecailDataValue(3, clsControllerConfiguratorManager.DeviceSpecailData.NC))
        Assert.Equal(CByte(0), manager.DeviceSpecailDataValue(4, clsControllerConfiguratorManager.DeviceSpecailData.NC))
        Assert.Equal(1.5F, manager.DeviceSpecailDataValue(2, clsControllerConfiguratorManager.DeviceSpecailData.MIN_VOLT_OUT))
        Assert.Equal(9.0F, manager.DeviceSpecailDataValue(2, clsControllerConfiguratorManager.DeviceSpecailData.MAX_VOLT_OUT))
        Assert.Equal(0.0F, manager.DeviceSpecailDataValue(3, clsControllerConfiguratorManager.DeviceSpecailData.MAX_VOLT_OUT))
    End Sub
End Class
