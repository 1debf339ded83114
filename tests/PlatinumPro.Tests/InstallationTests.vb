''' <summary>
''' Installation tables read, shown, edited and sent back as the engine drives a table, on
''' ControllerMemory (helpers in ClimateProgramTests).
''' </summary>
Public Class InstallationTests

    ''' <summary>
    ''' What the engine's Platinum Pro preferences hand a table by name: the configurator, the
    ''' devices manager, the controller type and the memory version.
    ''' </summary>
    Public Class PlatinumPreferences
        Inherits TablesPreferencesInitiator
        Public DevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        Public PlatinumType As ControllerType
        Public MemoryVersion As Short
        Public Sub New(ByVal objController As ControllerMemory)
            MyBase.New(objController)
        End Sub
    End Class

    <Fact>
    Public Sub TheCommunicationSettingsAreReadAndTheIdentitySentBack()
        ' Baud rate index 3, identity 7; memory version 20 has no light dimmer channels.
        Dim objTable As New Serial
        Dim objController = ClimateProgramTests.Open(objTable, 23, {3, 7}, 1, 20)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal(New String() {"3", "7"}, {CStr(dg(0, 1)), CStr(dg(1, 1))})
        dg(1, 1) = "9"
        ClimateProgramTests.Send(objTable, dg)
        Assert.Equal(New Byte() {3, 9}, objController.Tables(23))
    End Sub

    <Fact>
    Public Sub ALightDimmerClearedFromOneAddressCanBeChosenOnAnother()
        ' Ten addresses (237), one device ID each: address 1 holds dimmer 1 of the light dimmer group
        ' (50, two dimmers), the others none.
        Dim intNone As Integer = NewDevicesManager().NONE_DEVICE_ID
        Dim intDimmer As Integer = New DeviceID With {.GroupID = 50, .DeviceNumber = 0, .IOType = DeviceIOType.Other}.v
        Dim data As Byte() = {intDimmer}.Concat(Enumerable.Repeat(intNone, 9)).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(237) = data
        Dim objTable As New LightDimmerComm
        objTable.InitializeTable(Installed(objTable, objController, 237, data.Length, 1, New cProgramConfigData(11), Devices(New Dictionary(Of Short, Short) From {{50, 2}})))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dt As DataTable = ClimateProgramTests.Grid(objTable).TheDataTable
        Assert.Equal("1", dt.Rows(0)(1).ToString)

        ' Clearing address 1 frees dimmer 1, so address 2 takes it as asked.
        Assert.Equal("0", objTable.CheckValidation("0", 0, 1, dt).CheckValidationChanges.Rows(0)(1).ToString)
        Assert.Equal("1", objTable.CheckValidation("1", 1, 1, dt).CheckValidationChanges.Rows(1)(1).ToString)
    End Sub

    <Fact>
    Public Sub TheInstallationDataIsReadAndOnlyTheUnitsAndModesAreSentBack()
        ' Memory version 16 (39 bytes): zero pressure, WOD reduce and initial birds (4 bytes each), level
        ' control (2), then one byte a field from the temperature unit (14) to the reminder flag (38).
        Dim data(38) As Byte
        data(14) = TempUnits.F : data(19) = 2 : data(31) = 5 : data(38) = 1
        Dim objTable As New ProgramConfig
        Dim objController = ClimateProgramTests.Open(objTable, 144, data, 1, 16)
        Assert.Equal(TempUnits.F, objTable.ConfigData.TemperatureUnit)
        Assert.Equal(CType(2, VentMode), objTable.ConfigData.VentMode)
        Assert.Equal(5, objTable.ConfigData.FirstTunnelLevel)
        Assert.Equal(1, objTable.ConfigData.TempReminderFlag)

        ' The fields the controller owns keep what it sent, whatever the data object holds.
        objTable.ConfigData.TemperatureUnit = TempUnits.C
        objTable.ConfigData.FirstTunnelLevel = 9
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        data(14) = TempUnits.C
        Assert.Equal(data, objController.Tables(144))
    End Sub

    ''' <summary>
    ''' The engine's preferences for a Platinum Pro table (ValbeTix's PP_Pro type), with a configurator in
    ''' a folder of its own that holds the given installation data.
    ''' </summary>
    Friend Shared Function Installed(objTable As cTable, objController As ControllerMemory, intCommand As Short, intSize As Integer, intVersion As Integer, objProgram As cProgramConfigData, Optional objDevices As DevicesGroupsManager.cDevicesGroupsManager = Nothing) As PlatinumPreferences
        Dim objBase = Preferences(objController, objTable.GetType.Name, intCommand, intSize)
        Dim strFolder As String = Path.Combine(TestFolders.Root, "Config_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Dim objInfo As New ControllerInfo With {.ControllerID = 1, .ControllerMemoryVersion = objProgram.MemoryVersion}
        Dim objConfigurator As New ControllerConfiguration.clsControllerConfiguratorManager(strFolder, "Tests", objInfo, "", "", "", "")
        objConfigurator.UpdateConfiguration(ConfigurationType.Program, objProgram)
        Dim objPrefs As New PlatinumPreferences(objController) With {
            .EventManager = objBase.EventManager, .AllTablesMetadata = objBase.AllTablesMetadata, .Configurator = objConfigurator, .DevicesGroupsManager = objDevices,
            .FuncCreateReferenceToTableObject = Function(strName) CType(Activator.CreateInstance(GetType(Setup).Assembly.GetType("PlatinumPro." & strName)), cTable),
            .GetTableSizeAndVersion = Sub(intCmd As Short, ByRef intVer As Integer, ByRef intLength As Integer) intVer = 1,
            .PlatinumType = ControllerType.PLATINUM_PRO, .MemoryVersion = CShort(objProgram.MemoryVersion),
            .ControllerCommandsSet = XElement.Parse(String.Format("<Version_1><Command_{0}><ID>{0}</ID><Size>{1}</Size><Version>{2}</Version></Command_{0}></Version_1>", intCommand, intSize, intVersion))}
        Return objPrefs
    End Function

    ''' <summary>
    ''' A devices manager on the groups file of the program, with the given output groups (ID, most
    ''' devices) and relays connected to the given output devices.
    ''' </summary>
    Friend Shared Function Devices(groups As Dictionary(Of Short, Short), ParamArray ids() As DeviceID) As DevicesGroupsManager.cDevicesGroupsManager
        Dim objManager = NewDevicesManager()
        Dim objGroups As New DevicesGroup
        objGroups.OutputDevicesGroupMap = groups.Select(Function(g) New DeviceGroupDefinition With {.GroupID = g.Key, .MaxDevicesForGroup = g.Value, .DeviceTypeForOutputIs = OutputDeviceTypeIs.IS_RELAY}).ToList()
        objManager.LoadDevicesGroupsDefinition(objGroups, New List(Of List(Of String)))
        Dim objMap As New IOMap
        objMap.OutputDevicesMap = ids.Select(Function(d, i) New DeviceConfigData With {.DeviceID = d, .AbsChannel = CShort(i), .CardKind = CARD_KIND.RELAY_CARD}).ToList()
        objManager.LoadIOMap(objMap)
        Return objManager
    End Function

    ''' <summary>A devices manager on the groups file of the program, before any group definition.</summary>
    Friend Shared Function NewDevicesManager() As DevicesGroupsManager.cDevicesGroupsManager
        TestFolders.Init()
        DalnoMex.modConsts.SettingFolder = Path.Combine(TestFolders.Root, "Setting") & "/"
        Dim strGroups As String = Path.Combine(DalnoMex.modConsts.DBFolder, "ControllersDevicesGroups.db")
        If Not File.Exists(strGroups) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DB", "ControllersDevicesGroups.db"), strGroups)
        Return New DevicesGroupsManager.cDevicesGroupsManager(ControllerType.PLATINUM_PRO, "Tests", New ControllerInfo With {.ControllerID = 1}, DalnoMex.modConsts.DBFolder, "ControllersDevicesGroups.db", "")
    End Function

    <Fact>
    Public Sub TheFansAirCapacityIsShownByFanAndTheSavedCapacityReachesTheInstallationData()
        ' One record a fan: its device ID and its capacity (a Single).
        Dim lstFans = {New DeviceID With {.GroupID = 6, .DeviceNumber = 0, .IOType = DeviceIOType.Relay},
                       New DeviceID With {.GroupID = 5, .DeviceNumber = 1, .IOType = DeviceIOType.Relay}}
        Dim objDevices = Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}}, lstFans)
        Dim data As Byte() = lstFans.Zip({1000.0F, 5000.0F}, Function(f, c) BitConverter.GetBytes(f.v).Concat(BitConverter.GetBytes(c))).SelectMany(Function(b) b).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(66) = data
        Dim objProgram As New cProgramConfigData(11)
        Dim objTable As New FanAirCapacity
        objTable.InitializeTable(Installed(objTable, objController, 66, data.Length, 1, objProgram, objDevices))
        ' The engine sets the size the controller reports.
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal({"LangKey_ParametersOnly_2||$DeviceGroup_ExhaustFan||1 1000", "LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||2 5000"},
                     Enumerable.Range(0, 2).Select(Function(r) dg(r, 0) & " " & dg(r, 1)).ToArray())

        dg(1, 1) = "6000"
        ClimateProgramTests.Send(objTable, dg)
        Assert.Equal(6000.0F, BitConverter.ToSingle(objController.Tables(66), 12))
        objTable.UpdateVariables(New List(Of Object))
        Assert.Equal(6000.0F, objProgram.FanCapacity(lstFans(1).v))
    End Sub

    <Fact>
    Public Sub ThePM022SetupSendsItsGrowingZoneAndNotTheVentilationMode()
        ' A PM_022 (table version 2, memory 17) has no growing zone row; row 0 shows the vent mode.
        Dim objProgram As New cProgramConfigData(Memory_Version.VER17) With {.VentMode = CType(2, VentMode), .GrowingZone = 3}
        Dim objController As New ControllerMemory
        Dim objTable As New Setup
        Dim objPrefs = Installed(objTable, objController, 49, objProgram.ControllerSetupTableSize, 2, objProgram)
        objPrefs.PlatinumType = ControllerType.PM_022
        objTable.InitializeTable(objPrefs)
        ' The engine sets the size the controller reports.
        objTable.TableSize = objProgram.ControllerSetupTableSize
        Dim dg = ClimateProgramTests.Grid(objTable)
        dg(1, 1) = CShort(TempUnits.F)
        ClimateProgramTests.Send(objTable, dg)
        ' The temperature unit, the pressure unit, then the growing zone.
        Assert.Equal(New Byte() {TempUnits.F, 0, 3}, objController.Tables(49).Take(3).ToArray())
    End Sub
End Class
