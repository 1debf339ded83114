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
    Public Sub TheOnlyEmergencyCardShowsItsTemperatureAndBatteryInTheFirstSlot()
        ' Batteries good and low, cycle on 30 and off 90, set point 22.5, temperatures 18.5 and 100.
        Dim objController As New ControllerMemory
        objController.Tables(78) = {CByte(2), CByte(1)}.Concat(BitConverter.GetBytes(30S)).Concat(BitConverter.GetBytes(90S)) _
            .Concat({22.5F, 18.5F, 100.0F}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray()
        Dim objTable As cTable = New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 11).CreateTable("test", "Emergency Status")
        CType(objTable, EmergencyStatus).Configurator = CardsConfigurator(CardRecord(0, CARD_KIND.RELAY_CARD, 0, 1, 8, RelayCardType.EMERGENCY))
        objTable.InitializeTable(Preferences(objController, "EmergencyStatus", 78, 18))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg As datagridTable = ConvertedGrid(objTable)
        Assert.Equal(New String() {"18.5", Utilities.LANG_KEY_NA, "22.5", "LangKey_Good", Utilities.LANG_KEY_NA, "30", "90"},
                     Enumerable.Range(0, 7).Select(Function(r) dg(r, 1).ToString).ToArray())
    End Sub

    <Fact>
    Public Sub TheVersionShowsTheControllerAndNeedsTheSiteBesideTheTables()
        ' The controller's type and version come from the house info; the UI server's version is
        ' the site's assembly beside PlatinumPro.dll, which only the site's folder holds.
        Dim objTable As New VersionInfo
        objTable.Configurator = CardsConfigurator()
        objTable.InitializeTable(Preferences(New ControllerMemory, "VersionInfo", 254, 0))
        Assert.True(objTable.ReadData(5))
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        Dim ex = Assert.Throws(Of FileNotFoundException)(Sub() objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH))
        Assert.Contains("DalraZo.WebSite.dll", ex.FileName)
        Assert.Equal(New String() {"AP_HouseScan_CONTROLLER_TYPE AP_ControllerTypes_PLATINUM_PLUS_PRO_BROILER_PRECISION", "LangKey_ContVersion 8.1.0"},
                     Enumerable.Range(0, 2).Select(Function(r) dg(r, 0).ToString & " " & dg(r, 1).ToString).ToArray())
    End Sub

    <Fact>
    Public Sub ThePlugInterfaceTextIsWrittenPaddedAndReadBack()
        ' Eight plug rows of 18 bytes: 17 characters and a closing zero; the first two are shown.
        Dim objController As New ControllerMemory
        Dim data(143) As Byte
        Text.Encoding.ASCII.GetBytes("PLUG A").CopyTo(data, 0)
        Text.Encoding.ASCII.GetBytes("PLUG B").CopyTo(data, 18)
        data(36) = 7
        objController.Tables(70) = data
        Dim objTable As cTable = New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 11).CreateTable("service", "Set Plug Interface")
        objTable.InitializeTable(Preferences(objController, "GoldPlug", 70, 144))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg As datagridTable = ConvertedGrid(objTable)
        Assert.Equal(New String() {"PLUG A", "PLUG B"}, {dg(0, 1).ToString, dg(1, 1).ToString})

        dg(1, 1) = "FAN PLUG"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Dim sent As Byte() = objController.Tables(70)
        Assert.Equal("FAN PLUG         " & ChrW(0), Text.Encoding.ASCII.GetString(sent, 18, 18))
        ' The rows that are not shown keep what was read.
        Assert.Equal(7, sent(36))

        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal("FAN PLUG", ConvertedGrid(objTable)(1, 1).ToString)
    End Sub

End Class
