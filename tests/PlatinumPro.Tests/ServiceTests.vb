Imports ControllerConfiguration

''' <summary>
''' The configurator as the engine keeps it: the cards that the system configuration (14) names,
''' read by its own table, for the tables of the test and service menus.
''' </summary>
Public Module InstalledCards
    ''' <summary>
    ''' A card record of command 14: first channel, kind, enumeration, box, slot, channels, sub type,
    ''' status (CardStatus: 1 OK, 0 error).
    ''' </summary>
    Public Function CardRecord(intFirstChannel As Integer, enumKind As CARD_KIND, bytEnum As Byte, bytSlot As Byte, bytChannels As Byte, bytSubType As Byte, Optional bytStatus As Byte = CardStatus.CardOK) As Byte()
        Return BitConverter.GetBytes(intFirstChannel).Concat({CByte(enumKind), bytEnum, 0, bytSlot, bytChannels, bytSubType, bytStatus}).ToArray()
    End Function

    Public Function CardsConfigurator(ParamArray cards()() As Byte) As clsControllerConfiguratorManager
        Dim data As Byte() = cards.SelectMany(Function(c) c).ToArray()
        Dim objSystem As New ControllerSystemConfigurationCommand
        objSystem.MemoryVersion = 14
        objSystem.InitializeTable(Preferences(New ControllerMemory, "SystemConfiguration", 14, data.Length))
        objSystem.TableSize = data.Length
        GetType(cTable).GetField("conv_buf", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objSystem, New Byte() {0}.Concat(data).ToArray())
        objSystem.CopyData(DataDirection.DATA_TO_PC)
        Dim objConfigurator As New clsControllerConfiguratorManager(TestFolders.Root, "", New ControllerInfo(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 8, 1, 0), "", "", "", "")
        objConfigurator.UpdateConfiguration(ConfigurationType.System, objSystem.GetConfiguration(ConfigurationData.ConfigurationType.SystemConfig))
        Return objConfigurator
    End Function

    Public Function ConvertedGrid(objTable As cTable) As datagridTable
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Return dg
    End Function
End Module

Public Class ServiceTests

    <Fact>
    Public Sub TheHardwareChecklistListsEachInstalledCardUnderItsKind()
        ' An analog input card of 8 channels in slot 3; relay cards in slots 1 and 2: normally closed,
        ' then winch current, whose status is an error.
        Dim objTable As cTable = New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 11).CreateTable("test", "Hardware Checklist")
        CType(objTable, HardwareChecklist).Configurator = CardsConfigurator(
            CardRecord(0, CARD_KIND.ANALOG_IN_CARD, 0, 3, 8, 0),
            CardRecord(0, CARD_KIND.RELAY_CARD, 0, 1, 16, RelayCardType.NORMALY_CLOSE),
            CardRecord(16, CARD_KIND.RELAY_CARD, 1, 2, 16, RelayCardType.CARD_W_CURRENT, CardStatus.CardError))
        objTable.InitializeTable(Preferences(New ControllerMemory, "HardwareChecklist", 14, 22, "Name", "Box", "Slot", "Status", "Channels"))

        Dim dg As datagridTable = ConvertedGrid(objTable)
        Assert.Equal(New String() {
            "LangKey_ParametersOnly_3||$LangKey_AnalogInput|| ||1 LangKey_Main|| 4 LangKey_OK 8",
            "LangKey_ParametersOnly_3||$LangKey_NormallyClose|| ||1 LangKey_Main|| 2 LangKey_OK 16",
            "LangKey_ParametersOnly_3||$WINCH CURR|| ||2 LangKey_Main|| 3 LangKey_Error 16"},
            Enumerable.Range(0, 3).Select(Function(r) String.Join(" ", Enumerable.Range(0, 5).Select(Function(c) dg(r, c)))).ToArray())
        ' Each kind's header spans its cards' rows and counts their channels.
        Dim headers = objTable.SecondaryMetadataTable.AsEnumerable().Where(Function(h) h(0).ToString <> "-1").Select(Function(h) String.Join(" ", h.ItemArray.Take(4))).ToArray()
        Assert.Equal(New String() {"0 0 LangKey_AnalogInput Channels=8", "1 2 LangKey_Relays Channels=32"}, headers)
    End Sub

    <Fact>
    Public Sub FromMemoryVersion24TheChecklistAlsoListsTheRDT5CardsAndCurrentSensingRelays()
        ' An RDT5 card of 16 channels in slot 4 and a normally open current-sensing relay card in slot 1.
        Dim objTable As cTable = New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 24).CreateTable("test", "Hardware Checklist")
        CType(objTable, HardwareChecklist).Configurator = CardsConfigurator(
            CardRecord(0, CARD_KIND.RDT5_CARD, 0, 4, 16, 0),
            CardRecord(0, CARD_KIND.RELAY_CARD, 0, 1, 16, RelayCardType.CARD_N_O_CURRENT))
        objTable.MemoryVersion = 24
        objTable.InitializeTable(Preferences(New ControllerMemory, "HardwareChecklist", 14, 22, "Name", "Box", "Slot", "Status", "Channels"))

        Dim dg As datagridTable = ConvertedGrid(objTable)
        Assert.Equal(New String() {
            "LangKey_ParametersOnly_3||$LangKey_RDT5|| ||1 LangKey_Main|| 5 LangKey_OK 16",
            "LangKey_ParametersOnly_3||$N.O.Curr.|| ||1 LangKey_Main|| 2 LangKey_OK 16"},
            Enumerable.Range(0, dg.TheDataTable.Rows.Count).Select(Function(r) String.Join(" ", Enumerable.Range(0, 5).Select(Function(c) dg(r, c)))).ToArray())
        Dim headers = objTable.SecondaryMetadataTable.AsEnumerable().Where(Function(h) h(0).ToString <> "-1").Select(Function(h) String.Join(" ", h.ItemArray.Take(4))).ToArray()
        Assert.Equal(New String() {"0 0 LangKey_RDT5 Channels=16", "1 1 LangKey_Relays Channels=16"}, headers)
    End Sub

End Class
