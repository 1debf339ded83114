''' <summary>
''' The common farm with other cards (system configuration 14): its relay card; an analog input card
''' of 16 channels from channel 1 in slot 3; an emergency relay card of 8 relays in slot 4; a scale
''' card of 2 channels in slot 5; and a digital input card of 16 channels from channel 1 in slot 6.
''' Its inputs (35) add an inside humidity sensor (60) and two water meters (63); the IO map (28)
''' puts the temperature sensors on analog channels 1 and 2, the humidity sensor on 3 and the water
''' meters on digital channels 1 and 2. Its outputs (33) add the feeder window's open and close
''' relays (26, 27) and the feed line's up and down relays (28, 29), on relay channels 6 to 9.
''' </summary>
Public Class TestAndServiceFarm
    Inherits Farm

    Public Sub New()
        MyBase.New(New Dictionary(Of Integer, Byte()) From {
            {14, Farm.Tables()(14).Take(11).Concat(CardRecord(1, CARD_KIND.ANALOG_IN_CARD, 1, 3, 16, 0)).Concat(
                 CardRecord(33, CARD_KIND.RELAY_CARD, 2, 4, 8, RelayCardType.EMERGENCY)).Concat(CardRecord(0, CARD_KIND.SCALE_CARD, 0, 5, 2, 0)).Concat(
                 CardRecord(1, CARD_KIND.DIGITAL_IN_CARD, 0, 6, 16, 0)).Concat(New Byte(1023 - 55) {}).ToArray()},
            {33, Groups({3, 2, OutputDeviceTypeIs.IS_RELAY}, {5, 2, OutputDeviceTypeIs.IS_RELAY}, {11, 1, OutputDeviceTypeIs.IS_RELAY}, {12, 1, OutputDeviceTypeIs.IS_RELAY}, {50, 1, OutputDeviceTypeIs.IS_ANALOG_OUT},
                 {26, 1, OutputDeviceTypeIs.IS_RELAY}, {27, 1, OutputDeviceTypeIs.IS_RELAY}, {28, 1, OutputDeviceTypeIs.IS_RELAY}, {29, 1, OutputDeviceTypeIs.IS_RELAY})},
            {35, Groups({53, 2, InputDeviceTypeIs.IS_ANALOG_IN}, {62, 1, InputDeviceTypeIs.IS_ANALOG_IN}, {17, 4, InputDeviceTypeIs.IS_SCALE}, {60, 1, InputDeviceTypeIs.IS_ANALOG_IN}, {63, 2, InputDeviceTypeIs.IS_DIGITAL_IN})},
            {28, Farm.Tables()(28).Take(23).Concat(
                 Sensor(53, 0, DeviceIOType.AnalogInput, 1, 3, CARD_KIND.ANALOG_IN_CARD)).Concat(Sensor(53, 1, DeviceIOType.AnalogInput, 2, 3, CARD_KIND.ANALOG_IN_CARD)).Concat(
                 Sensor(60, 0, DeviceIOType.AnalogInput, 3, 3, CARD_KIND.ANALOG_IN_CARD)).Concat(
                 Sensor(63, 0, DeviceIOType.DigitalInput, 1, 6, CARD_KIND.DIGITAL_IN_CARD)).Concat(Sensor(63, 1, DeviceIOType.DigitalInput, 2, 6, CARD_KIND.DIGITAL_IN_CARD)).Concat(
                 Enumerable.Range(26, 4).SelectMany(Function(g) Sensor(CByte(g), 0, DeviceIOType.Relay, CShort(g - 20), 2, CARD_KIND.RELAY_CARD))).ToArray()}})
    End Sub

    Private Shared Function Sensor(group As Byte, number As Short, type As DeviceIOType, channel As Short, slot As Short, kind As CARD_KIND) As Byte()
        Return Device(New DeviceID With {.GroupID = group, .DeviceNumber = number, .IOType = type}, channel, slot, kind)
    End Function
End Class

''' <summary>
''' The test and service menus' tables (and Water On Demand) through the engine by their menus (BC_3010_MenuList.json),
''' grid rows and command sizes, on the controller stand-in of TestAndServiceFarm.
''' </summary>
Public Class TestAndServiceTests
    Implements IClassFixture(Of TestAndServiceFarm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As TestAndServiceFarm)
        m_farm = farm
    End Sub

    <Fact>
    Public Sub TheOnlyEmergencyCardShowsItsTemperatureAndBatteryInTheFirstSlot()
        ' Batteries good and low, cycle on 30 and off 90, set point 22.5, temperatures 18.5 and 100.
        m_farm.Write(78, {CByte(2), CByte(1)}.Concat(BitConverter.GetBytes(30S)).Concat(BitConverter.GetBytes(90S)) _
            .Concat({22.5F, 18.5F, 100.0F}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray())
        Assert.Equal(New String() {"18.5", Utilities.LANG_KEY_NA, "22.5", "LangKey_Good", Utilities.LANG_KEY_NA, "30", "90"}, Farm.Values(m_farm.Read(78), 1))
    End Sub

    <Fact>
    Public Sub TheScaleTestShowsEachScaleChannelsDeviceAndAToD()
        ' Memory version 11: device, A/D and channel (7 bytes) for each of the scale card's 2
        ' channels: silo 17's first scale on channel 0, nothing on channel 1.
        Dim silo As New DeviceID With {.GroupID = 17, .IOType = DeviceIOType.ScaleInput}
        m_farm.Write(90, BitConverter.GetBytes(silo.v).Concat(BitConverter.GetBytes(CUShort(512))).Concat({CByte(0)}).Concat(
              BitConverter.GetBytes(Utilities.NOT_CONNECTED_IO)).Concat(BitConverter.GetBytes(CUShort(7))).Concat({CByte(1)}).ToArray())
        Dim data As DataSet = m_farm.Read(90)
        Assert.Equal(New String() {"Silo 1", "LangKey_NONE"}, Farm.Values(data, 0))
        Assert.Equal(New String() {"512", "0"}, Farm.Values(data, 2))
    End Sub

    Private Shared Function Rows(data As DataSet, count As Integer) As String()
        Return data.Tables("Data").Rows.Cast(Of DataRow).Take(count).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub TheAnalogSensorsTestNamesTheIOMapsSensorsAndShowsTheirReadings()
        ' Version 2: channel (from 0), A/D, value (temperatures in hundredths) and factor (14 bytes)
        ' for each of the analog card's 16 channels; the IO map's sensors are on the first three.
        m_farm.Write(122, Enumerable.Range(0, 16).SelectMany(Function(c) BitConverter.GetBytes(c).Concat(BitConverter.GetBytes(CShort(100 + c))).Concat(BitConverter.GetBytes(2050.0F + 100 * c)).Concat(BitConverter.GetBytes(1.0F))).ToArray())
        Dim data As DataSet = m_farm.Read(122)
        Assert.Equal(16, data.Tables("Data").Rows.Count)
        Assert.Equal(New String() {"1 Temperature 1 100 20.5", "2 Temperature 2 101 21.5", "3 HumidityIn 1 102 2250"}, Rows(data, 3))
    End Sub

    <Fact>
    Public Sub TheDigitalSensorsTestShowsEachDigitalInputsPulsesUnderItsCard()
        ' Version 2: channel (from 0), pulse and count (9 bytes) for each of the digital card's 16
        ' channels.
        m_farm.Write(123, Enumerable.Range(0, 16).SelectMany(Function(c) BitConverter.GetBytes(c).Concat({CByte(c Mod 2)}).Concat(BitConverter.GetBytes(1000 + c))).ToArray())
        Dim data As DataSet = m_farm.Read(123)
        Assert.Equal(New String() {"WaterMeter 1 0 1000", "WaterMeter 2 1 1001"}, Rows(data, 2))
        ' One header spans the card's 16 rows: card 1 in the main box, slot 6 shown from 1.
        Assert.Equal(New String() {"0 15 LangKey_Card||1||||$LangKey_Main||||$LangKey_Slot||7"}, data.Tables("SecondaryMDT").Rows.Cast(Of DataRow).Select(Function(h) h(0) & " " & h(1) & " " & h(2)).ToArray())
    End Sub

    <Fact>
    Public Sub TheHumidityCalibrationShowsEachHumiditySensorsReadingAndFactor()
        ' Memory version 11: device, reading and factor (10 bytes) of the inside humidity sensor.
        Dim sensor As New DeviceID With {.GroupID = 60, .IOType = DeviceIOType.AnalogInput}
        m_farm.Write(16, BitConverter.GetBytes(sensor.v).Concat(BitConverter.GetBytes(55.5F)).Concat(BitConverter.GetBytes(3S)).Concat(New Byte(9) {}).ToArray())
        Assert.Equal(New String() {"HumidityIn1 55.5 3"}, Rows(m_farm.Read(16), 1))
    End Sub

    <Fact>
    Public Sub TheWaterCalibrationShowsTheMetersBeforeTheCoolPadAndFogger()
        ' The cool pad's factor, one for each of the two water meters, then the fogger's.
        m_farm.Write(48, {1.5F, 2.5F, 3.5F, 4.5F}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
        Assert.Equal(New String() {"2.5", "3.5", "1.5", "4.5"}, Farm.Values(m_farm.Read(48), 1))
    End Sub

    <Fact>
    Public Sub TheWindDirectionCalibrationShowsTheDirectionAndFactor()
        ' Device, direction and factor.
        m_farm.Write(228, BitConverter.GetBytes(0).Concat(BitConverter.GetBytes(90.0F)).Concat(BitConverter.GetBytes(1.5F)).ToArray())
        Assert.Equal(New String() {" 90 1.5"}, Rows(m_farm.Read(228), 1))
    End Sub

    <Fact>
    Public Sub TheFeedCalibrationShowsEachSilosSystemAndAmount()
        ' One record a silo (group 17 holds 4): system, a spare byte, then the amount.
        m_farm.Write(47, Enumerable.Range(0, 4).SelectMany(Function(c) {CByte(c), CByte(0)}.Concat(BitConverter.GetBytes(10.0F * (c + 1)))).ToArray())
        Assert.Equal(New String() {" 1 0 10", " 2 1 20", " 3 2 30", " 4 3 40"}, Rows(m_farm.Read(47), 4))
    End Sub

    <Fact>
    Public Sub TheFeedLineCalibrationIsSavedAndReadBack()
        ' Lines 1 up, 1 down, 2 up and 2 down; the rows show them as lines 1, 3, 2 and 4.
        m_farm.Write(235, New Short() {10, 20, 30, 40}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
        Dim data As DataSet = m_farm.Read(235)
        Assert.Equal(New String() {"PP_FeedLine_1 10", "PP_FeedLine_3 20", "PP_FeedLine_2 30", "PP_FeedLine_4 40"}, Rows(data, 4))
        data.Tables("Data").Rows(2)(1) = "35"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(235, data))
        Assert.Equal(New Short() {10, 20, 35, 40}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray(), m_farm.Table(235))
        Assert.Equal("35", Farm.Values(m_farm.Read(235), 1)(2))
    End Sub

    <Fact>
    Public Sub AFeedLineValueBeyondAShortKeepsTheCell()
        m_farm.Write(235, New Short() {10, 20, 30, 40}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
        Dim data As DataSet = m_farm.Read(235)
        Dim check = m_farm.Engine.CheckValidition(New CheckValidationCallArguments("test", 1, 235, "40000", 2, 1, data, 1))
        Assert.Equal("30", check.CheckValidationChanges.Rows(2)(1).ToString)
    End Sub

    <Fact>
    Public Sub TheTemperatureCalibrationShowsEachSensorsReadingAndFactor()
        ' Device, reading in hundredths and factor in thousandths (10 bytes) of each of the two
        ' temperature sensors; a reading of 10000 is a sensor that is not connected.
        m_farm.Write(19, {0, 1}.SelectMany(Function(n) BitConverter.GetBytes(New DeviceID With {.GroupID = 53, .DeviceNumber = CShort(n), .IOType = DeviceIOType.AnalogInput}.v).Concat(
              BitConverter.GetBytes(If(n = 0, 2050.0F, 10000.0F))).Concat(BitConverter.GetBytes(500S))).ToArray())
        Assert.Equal(New String() {"1 Temperature 1 20.5 0.5", "2 Temperature 2 " & Utilities.LANG_KEY_NA & " LangKey_NotConnectectSign"}, Rows(m_farm.Read(19), 2))
    End Sub

    <Fact>
    Public Sub TheStaticPressureTestShowsTheReading()
        ' One Short; the table writes only the value's column.
        m_farm.Write(124, BitConverter.GetBytes(35S))
        Assert.Equal(New String() {"35"}, Farm.Values(m_farm.Read(124), 1))
    End Sub

    <Fact>
    Public Sub TheNippleFlushingIsSavedAndReadBack()
        ' All 20 start times (minutes from midnight), then the 20 on times, then the 20 statuses.
        m_farm.Write(139, Enumerable.Range(0, 20).SelectMany(Function(i) BitConverter.GetBytes(CShort(390 + 60 * i))).Concat(
              Enumerable.Range(0, 20).Select(Function(i) CByte(5 + i))).Concat(Enumerable.Range(0, 20).Select(Function(i) CByte(i Mod 2))).ToArray())
        Dim data As DataSet = m_farm.Read(139)
        Assert.Equal(New String() {"06:30 5 0", "07:30 6 1"}, Rows(data, 2))
        data.Tables("Data").Rows(1)(0) = "08:15"
        data.Tables("Data").Rows(1)(1) = "9"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(139, data))
        Dim saved As Byte() = m_farm.Table(139)
        Assert.Equal(495S, BitConverter.ToInt16(saved, 2))
        Assert.Equal(9, saved(41))
        Assert.Equal(New String() {"06:30 5 0", "08:15 9 1"}, Rows(m_farm.Read(139), 2))
    End Sub

    <Fact>
    Public Sub TheFeedersAndDrinkersShowTheWindowAndFeedLineOfEachDay()
        ' Ten days of day, window position, a spare byte, drinker and feed line lifts in tenths.
        m_farm.Write(137, Enumerable.Range(0, 10).SelectMany(Function(i) BitConverter.GetBytes(CShort(i * 7)).Concat({CByte(10 + i), CByte(0)}).Concat(
              BitConverter.GetBytes(CShort(300 + i))).Concat(BitConverter.GetBytes(CShort(125 + i)))).ToArray())
        Dim data As DataSet = m_farm.Read(137)
        ' Without drink line relays, no drinker column: day, window position and feed line lift.
        Assert.Equal(New String() {"0 10 12.5", "7 11 12.6"}, Rows(data, 2))
        ' The feed line's header and caption name its unit (centimetres); the drinker's field is gone.
        Assert.Equal(New String() {"FeedDrink_Day 0 FeedDrink_Day FeedDrink_Day", "FeedDrink_WinPos 1 FeedDrink_WinPos FeedDrink_WinPos",
            "FeedDrink_FeederLineLift 2 LangKey_FeederLineLiftCm LangKey_FeederLineLiftCm"}, data.Tables("MDT").Rows.Cast(Of DataRow).Select(Function(r) r("FieldName") & " " & r("FromCol") & " " & r("HeaderText") & " " & r("CaptionText")).ToArray())
        data.Tables("Data").Rows(0)(2) = "13.5"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(137, data))
        Dim saved As Byte() = m_farm.Table(137)
        Assert.Equal(New Short() {300, 135}, {BitConverter.ToInt16(saved, 4), BitConverter.ToInt16(saved, 6)})
        Assert.Equal(New String() {"0 10 13.5"}, Rows(m_farm.Read(137), 1))
    End Sub

    <Fact>
    Public Sub TheWaterOnDemandIsSavedAndReadBack()
        ' Version 1, sized by the controller: 50 rows of valve, day, from and to times (minutes from
        ' midnight); the rows show day, from, to and valve.
        m_farm.Write(165, Enumerable.Range(0, 50).SelectMany(Function(i) New Short() {CShort(i + 1), CShort(i), CShort(360 + i), CShort(420 + i)}).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
        Dim data As DataSet = m_farm.Read(165)
        Assert.Equal(New String() {"0 06:00 07:00 1", "1 06:01 07:01 2"}, Rows(data, 2))
        data.Tables("Data").Rows(1)(2) = "08:00"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(165, data))
        Assert.Equal(480S, BitConverter.ToInt16(m_farm.Table(165), 14))
        Assert.Equal(New String() {"0 06:00 07:00 1", "1 06:01 08:00 2"}, Rows(m_farm.Read(165), 2))
    End Sub

    <Fact>
    Public Sub AVersionTwoWaterOnDemandIsSavedFromItsOwnRows()
        ' Version 2, the water-on-demand group (22) with no output connected: 50 rows of day and from
        ' time.
        Dim bytes = Function(from As Short) Enumerable.Range(0, 50).SelectMany(Function(i) New Short() {CShort(i), If(i = 1, from, CShort(360 + i))}).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(165) = bytes(361)
        Dim objTable As New WaterOnDemand
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 165, 200, 2, New cProgramConfigData(11), InstallationTests.Devices(New Dictionary(Of Short, Short) From {{22, 1}})))
        objTable.TableSize = 200
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal("1 06:01", dg(1, 0) & " " & dg(1, 1))
        dg(1, 1) = "08:00"
        ClimateProgramTests.Send(objTable, dg)
        Assert.Equal(bytes(480), objController.Tables(165))
    End Sub
End Class
