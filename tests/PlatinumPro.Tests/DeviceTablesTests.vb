''' <summary>
''' The tables built on the controller's device groups, on the devices manager as the engine's scan
''' loads it from the group definitions (33, 35) and IO map (28) of Farm.vb.
''' </summary>
Public Class DeviceTablesTests

    ' The cards of the farm's system configuration (14), read with the devices.
    Friend Shared ScannedCards As CardsConfigData

    ''' <summary>
    ''' Reads the farm's cards (its two card records), group definitions and IO map through their
    ''' tables, as 029 does at the scan (memory version 11), and hands them to a devices manager on the
    ''' program's groups file.
    ''' </summary>
    Friend Shared Function ScannedDevices() As DevicesGroupsManager.cDevicesGroupsManager
        Dim objController As New ControllerMemory
        Dim Read = Function(objTable As ConfigurationData, intCommand As Short, enumType As ConfigurationData.ConfigurationType) As Object
                       objController.Tables(intCommand) = Farm.Tables()(intCommand).Take(If(intCommand = 14, 22, Integer.MaxValue)).ToArray()
                       objTable.MemoryVersion = 11
                       objTable.InitializeTable(Preferences(objController, objTable.GetType.Name, intCommand, objController.Tables(intCommand).Length))
                       objTable.TableSize = objController.Tables(intCommand).Length
                       Assert.True(objTable.ReadData(5))
                       objTable.CopyData(DataDirection.DATA_TO_PC)
                       Return objTable.GetConfiguration(enumType)
                   End Function
        Dim objGroups As New DevicesGroup With {
            .OutputDevicesGroupMap = Read(New ControllerOutputDevicesGroupsDefinition, 33, ConfigurationData.ConfigurationType.DevicesGroup),
            .InoutDevicesGroupMap = Read(New ControllerInputDevicesGroupsDefinition, 35, ConfigurationData.ConfigurationType.InoutDevicesGroup)}
        Dim objMapTable As New ControllerOutputDeviceMap
        Dim objMap As New IOMap With {.OutputDevicesMap = Read(objMapTable, 28, ConfigurationData.ConfigurationType.OutputDeviceMap),
                                      .InoutDevicesMap = objMapTable.GetConfiguration(ConfigurationData.ConfigurationType.InoutDeviceMap)}
        ScannedCards = Read(New ControllerSystemConfigurationCommand, 14, ConfigurationData.ConfigurationType.SystemConfig)
        Dim objDevices = InstallationTests.NewDevicesManager()
        objDevices.LoadDevicesGroupsDefinition(objGroups, New List(Of List(Of String)))
        objDevices.LoadIOMap(objMap)
        Return objDevices
    End Function

    <Fact>
    Public Sub TheTemperatureDefinitionShowsEachDevicesSensorsAmongTheConnectedOnes()
        ' One record a device: its ID, then a byte a sensor of the Temperature group (2): the radiant
        ' heater uses sensor 1, zone 1 none.
        Dim objDevices = ScannedDevices()
        Dim radiant As New DeviceID With {.GroupID = 3, .DeviceNumber = 1, .IOType = DeviceIOType.Relay}
        Dim data As Byte() = BitConverter.GetBytes(radiant.v).Concat({CByte(1), CByte(0)}).Concat(BitConverter.GetBytes(1)).Concat({CByte(0), CByte(0)}).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(53) = data
        Dim objTable As New TempDefinition
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 53, data.Length, 1, New cProgramConfigData(11), objDevices))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        ' A column a sensor in use or connected (the IO map's temperature sensors 1 and 2).
        Assert.Equal({"LangKey_Radiant||2 1 0", "Zone1 0 0"}, Enumerable.Range(0, 2).Select(Function(r) String.Join(" ", Enumerable.Range(0, 3).Select(Function(c) CStr(dg(r, c))))).ToArray())
    End Sub

    ''' <summary>
    ''' A layout table of the scanned cards, read from a table of the given records (a record a
    ''' channel: device ID, channel and, for relays, normally closed).
    ''' </summary>
    Private Shared Function Layout(objTable As cTable, intCommand As Short, intSize As Integer) As datagridTable
        Dim objDevices = ScannedDevices()
        Dim objController As New ControllerMemory
        objController.Tables(intCommand) = New Byte(intSize - 1) {}
        Dim objPrefs = InstallationTests.Installed(objTable, objController, intCommand, intSize, 1, New cProgramConfigData(11), objDevices)
        objPrefs.Configurator.UpdateConfiguration(DalnoMex.ConfigurationType.System, ScannedCards)
        objTable.InitializeTable(objPrefs)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Return ClimateProgramTests.Grid(objTable)
    End Function

    <Fact>
    Public Sub TheRelayLayoutShowsTheIOMapsDevicesOnTheirChannels()
        ' Relay 5 holds group 3's device numbered 1 (shown as 2); relay 6 is free.
        Dim dg = Layout(New RelayLayout, 50, 32 * 7)
        Assert.Equal({"5 3 2 0", "6 0 0 0"}, Enumerable.Range(4, 2).Select(Function(r) String.Join(" ", Enumerable.Range(0, 4).Select(Function(c) CStr(dg(r, c))))).ToArray())
    End Sub

    <Fact>
    Public Sub TheCurtainSetupShowsEachCurtainWithItsPotentiometerAndTimes()
        ' A record a curtain: the curtain's device, its potentiometer, open and close times.
        Dim objDevices = ScannedDevices()
        Dim curtain As New DeviceID With {.GroupID = 11, .IOType = DeviceIOType.Relay}
        objDevices.ConnectDevice(CByte(11), 1S, New DeviceConfigData With {.DeviceID = curtain, .AbsChannel = 6, .CardKind = CARD_KIND.RELAY_CARD})
        Dim potentiometer As New DeviceID With {.GroupID = 62, .IOType = DeviceIOType.AnalogInput}
        Dim data As Byte() = BitConverter.GetBytes(curtain.v).Concat(BitConverter.GetBytes(potentiometer.v)).Concat(BitConverter.GetBytes(30S)).Concat(BitConverter.GetBytes(40S)).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(54) = data
        Dim objTable As New CurtainSetup
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 54, data.Length, 1, New cProgramConfigData(11), objDevices))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        ' One row: the curtain open group's device 1 (the group's one device) and its times; no
        ' potentiometer is connected, so none is shown.
        Assert.Equal({"LangKey_ParametersOnly_2||$HelperDeviceGroup_CurtainOpen||1", "0", "0", "30", "40"}, dg.TheDataTable.Rows.Cast(Of DataRow).Single().ItemArray.Take(5).Select(Function(v) v.ToString).ToArray())

        dg(0, 3) = "35"
        ClimateProgramTests.Send(objTable, dg)
        ' The curtain and the new open time go back; the potentiometer as none.
        Dim sent As Byte() = objController.Tables(54)
        Assert.Equal({curtain.v, objDevices.NONE_DEVICE_ID}, {BitConverter.ToInt32(sent, 0), BitConverter.ToInt32(sent, 4)})
        Assert.Equal({35S, 40S}, {BitConverter.ToInt16(sent, 8), BitConverter.ToInt16(sent, 10)})
    End Sub
End Class
