''' <summary>
''' The installation tables built on the controller's device groups and cards (relay layout,
''' temperature definition, curtain setup, fans air capacity) through the engine by their menus, on
''' the controller stand-in of Farm.vb.
''' </summary>
Public Class DeviceTablesTests
    Implements IClassFixture(Of DeviceTablesTests.CardsFarm)

    ''' <summary>
    ''' The farm whose system configuration (14) holds its two cards' records only, with a curtain
    ''' open relay (group 11) on channel 6 and tunnel fan 1 (group 5) on channel 7 besides the
    ''' radiant heater in its IO map (28).
    ''' </summary>
    Public Class CardsFarm
        Inherits Farm
        Public Sub New()
            MyBase.New(New Dictionary(Of Integer, Byte()) From {{14, Farm.Tables()(14).Take(22).ToArray()},
                {28, Farm.Tables()(28).Concat(Device(New DeviceID With {.GroupID = 11, .IOType = DeviceIOType.Relay}, 6, 2, CARD_KIND.RELAY_CARD)) _
                    .Concat(Device(New DeviceID With {.GroupID = 5, .IOType = DeviceIOType.Relay}, 7, 2, CARD_KIND.RELAY_CARD)).ToArray()}})
        End Sub
    End Class

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As CardsFarm)
        m_farm = farm
    End Sub

    Private Function Read(menu As Integer) As DataTable
        Return m_farm.Read(menu).Tables("Data")
    End Function

    Private Sub Save(menu As Integer, data As DataTable)
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(menu, data.DataSet))
    End Sub

    Private Shared Function Rows(data As DataTable, count As Integer) As String()
        Return data.Rows.Cast(Of DataRow).Take(count).Select(Function(r) String.Join(" ", r.ItemArray.Take(data.Columns.Count).Select(Function(v) v.ToString))).ToArray()
    End Function

    Private Shared Function Id(group As Byte, number As Short, type As DeviceIOType) As Integer
        Return New DeviceID With {.GroupID = group, .DeviceNumber = number, .IOType = type}.v
    End Function

    ' The relay menu's group list names each group (PrepareMDT); DevicesGroupsManager keeps the key name as a group's
    ' name only once LoadDevicesGroupsDefinition sets the fallback names it builds.
    <Fact>
    Public Sub TheRelayLayoutShowsTheIOMapsRelaysOnTheirChannelsAndSendsTheEditedLayout()
        m_farm.Write(50, New Byte(32 * 7 - 1) {})
        Dim data As DataTable = Read(50)
        ' One row a channel of the relay card: relay, group, device number (from 1), normally closed.
        Assert.Equal(32, data.Rows.Count)
        Assert.Equal({"4 0 0 0", "5 3 2 0", "6 11 1 0", "7 5 1 0", "8 0 0 0"}, Rows(data, 8).Skip(3).ToArray())

        ' Tunnel fan 2 on relay 8; relay 5 normally closed.
        data.Rows(7)(1) = "5"
        data.Rows(7)(2) = "2"
        data.Rows(4)(3) = "1"
        Save(50, data)
        ' A record a relay: device, channel (from 0), normally closed. The layout shown is the IO map
        ' (28) that the controller rebuilds from it; the stand-in keeps the table only.
        Dim sent As Byte() = m_farm.Table(50)
        Dim records = Enumerable.Range(0, sent.Length \ 7).Select(Function(r) New With {.Device = BitConverter.ToInt32(sent, r * 7), .Channel = BitConverter.ToInt16(sent, r * 7 + 4), .Closed = sent(r * 7 + 6)}).ToList()
        Assert.Equal({Id(3, 1, DeviceIOType.Relay), 1}, records.Where(Function(r) r.Channel = 4).Select(Function(r) {r.Device, CInt(r.Closed)}).Single())
        Assert.Equal({Id(5, 1, DeviceIOType.Relay), 0}, records.Where(Function(r) r.Channel = 7).Select(Function(r) {r.Device, CInt(r.Closed)}).Single())
    End Sub

    <Fact>
    Public Sub TheTemperatureDefinitionShowsEachDevicesSensorsAndSavesTheTickedOnes()
        ' A record a device: its ID, then a byte a sensor of the Temperature group (2): the radiant
        ' heater uses sensor 1, zone 1 none.
        Dim radiant As Integer = Id(3, 1, DeviceIOType.Relay)
        Dim bytes = Function(zone As Byte()) BitConverter.GetBytes(radiant).Concat({CByte(1), CByte(0)}).Concat(BitConverter.GetBytes(1)).Concat(zone).ToArray()
        m_farm.Write(53, bytes({0, 0}))
        Dim data As DataTable = Read(53)
        ' A column a sensor in use or connected (the IO map's temperature sensors 1 and 2).
        Assert.Equal({"TempDefinition_DevID", "TempDefinition_TemperatureDevice_1", "TempDefinition_TemperatureDevice_2"}, data.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal({"LangKey_Radiant||2 1 0", "Zone1 0 0"}, Rows(data, 2))

        data.Rows(1)(2) = "1"
        Save(53, data)
        Assert.Equal(bytes({0, 1}), m_farm.Table(53))
        Assert.Equal("Zone1 0 1", Rows(Read(53), 2)(1))
    End Sub

    <Fact>
    Public Sub TheCurtainSetupShowsTheConnectedCurtainWithItsTimesAndSavesThem()
        ' A record a curtain: the curtain open relay, its potentiometer, open and close times.
        Dim curtain As Integer = Id(11, 0, DeviceIOType.Relay)
        Dim bytes = Function(potentiometer As Integer, open As Short) BitConverter.GetBytes(curtain).Concat(BitConverter.GetBytes(potentiometer)) _
            .Concat(BitConverter.GetBytes(open)).Concat(BitConverter.GetBytes(40S)).ToArray()
        m_farm.Write(54, bytes(Id(62, 0, DeviceIOType.AnalogInput), 30))
        Dim data As DataTable = Read(54)
        ' No potentiometer is connected, so none is shown.
        Assert.Equal({"LangKey_ParametersOnly_2||$HelperDeviceGroup_CurtainOpen||1", "0", "0", "30", "40"}, data.Rows.Cast(Of DataRow).Single().ItemArray.Take(5).Select(Function(v) v.ToString).ToArray())

        data.Rows(0)(3) = "35"
        Save(54, data)
        ' The curtain and the new open time go back; the potentiometer as none.
        Assert.Equal(bytes(16776960, 35), m_farm.Table(54))
        Assert.Equal("35", Read(54).Rows(0)(3).ToString)
    End Sub

    <Fact>
    Public Sub TheFansAirCapacityShowsTheConnectedFanAndSavesItsCapacity()
        ' A record a fan: its device ID and its capacity (a Single, m³/h, shown as it is in the engine's
        ' default metric units).
        Dim fan As Integer = Id(5, 0, DeviceIOType.Relay)
        Dim bytes = Function(capacity As Single) BitConverter.GetBytes(fan).Concat(BitConverter.GetBytes(capacity)).ToArray()
        m_farm.Write(66, bytes(5000))
        Dim data As DataTable = Read(66)
        Assert.Equal("LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||1 5000", Rows(data, 1).Single())

        data.Rows(0)(1) = "6000"
        Save(66, data)
        Assert.Equal(bytes(6000), m_farm.Table(66))
        Assert.Equal("6000", Read(66).Rows(0)(1).ToString)
    End Sub
End Class
