Imports System.Threading
Imports Velvono.Interfaces

''' <summary>
''' The Platinum Pro's tables through the engine as the web site calls it (GetTable / Save by menu id,
''' the menus of the BC_3010 files), on the controller stand-in of Farm.vb.
''' </summary>
Public Class EngineTests
    Implements IClassFixture(Of Farm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As Farm)
        m_farm = farm
    End Sub

    Private Function Read(menu As Integer) As DataTable
        Return m_farm.Read(menu).Tables("Data")
    End Function

    Private Shared Function Row(table As DataTable, index As Integer) As String()
        Return table.Rows(index).ItemArray.Select(Function(v) v.ToString).ToArray()
    End Function

    <Fact>
    Public Sub TheScanKeepsTheCardsTheSystemConfigurationNames()
        ' The engine reads command 14 as it loads the controller and keeps its cards in the house's CardsMap file.
        Dim map As String = Directory.GetFiles(Path.Combine(m_farm.Folder, "work", "Setting"), "CardsMap_*.xml", SearchOption.AllDirectories).Single()
        Dim relay As XElement = XDocument.Load(map).Descendants("CardAttribute").Single(Function(c) c.Element("CardKind").Value = "RELAY_CARD")
        Assert.Equal("32", relay.Element("CardTotalChannels").Value)
        Assert.Equal("2", relay.Element("CardSlotNumber").Value)
    End Sub

    <Fact>
    Public Sub TheScanReadsTheOutputMapIntoTheHousesIOMap()
        ' With the IO map's signature new, the engine reads command 28 as it loads the controller; the
        ' configurator keeps the map (the house's IOMap file) and hands it to the devices manager.
        Dim map As String = Directory.GetFiles(Path.Combine(m_farm.Folder, "work", "Setting"), "IOMap_*.xml", SearchOption.AllDirectories).Single()
        Dim device As XElement = XDocument.Load(map).Descendants("OutputDevicesMap").Elements("DeviceConfigData").Single()
        Assert.Equal(New String() {"3", "1", "5", "2", "RELAY_CARD"}, {device.Element("DeviceID").Element("GroupID"), device.Element("DeviceID").Element("DeviceNumber"),
            device.Element("AbsChannel"), device.Element("CardSlotNumber"), device.Element("CardKind")}.Select(Function(e) e.Value).ToArray())
    End Sub

    <Fact>
    Public Sub TheActiveAlarmsAreListedAndAnAlarmResetIsSent()
        Dim alarms As DataTable = Read(7)
        Assert.Equal(New String() {"Number", "Alarm", "Day", "Time", "State", "Code"}, alarms.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        ' Alarm 12 on day 5 at 14:05; the empty slot is not shown.
        Assert.Equal(1, alarms.Rows.Count)
        Assert.Equal(New String() {"1", "Alarm_List_12", "5", "14:05:00"}, Row(alarms, 0).Take(4).ToArray())

        Dim data As DataSet = m_farm.GetTable(3, Nothing)
        Assert.Equal("0", data.Tables("Data").Rows(0)("Reset").ToString)
        data.Tables("Data").Rows(0)("Reset") = 1
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(3, data))
        Assert.Equal(1, m_farm.Table(3)(0))
    End Sub

    <Fact>
    Public Sub TheHouseDimensionsAreSavedAndTheAreaFollows()
        Dim result As eRNBLResult
        Dim data As DataSet = m_farm.GetTable(67, result)
        Assert.Equal(New String() {"100", "80", "12", "1080"}, data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r("Value").ToString).ToArray())
        data.Tables("Data").Rows(2)("Value") = "10"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(67, data))
        Assert.Equal(10.0F, BitConverter.ToSingle(m_farm.Table(67), 8))
        Assert.Equal("900", Read(67).Rows(3)("Value").ToString)
    End Sub

    <Fact>
    Public Sub ASetPointIsSavedAndReadBack()
        Dim result As eRNBLResult
        Dim data As DataSet = m_farm.GetTable(158, result)
        Assert.Equal("2.5", data.Tables("Data").Rows(0)("Value").ToString)
        data.Tables("Data").Rows(0)("Value") = "4.5"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(158, data))
        Assert.Equal(4.5F, BitConverter.ToSingle(m_farm.Table(158), 0))
        Assert.Equal("4.5", Read(158).Rows(0)("Value").ToString)
    End Sub

    <Fact>
    Public Sub AUserLoggedInSeesOnlyHisOwnPassword()
        Dim done As New AutoResetEvent(False)
        Dim handler As OnSystemUnLockedOKEventHandler = Sub(s, h, r, ok) done.Set()
        AddHandler m_farm.Engine.OnSystemUnLockedOK, handler
        Try
            m_farm.Engine.LogIn(1, "USER 1", "1234")
            Assert.True(done.WaitOne(20000), "no OnSystemUnLockedOK")
        Finally
            RemoveHandler m_farm.Engine.OnSystemUnLockedOK, handler
        End Try
        Dim passwords As DataTable = Read(18)
        Assert.Equal(1, passwords.Rows.Count)
        Assert.Equal("1234", passwords.Rows(0)(1).ToString)
    End Sub

    <Fact>
    Public Sub TheSystemMessagesTheLoggerWroteAreListed()
        ' The engine's DB folder is where its logger keeps SystemMessage.xml.
        Dim file As String = Path.Combine(DalnoMex.modConsts.DBFolder, "SystemMessage.xml")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Dim logger As New TeldaRo.cTeldaRo("platinum.log", DalnoMex.modConsts.LogsFolder, DalnoMex.modConsts.LogsFolder, DalnoMex.modConsts.DBFolder, "1.0", 30)
        logger.WriteErrorToSystemMessageFile("TableName_Setup", "Setup read", "timeout", 12, 1)
        Dim messages As DataTable = Read(253)
        Assert.Equal(1, messages.Rows.Count)
        Assert.Equal(New String() {"12", "1", "TableName_Setup", "Setup read", "timeout"}, Row(messages, 0).Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub TheHumidityHistoryRecordsAreReadIntoTheHousesHistoryDatabaseAndShown()
        ' The history manager reads the daily property (339) for the controller's last record
        ' index, then the humidity records (84) up to it, and keeps them in the house's history file;
        ' the table shows them a row each in percent, by the grid metadata's field names.
        Dim shown As DataTable = Read(84)
        Assert.Equal(New String() {"QueueRecord_GrowthDay", "QueueRecord_MinimumValue", "QueueRecord_AverageValue", "QueueRecord_MaximumValue"}, shown.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(New String() {"1|40|51|60", "2|40|52|60", "3|40|53|60"}, shown.AsEnumerable().Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
        Dim file As String = Directory.GetFiles(Path.Combine(m_farm.Folder, "global", "History"), "*.dat", SearchOption.AllDirectories).Single(Function(f) Path.GetFileName(f) <> "MasterSignature.dat")
        Dim records As New DataTable
        records.ReadXml(file)
        Assert.Equal(New String() {"1", "2", "3"}, records.AsEnumerable().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal(New String() {"51", "52", "53"}, records.AsEnumerable().Select(Function(r) r("AverageValue").ToString).ToArray())
        ' Opened again, the engine reads on from the last record the PC holds: the same three rows.
        Assert.Equal(New String() {"1|40|51|60", "2|40|52|60", "3|40|53|60"}, Read(84).AsEnumerable().Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub AHistoryWhoseRecordsDoNotMoveOnAnswersAnErrorAndTheNextHistoryReadAnswers()
        ' The daily header (339) names records 1 to 3, but the feed conversion table (147) holds
        ' records without indexes: each block would be asked again from record 0. The read ends
        ' with an error and lets go of the history manager, so the humidity history still answers.
        m_farm.Write(147, New Byte(41) {})
        Dim result As eRNBLResult
        m_farm.GetTable(147, result)
        Assert.NotEqual(eRNBLResult.API_SUCCESS, result)
        Assert.Equal(3, Read(84).Rows.Count)
    End Sub
End Class

''' <summary>
''' The main screen and the web dashboard on a farm of their own: menu 0 starts the engine's
''' background main-screen reads, which the other tests' reads after a save would meet.
''' </summary>
Public Class MainScreenTests
    Implements IClassFixture(Of Farm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As Farm)
        m_farm = farm
    End Sub

    <Fact>
    Public Sub TheMainScreenShowsTheDashBoardsGrowthDay()
        ' Menu 0 answers with the last main screen and starts the background reads of the
        ' dashboard (261), whose growth day is 42.
        Dim day As String = ""
        For i = 1 To 20
            Dim result As eRNBLResult
            Dim data As DataSet = m_farm.GetTable(0, result)
            Assert.Equal(eRNBLResult.API_SUCCESS, result)
            day = data.Tables("General").Select("ParameterKeyName = 'Growth_Day'").Single()("ParameterValue").ToString
            If day = "42" Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.Equal("42", day)
    End Sub

    <Fact>
    Public Sub TheMainScreenReadSendsTheControllersTimeAndGrowthDay()
        ' After a main-screen read the engine raises the house's status: the growth day from the
        ' dashboard and, as the Pro reads no fast main screen, the time from its time table (93).
        Dim statuses As New Concurrent.BlockingCollection(Of clsOverviewStatus)
        Dim handler As OnControllerDTChangedEventHandler = Sub(s, h, r, status) statuses.Add(status)
        AddHandler m_farm.Engine.OnControllerDTChanged, handler
        Try
            m_farm.GetTable(0, Nothing)
            Dim status As clsOverviewStatus = Nothing
            For i = 1 To 20
                Assert.True(statuses.TryTake(status, 20000), "no OnControllerDTChanged")
                If status.GrowthDay = 42 Then Exit For
            Next
            Assert.Equal(42, status.GrowthDay)
            Assert.Equal({14, 35}, {status.ControllerDT.Hour, status.ControllerDT.Minute})
        Finally
            RemoveHandler m_farm.Engine.OnControllerDTChanged, handler
        End Try
    End Sub

    <Fact>
    Public Sub TheWebDashboardFillsTheHousesRowFromTheOverviewTable()
        ' The overview (260): the CFM level, then daily feed, daily water (987 tenths of a litre),
        ' feed conversion (17500 ten-thousandths), birds, initial birds and CFM percentage as
        ' Integers, 24 Shorts from the CO2 level (-1: no reading), then the average humidity 65.
        Dim buffer As Byte() = New Byte(3) {}.Concat(New Integer() {0, 987, 17500, 0, 0, 0}.SelectMany(Function(v) BitConverter.GetBytes(v))).
            Concat(BitConverter.GetBytes(CShort(-1))).Concat(New Byte(45) {}).Concat({CByte(65)}).Concat(New Byte(175) {}).ToArray()
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "260.bin"), buffer)
        Dim data As DataSet = Nothing, result As eRNBLResult = eRNBLResult.API_NULL_RESULT
        Dim done As New ManualResetEvent(False)
        m_farm.Engine.GetSiteControllersInfo(New GetSiteControllersInfoCallArguments(Guid.NewGuid().ToString(), "test", 0,
            Sub(res, id, ds, houses)
                result = res
                data = ds
                done.Set()
            End Sub))
        Assert.True(done.WaitOne(30000), "no GetSiteControllersInfo callback")
        Assert.Equal(eRNBLResult.API_SUCCESS, result)
        Dim house As DataRow = data.Tables("Houses").Select("House_Number = '1'").Single()
        Assert.Equal({"99", "1.75", "65", "- - -"}, {"WaterUsage", "FCR", "HumidityActual", "CO2Actual"}.Select(Function(c) house(c).ToString).ToArray())
    End Sub
End Class

''' <summary>
''' Every page of the Platinum's menu, read as the web site reads it (the layout's pages by menu id), on
''' a farm whose controller holds each page's table: MenuFarm's values where a page's class reads
''' devices, channels or records, zeros (4 KB) elsewhere.
''' </summary>
Public Class MenuPagesTests
    Implements IClassFixture(Of MenuFarm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As MenuFarm)
        m_farm = farm
    End Sub

    <Fact>
    Public Sub EveryPageOfTheMenuAnswersItsTable()
        Dim menu As Velvono.Interfaces.Models.clsMenuItem = Nothing
        Dim done As New ManualResetEvent(False)
        m_farm.Engine.GetControllerLayout(New GetControllerMenuLayoutCallArguments(Guid.NewGuid().ToString(), "test", 1, 1,
            Sub(res, h, r, m, id)
                menu = m
                done.Set()
            End Sub))
        Assert.True(done.WaitOne(60000), "no GetControllerLayout callback")
        ' The gateway's own pages (local users, software update) are the site's, not the controller's.
        Dim pages = menu.SubMenus.SelectMany(Function(m) m.SubMenus).Where(Function(m) m.ID < 100900).ToList()
        Assert.Equal(54, pages.Count)
        Dim failed As New List(Of String)
        For Each page In pages
            Dim result As eRNBLResult
            m_farm.GetTable(page.ID, result)
            If result <> eRNBLResult.API_SUCCESS Then failed.Add(page.ID & " " & page.MenuName & ": " & result.ToString)
        Next
        Assert.Empty(failed)
    End Sub
End Class

''' <summary>
''' The farm of Farm.vb whose controller also holds every other command up to 420 (zeros, 4 KB), and,
''' in range, the tables whose classes read devices, channels or records: a scale card of two channels
''' in the configuration (14), the feed conversion records 1 to 3 that the daily history header (339)
''' names (147: growth day, index, bird weight, feed conversion, daily feed), no light dimmer on the
''' communication's channels (237), a temperature definition for radiant heater 1 (53: device and its
''' sensors), the tunnel fans' air capacities (66), the silos' augers (215: silo scale, no auger), the
''' temperature sensors' calibration (19: device, reading, factor), the analog inputs' test (122: the
''' card's 16 channels, A/D, value, factor), the scale test (90: device, A/D, channel) and the scales'
''' calibration (17: device, offset, factor, channel).
''' </summary>
Public Class MenuFarm
    Inherits Farm

    Private Shared Function Id(group As Byte, number As Short, type As DeviceIOType) As Integer
        Return New DeviceID With {.GroupID = group, .DeviceNumber = number, .IOType = type}.v
    End Function

    Private Shared Function Bytes(ParamArray values() As Object) As Byte()
        Return values.SelectMany(Function(v) If(TypeOf v Is Integer, BitConverter.GetBytes(CInt(v)), If(TypeOf v Is Short, BitConverter.GetBytes(CShort(v)),
            If(TypeOf v Is Single, BitConverter.GetBytes(CSng(v)), {CByte(v)})))).ToArray()
    End Function

    Public Sub New()
        MyBase.New(Own())
    End Sub

    Private Shared Function Own() As Dictionary(Of Integer, Byte())
        Dim tables As New Dictionary(Of Integer, Byte()) From {
            {14, Farm.Tables()(14).Take(22).Concat(Bytes(48, CByte(CARD_KIND.SCALE_CARD), CByte(1), CByte(0), CByte(4), CByte(2), CByte(0), CByte(0))).Concat(New Byte(990) {}).ToArray()},
            {147, Enumerable.Range(1, 3).SelectMany(Function(n) Bytes(CShort(n), CShort(n), CShort(1000 * n), 15000 + n, 12000 * n)).ToArray()},
            {237, Enumerable.Range(1, 10).SelectMany(Function(n) Bytes(16776960)).ToArray()},
            {53, Bytes(Id(3, 0, DeviceIOType.Relay), CByte(1), CByte(1))},
            {66, Bytes(Id(5, 0, DeviceIOType.Relay), 10000.0F, Id(5, 1, DeviceIOType.Relay), 10000.0F)},
            {215, Enumerable.Range(0, 4).SelectMany(Function(n) Bytes(Id(17, CShort(n), DeviceIOType.ScaleInput), 16776960)).ToArray()},
            {19, Enumerable.Range(0, 2).SelectMany(Function(n) Bytes(Id(53, CShort(n), DeviceIOType.AnalogInput), 24.5F, CShort(0))).ToArray()},
            {122, Enumerable.Range(0, 16).SelectMany(Function(c) Bytes(c, CShort(512), 24.5F, 1.0F)).ToArray()},
            {17, Enumerable.Range(0, 2).SelectMany(Function(n) Bytes(Id(17, CShort(n), DeviceIOType.ScaleInput), CShort(0), 1.0F, CByte(n))).ToArray()},
            {90, Enumerable.Range(0, 2).SelectMany(Function(n) Bytes(Id(17, CShort(n), DeviceIOType.ScaleInput), CShort(512), CByte(n))).ToArray()}}
        Dim common = Farm.Tables()
        For Each command In Enumerable.Range(2, 419).Where(Function(c) Not tables.ContainsKey(c) AndAlso Not common.ContainsKey(c))
            tables(command) = New Byte(4095) {}
        Next
        Return tables
    End Function
End Class
