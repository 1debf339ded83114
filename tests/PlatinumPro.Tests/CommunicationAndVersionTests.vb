Imports System.Reflection
Imports Velvono.Interfaces

''' <summary>
''' The communication settings (23, with the light dimmer channels of 237), the installation data
''' (144) and the version table (254) through the engine, on the controller stand-in of Farm.vb.
''' </summary>
Public Class CommunicationAndVersionTests
    Implements IClassFixture(Of InstalledFarm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As InstalledFarm)
        m_farm = farm
    End Sub

    ' The light dimmer channels (237): ten device IDs, none (0x00FFFF00) but where a dimmer is given.
    Private Shared Function Dimmers(ParamArray ids() As Integer) As Byte()
        Return ids.Concat(Enumerable.Repeat(&HFFFF00, 10 - ids.Length)).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    <Fact>
    Public Sub TheCommunicationSettingsShowTheDimmerChannelsAndSaveTheChosenDimmer()
        ' Memory version 11 has four light dimmer channels (237); the farm's light dimmer group (50)
        ' has one dimmer, shown as 1, on no channel yet.
        Dim dimmer As Integer = New DeviceID With {.GroupID = 50, .DeviceNumber = 0, .IOType = DeviceIOType.LightDimmer}.v
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "23.bin"), New Byte() {3, 7})
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "237.bin"), Dimmers())
        ' The site checks each edited cell on the table it read (Farm's token, "test") before it saves;
        ' a dimmer that another channel took is refused there.
        Dim data As DataSet = m_farm.Read(23)
        Assert.Equal(New String() {"3", "7", "0", "0", "0", "0"}, Farm.Values(data, 1))
        Dim check = Function(row As Short) m_farm.Engine.CheckValidition(New CheckValidationCallArguments("test", 1, 23, "1", row, 1, data, 1)).CheckValidationChanges.Rows(row)(1).ToString
        Assert.Equal("1", check(3))
        Assert.Equal("0", check(4))
        data.Tables("Data").Rows(3)(1) = "1"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(23, data))
        Assert.Equal(Dimmers(&HFFFF00, dimmer), m_farm.Table(237))
        Assert.Equal(New String() {"3", "7", "0", "1", "0", "0"}, Farm.Values(m_farm.Read(23), 1))
    End Sub

    <Fact>
    Public Sub TheStartKeepsTheInstallationDataInTheHousesProgram()
        ' The installation data has no menu: the engine reads it (ProgramConfig, 144) as it loads the
        ' controller and keeps it in the house's Program file.
        Dim program As XElement = XDocument.Load(Directory.GetFiles(Path.Combine(m_farm.Folder, "work", "Setting"), "Program_*.xml", SearchOption.AllDirectories).Single()).Root
        Assert.Equal(New String() {"F", "LAYERS", "5", "CURVEPOINT_3"},
                     {"TemperatureUnit", "VentMode", "FirstTunnelLevel", "CurvePoint"}.Select(Function(n) program.Element(n).Value).ToArray())
    End Sub

    <Fact>
    Public Sub TheVersionShowsTheControllerTheSiteAndTheEngine()
        ' The site's assembly and the engine's (ValbeTix.dll) are read beside PlatinumPro.dll, as in
        ' the site's bin.
        Dim folder As String = Path.GetDirectoryName(GetType(VersionInfo).Assembly.Location)
        Dim version = Function(file As String) AssemblyName.GetAssemblyName(Path.Combine(folder, file)).Version.ToString
        Dim data As DataSet = m_farm.Read(254)
        Assert.Equal(New String() {"AP_HouseScan_CONTROLLER_TYPE AP_ControllerTypes_PLATINUM_PLUS_PRO_BROILER_PRECISION", "LangKey_ContVersion 8.1.0",
                                   "LangKey_UIServerVersion " & version("DalraZo.WebSite.dll"), "LangKey_UIClientVersion " & version("ValbeTix.dll")},
                     data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & " " & r(1).ToString).ToArray())
    End Sub
End Class

''' <summary>The test menu's key in the factory gives the version table.</summary>
Public Class VersionMenuTests
    <Fact>
    Public Sub TheTestMenusVersionKeyGivesTheVersionTable()
        TestFolders.Init()
        Assert.IsType(Of VersionInfo)(New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 11).CreateTable("test", "Version"))
    End Sub
End Class

''' <summary>
''' The farm of Farm.vb whose installation data (144, memory version 11: three Singles and a Short,
''' then one byte a field from the temperature unit on) names its units and modes.
''' </summary>
Public Class InstalledFarm
    Inherits Farm

    Public Sub New()
        MyBase.New(New Dictionary(Of Integer, Byte()) From {{144, Installation()}})
    End Sub

    ' Temperature unit F (14), ventilation mode 2 (19), first tunnel level 5 (31), curve point 3 (33).
    Private Shared Function Installation() As Byte()
        Dim data(1023) As Byte
        data(14) = TempUnits.F
        data(19) = 2
        data(31) = 5
        data(33) = CurvePoint.CURVEPOINT_3
        Return data
    End Function
End Class
