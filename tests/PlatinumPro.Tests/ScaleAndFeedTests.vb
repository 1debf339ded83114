''' <summary>
''' Farm.vb's controller with a scale card besides (system configuration 14): two channels from
''' channel 48 in slot 4, where silos 1 and 2 are connected; and an auger group (output group 25,
''' two relays) whose augers 1 and 2 sit on channels 6 and 7 of the relay card in slot 2 (IO map 28).
''' </summary>
Public Class ScaleFarm
    Inherits Farm

    Public Sub New()
        MyBase.New(New Dictionary(Of Integer, Byte()) From {
            {14, Farm.Tables()(14).Take(22).Concat(CardRecord(48, CARD_KIND.SCALE_CARD, 1, 4, 2, 0)).Concat(New Byte(1023 - 33) {}).ToArray()},
            {33, Farm.Tables()(33).Take(25).Concat(Groups({25, 2, OutputDeviceTypeIs.IS_RELAY})).Take(1024).ToArray()},
            {28, Farm.Tables()(28).Concat(Device(Auger(1), 6, 2, CARD_KIND.RELAY_CARD)).Concat(Device(Auger(2), 7, 2, CARD_KIND.RELAY_CARD)).Concat(
                 Device(Silo(1), 48, 4, CARD_KIND.SCALE_CARD)).Concat(Device(Silo(2), 49, 4, CARD_KIND.SCALE_CARD)).ToArray()}})
    End Sub

    Public Shared Function Auger(number As Integer) As DeviceID
        Return New DeviceID With {.GroupID = 25, .DeviceNumber = number - 1, .IOType = DeviceIOType.Relay}
    End Function

    Public Shared Function Silo(number As Integer) As DeviceID
        Return New DeviceID With {.GroupID = 17, .DeviceNumber = number - 1, .IOType = DeviceIOType.ScaleInput}
    End Function
End Class

''' <summary>
''' The scale and feed tables through the engine by their menus (BC_3010_MenuList.json), grid rows
''' and command sizes, on the controller stand-in.
''' </summary>
Public Class ScaleAndFeedTests
    Implements IClassFixture(Of ScaleFarm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As ScaleFarm)
        m_farm = farm
    End Sub

    <Fact>
    Public Sub TheSelectedCurveIsShownWithTheCurrentDaysWeightAndSavedBack()
        ' 30 days (0, 7, 14, ...), then six blocks of 30 weights: curve 0 female and male, curve 1
        ' female and male, curve 2 female and male. The scales' general setting (58) selects curve 1;
        ' the farm's growth day is 42 at 14:35. The installation data (144) gives the sexed mode: a
        ' female and a male weight. The reference weights (79) and curve offset (218) are read with it.
        Dim curve As New List(Of Byte)
        curve.AddRange(Enumerable.Range(0, 30).SelectMany(Function(i) BitConverter.GetBytes(CShort(7 * i))))
        For block As Integer = 0 To 5
            Dim intBlock As Integer = block
            curve.AddRange(Enumerable.Range(0, 30).SelectMany(Function(i) BitConverter.GetBytes(CSng(intBlock + 0.1 * i + 0.05))))
        Next
        m_farm.Write(44, curve.ToArray())
        m_farm.Write(58, {CByte(0), CByte(10), CByte(1)}.Concat(New Byte(10) {}).ToArray())
        m_farm.Write(79, New Byte(7) {})
        m_farm.Write(218, New Byte(3) {})
        Dim data As DataSet = m_farm.Read(44)
        Dim rows As DataRow() = data.Tables("Data").Rows.Cast(Of DataRow).ToArray()
        Assert.Equal(New String() {"0 2.050 3.050", "7 2.150 3.150"}, rows.Take(2).Select(Function(r) r(0) & " " & r(1) & " " & r(2)).ToArray())
        ' Day 42 at 14:35 lies 875 / 1440 of a day past row 6 (day 42) toward row 7 (day 49).
        Assert.Equal("LangKey_CurrentDay 2.66 3.66", rows(30)(0) & " " & rows(30)(1) & " " & rows(30)(2))

        rows(1)(1) = "2.180"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(44, data))
        ' Curve 1's female block starts after the days and two blocks: 60 + 2 * 120 bytes.
        Dim sent As Byte() = m_farm.Table(44)
        Assert.Equal(2.18F, BitConverter.ToSingle(sent, 300 + 4))
        Assert.Equal(curve.Skip(420).ToArray(), sent.Skip(420).ToArray())
        Assert.Equal("2.180", m_farm.Read(44).Tables("Data").Rows(1)(1).ToString)
    End Sub

    <Fact>
    Public Sub TheBirdScaleSettingSavesTheSexedRangeAndTheReferenceWeights()
        ' The scales' general setting (58): sexed, uniformity 10, curve 0, sexed range 20 above and
        ' 15 below, the mixed ranges, weigh on feed, then the weighing window 06:00 to 18:00 in
        ' minutes. The reference weights (79): 1.25 and 2.5.
        m_farm.Write(58, New Byte() {0, 10, 0, 20, 15, 0, 0, 0, 0, 0}.Concat(BitConverter.GetBytes(360S)).Concat(BitConverter.GetBytes(1080S)).ToArray())
        m_farm.Write(79, {1.25F, 2.5F}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
        Dim data As DataSet = m_farm.Read(58)
        ' The installation data's sexed mode (144) keeps the one range and the reference weights.
        Assert.Equal(New String() {"BirdScaleSetting_StartTime 06:00", "BirdScaleSetting_EndTime 18:00", "BirdScaleSetting_UpperRange 20", "BirdScaleSetting_LowerRange 15", "BirdScaleSetting_ReferenceWeight_1 1.250", "BirdScaleSetting_ReferenceWeight_2 2.500"},
                     data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r("key") & " " & r("text")).ToArray())
        data.Tables("Data").Rows(2)("text") = "25"
        data.Tables("Data").Rows(4)("text") = "1.5"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(58, data))
        Assert.Equal(25, m_farm.Table(58)(3))
        Assert.Equal(1.5F, BitConverter.ToSingle(m_farm.Table(79), 0))
        Assert.Equal(New String() {"25", "1.500"}, m_farm.Read(58).Tables("Data").Rows.Cast(Of DataRow).Where(Function(r, i) i = 2 OrElse i = 4).Select(Function(r) r("text").ToString).ToArray())
    End Sub

    <Fact>
    Public Sub TheFeedConversionHistoryShowsEachDaysWeightFeedAndConversion()
        ' The daily history property (339) names record 3 the last; records 1 to 3 (147): growth day,
        ' index, bird weight in grams, feed conversion in ten-thousandths (record 2 has none: -1) and
        ' daily feed in tenths.
        m_farm.Write(147, Enumerable.Range(1, 3).SelectMany(Function(n) BitConverter.GetBytes(CShort(n)).Concat(BitConverter.GetBytes(CUShort(n))).Concat(BitConverter.GetBytes(CUShort(2000 + 100 * n))) _
            .Concat(BitConverter.GetBytes(If(n = 2, -1, 15000 + 100 * n))).Concat(BitConverter.GetBytes(CUInt(12340 + n)))).ToArray())
        Dim shown As DataTable = m_farm.Read(147).Tables("Data")
        Assert.Equal(New String() {"1|2.1|1234|1.51", "2|2.2|1234|" & Utilities.LANG_KEY_NA, "3|2.3|1234|1.53"}, shown.AsEnumerable().Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub TheFeedInventoryShowsEachDaysFeedAndTheSilosTotalsAndSavesAnAmount()
        ' 100 records of a DOS date and four silos' feed (record 1: 10 December 2026, 500 and 250),
        ' the four total feeds, the active bin, then each silo's device, channel and weight (1200,
        ' 800). The feed inventory set point (128) is read with it. The farm's silos are connected (on
        ' its scale card), so the page has no active-silo row.
        Dim dosDate As Short = ((2026 - 1980) << 9) Or (12 << 5) Or 10
        Dim silos = Function(second As Single) New Byte(17) {}.Concat(BitConverter.GetBytes(dosDate)).Concat({500.0F, second, 0.0F, 0.0F}.SelectMany(Function(v) BitConverter.GetBytes(v))) _
            .Concat(New Byte(98 * 18 + 16 + 4 - 1) {}).Concat({1200.0F, 800.0F, 0.0F, 0.0F}.SelectMany(Function(w) New Byte(5) {}.Concat(BitConverter.GetBytes(w)))).ToArray()
        m_farm.Write(10, silos(250.0F))
        m_farm.Write(128, New Byte(43) {})
        Dim data As DataSet = m_farm.Read(10)
        Dim rows As DataRow() = data.Tables("Data").Rows.Cast(Of DataRow).ToArray()
        Assert.Equal(New Date(2026, 12, 10), Date.Parse(rows(0)(0).ToString, Globalization.CultureInfo.CurrentCulture))
        Assert.Equal(New String() {"500.000", "250.000"}, {rows(0)(1).ToString, rows(0)(2).ToString})
        ' Row 98 totals each silo by the weight the controller keeps for it.
        Assert.Equal(New String() {"LangKey_TotalFeed", "1200", "800", "0", "0"}, rows(98).ItemArray.Select(Function(v) v.ToString).ToArray())
        Assert.Equal("", rows(99)(0).ToString)

        rows(0)(2) = "300"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(10, data))
        ' The amount goes back in record 1; the silos' weights stay as the controller has them.
        Assert.Equal(silos(300.0F), m_farm.Table(10))
    End Sub

    <Fact>
    Public Sub AFeedInventoryAmountAboveTheLimitKeepsTheCellsAmount()
        ' Empty records and silos: every amount shows 0, and 99999 is the most a silo takes.
        m_farm.Write(10, New Byte(1859) {})
        m_farm.Write(128, New Byte(43) {})
        Dim data As DataSet = m_farm.Read(10)
        Dim shown As String = data.Tables("Data").Rows(0)(1).ToString
        Dim check = m_farm.Engine.CheckValidition(New CheckValidationCallArguments("test", 1, 10, "100000", 0, 1, data, 1))
        Assert.Equal(shown, check.CheckValidationChanges.Rows(0)(1).ToString)
    End Sub

    <Fact>
    Public Sub TheFeedScaleProgramOfTableVersion4KeepsItsHeaderSavesTheTwentiethDayAndRereads()
        ' Memory version 22, table version 4: 200 birds, a daily target of 12.5 and the augers'
        ' targets 40, 30, 20, 10; then twenty entries of day, four shares and feed per bird.
        Dim program = Function(feed As Single) BitConverter.GetBytes(200).Concat(BitConverter.GetBytes(12.5F)).Concat(New Short() {40, 30, 20, 10}.SelectMany(Function(v) BitConverter.GetBytes(v))) _
            .Concat(Enumerable.Range(0, 20).SelectMany(Function(i) BitConverter.GetBytes(7 * i).Concat({100.0F, 0.0F, 0.0F, 0.0F, feed}.SelectMany(Function(v) BitConverter.GetBytes(v))))).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(194) = program(0.1F)
        Dim objTable As New FeedScaleProgram
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 194, 496, 4, New cProgramConfigData(22)))
        objTable.TableSize = 496
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        dg(19, 1) = "0.2"
        ClimateProgramTests.Send(objTable, dg)
        Assert.Equal(program(0.1F).Take(16 + 19 * 24 + 20).ToArray(), objController.Tables(194).Take(16 + 19 * 24 + 20).ToArray())
        Assert.Equal(0.2F, BitConverter.ToSingle(objController.Tables(194), 16 + 19 * 24 + 20))

        ' A second read shows what the controller holds now.
        objController.Tables(194) = program(0.3F)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(0.3, CDbl(ClimateProgramTests.Grid(objTable)(0, 1)), 3)
    End Sub

    <Fact>
    Public Sub TheScaleCalibrationShowsEachScaleChannelsDeviceFactorAndOffset()
        ' A record a channel of the scale card: the device, its offset, factor and channel (sent from
        ' 0): silo 17's first scale with offset 12 and factor 1.5, then no device.
        Dim silo As New DeviceID With {.GroupID = 17, .IOType = DeviceIOType.ScaleInput}
        m_farm.Write(17, BitConverter.GetBytes(silo.v).Concat(BitConverter.GetBytes(12S)).Concat(BitConverter.GetBytes(1.5F)).Concat({CByte(0)}).Concat(
              BitConverter.GetBytes(Utilities.NOT_CONNECTED_IO)).Concat(New Byte(5) {}).Concat({CByte(1)}).ToArray())
        Assert.Equal(New String() {"1 Silo 1 1.500 12", "2  0 0.000 0"}, m_farm.Read(17).Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub TheScalesGeneralSettingSavesTheSelectedCurve()
        ' Sexed (0), uniformity 10, curve 0; the rest of the general setting (58) as it is. The mode
        ' saved is the one the program setup keeps for the bird scale setting.
        m_farm.Write(58, New Byte() {0, 10, 0, 20, 15, 5, 6, 7, 8, 0}.Concat(BitConverter.GetBytes(360S)).Concat(BitConverter.GetBytes(1080S)).ToArray())
        Dim data As DataSet = m_farm.Read(1058)
        Assert.Equal(New String() {"GlobalSetting_ScaleMode 0", "GlobalSetting_UniformityRange 10", "GlobalSetting_CurveSelector 0"}, data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r("key") & " " & r("text")).ToArray())
        data.Tables("Data").Rows(2)("text") = "2"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(1058, data))
        Assert.Equal(New Byte() {0, 10, 2, 20, 15, 5, 6, 7, 8, 0}.Concat(BitConverter.GetBytes(360S)).Concat(BitConverter.GetBytes(1080S)).ToArray(), m_farm.Table(58))
        Assert.Equal("2", m_farm.Read(1058).Tables("Data").Rows(2)("text").ToString)
    End Sub

    <Fact>
    Public Sub TheScaleLayoutListsTheScaleCardsChannels()
        ' A record a channel: the device and the channel; neither channel holds a device.
        m_farm.Write(56, New Byte(11) {})
        Dim data As DataSet = m_farm.Read(56)
        Assert.Equal(New String() {"48 0 0", "49 0 0"}, data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        ' The card's header: card 2 of the main box, in slot 5 (slots are shown from 1).
        Assert.Equal("LangKey_Card||2||||$LangKey_Main||||$LangKey_Slot||5", data.Tables("SecondaryMDT").Rows(0)("GroupName").ToString)
    End Sub

    <Fact>
    Public Sub TheSiloAugerLayoutShowsEachSilosAugerAndSavesANewOne()
        ' A record a silo (4): the silo, then its auger, Int32s; silo 1 feeds from auger 2, the others
        ' from none.
        Dim layout = Function(augers As Integer()) Enumerable.Range(1, 4).SelectMany(Function(n) BitConverter.GetBytes(ScaleFarm.Silo(n).v).Concat(BitConverter.GetBytes(augers(n - 1)))).ToArray()
        m_farm.Write(215, layout({ScaleFarm.Auger(2).v, Utilities.NOT_CONNECTED_IO, Utilities.NOT_CONNECTED_IO, Utilities.NOT_CONNECTED_IO}))
        Dim data As DataSet = m_farm.Read(215)
        Dim rows As DataRow() = data.Tables("Data").Rows.Cast(Of DataRow).ToArray()
        Assert.Equal(New String() {"LangKey_ParametersOnly_2||$DeviceGroup_Silo||1 1 2", "LangKey_ParametersOnly_2||$DeviceGroup_Silo||2 0 ---"}, rows.Take(2).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())

        rows(1)(1) = "1"
        rows(1)(2) = "1"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(215, data))
        Assert.Equal(layout({ScaleFarm.Auger(2).v, ScaleFarm.Auger(1).v, Utilities.NOT_CONNECTED_IO, Utilities.NOT_CONNECTED_IO}), m_farm.Table(215))
    End Sub
End Class
