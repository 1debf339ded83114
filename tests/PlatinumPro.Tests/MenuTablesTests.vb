Imports Velvono.Interfaces

''' <summary>
''' The installation, set point, scale, test and service tables through the engine by their menus
''' (BC_3010_MenuList.json), grid rows and command sizes, on the controller stand-in of Farm.vb.
''' </summary>
Public Class MenuTablesTests
    Implements IClassFixture(Of Farm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As Farm)
        m_farm = farm
    End Sub

    <Fact>
    Public Sub TheSetupShowsTheInstallationUnitsAndSavesTheEditedOnes()
        ' Version 3 (12 bytes): the units and modes of the installation data the scan read (144).
        m_farm.Write(49, New Byte(11) {})
        Dim data As DataSet = m_farm.Read(49)
        Assert.Equal(12, data.Tables("Data").Rows.Count)
        Assert.Equal("0", Farm.Values(data, 1)(1))
        data.Tables("Data").Rows(1)(1) = CShort(TempUnits.F)
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(49, data))
        ' Temperature, pressure, zones, minimum, natural, tunnel, history, length, capacity, weight,
        ' wind speed, feed area.
        Assert.Equal({CByte(TempUnits.F)}.Concat(New Byte(10) {}).ToArray(), m_farm.Table(49))
        Assert.Equal(CShort(TempUnits.F).ToString, Farm.Values(m_farm.Read(49), 1)(1))
    End Sub

    <Fact>
    Public Sub TheVentilationLevelParametersAreSavedFromTheRowsTheyAreShownIn()
        ' Version 2: max levels 10, first tunnel level 6, fans to tunnel 4, wind chill on; delays
        ' 30, 40; cycle 300; tunnel exit delay 60; then four Single differences.
        Dim bytes = Function(first As Byte, cycle As Short) New Byte() {10, first, 4, 1}.Concat(New Short() {30, 40, cycle, 60}.SelectMany(Function(v) BitConverter.GetBytes(v))) _
            .Concat({2.0F, 3.0F, 5.0F, 0.5F}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray()
        m_farm.Write(103, bytes(6, 300))
        Dim data As DataSet = m_farm.Read(103)
        ' Rows 0 and 5 head the level and tunnel groups.
        Assert.Equal(New String() {"", "10", "300", "30", "40", "", "6", "4", "60", "2", "3", "1", "5", "0.5"}, Farm.Values(data, 1))
        data.Tables("Data").Rows(2)(1) = "320"
        data.Tables("Data").Rows(6)(1) = "7"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(103, data))
        Assert.Equal(bytes(7, 320), m_farm.Table(103))
        Dim shown As String() = Farm.Values(m_farm.Read(103), 1)
        Assert.Equal("320 7", shown(2) & " " & shown(6))
    End Sub

    <Fact>
    Public Sub TheSiloSettingIsSavedAndReadBack()
        ' Resume time 15 (a byte), then the minimum fill 500 and the fill detection 200 (Singles).
        m_farm.Write(69, {CByte(15)}.Concat(BitConverter.GetBytes(500.0F)).Concat(BitConverter.GetBytes(200.0F)).ToArray())
        Dim data As DataSet = m_farm.Read(69)
        Assert.Equal(New String() {"500", "200", "15"}, Farm.Values(data, 1))
        data.Tables("Data").Rows(0)(1) = "650"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(69, data))
        Assert.Equal(650.0F, BitConverter.ToSingle(m_farm.Table(69), 1))
        Assert.Equal("650", Farm.Values(m_farm.Read(69), 1)(0))
    End Sub

    <Fact>
    Public Sub TheAnalogSensorsShowTheIOMapsSensorsOnTheirChannels()
        ' Channels 32 and 33 of the analog input card hold temperature sensors 1 and 2 (IO map 28).
        m_farm.Write(51, New Byte(16 * 6 - 1) {})
        Dim data As DataSet = m_farm.Read(51)
        Assert.Equal({"32 53 1", "33 53 2", "34 0 0"}, data.Tables("Data").Rows.Cast(Of DataRow).Take(3).Select(Function(r) r(0) & " " & r(1) & " " & r(2)).ToArray())
    End Sub

    <Fact>
    Public Sub TheSiloHotKeyShowsTheFourSilos()
        ' Four silos of 15 bytes (296); the control menu's Silo (24) reads them.
        m_farm.Write(296, New Byte(59) {})
        Assert.Equal(4, m_farm.Read(24).Tables("Data").Rows.Count)
    End Sub

    <Fact>
    Public Sub TheHardwareChecklistCountsTheScannedRelayCardsChannels()
        ' The scan's system configuration (14) holds a relay card of 32 channels in slot 2.
        Dim data As DataSet = m_farm.Read(14)
        Assert.Equal(New String() {"Name", "Box", "Slot", "Status", "Channels"}, data.Tables("Data").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        ' Each kind with cards has a header over its rows that counts their channels.
        Dim headers = data.Tables("SecondaryMDT").AsEnumerable().Where(Function(h) h(0).ToString <> "-1").Select(Function(h) h(2) & " " & h(3)).ToArray()
        Assert.Contains("LangKey_Relays Channels=32", headers)
    End Sub

    <Fact>
    Public Sub WithNoEmergencyCardScannedTheEmergencyStatusShowsTheSecondSlot()
        ' Batteries good and low, cycle on 30 and off 90, set point 22.5, temperatures 18.5 and 20.
        m_farm.Write(78, {CByte(2), CByte(1)}.Concat(BitConverter.GetBytes(30S)).Concat(BitConverter.GetBytes(90S)) _
            .Concat({22.5F, 18.5F, 20.0F}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray())
        Assert.Equal(New String() {Utilities.LANG_KEY_NA, "20", "22.5", Utilities.LANG_KEY_NA, "LangKey_Low", "30", "90"}, Farm.Values(m_farm.Read(78), 1))
    End Sub

    <Fact>
    Public Sub ThePlugInterfaceTextIsSavedPaddedAndReadBack()
        ' Eight plug rows of 18 bytes: 17 characters and a closing zero; the first two are shown.
        Dim plugs(143) As Byte
        Text.Encoding.ASCII.GetBytes("PLUG A").CopyTo(plugs, 0)
        Text.Encoding.ASCII.GetBytes("PLUG B").CopyTo(plugs, 18)
        plugs(36) = 7
        m_farm.Write(70, plugs)
        Dim data As DataSet = m_farm.Read(70)
        Assert.Equal(New String() {"PLUG A", "PLUG B"}, Farm.Values(data, 1).Take(2).ToArray())
        data.Tables("Data").Rows(1)(1) = "FAN PLUG"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(70, data))
        Dim sent As Byte() = m_farm.Table(70)
        Assert.Equal("FAN PLUG         " & ChrW(0), Text.Encoding.ASCII.GetString(sent, 18, 18))
        ' The rows that are not shown keep what was read.
        Assert.Equal(7, sent(36))
        Assert.Equal("FAN PLUG", Farm.Values(m_farm.Read(70), 1)(1))
    End Sub
End Class
