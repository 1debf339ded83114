Imports System.IO
Imports Smart_Tables

Public Class SmartTests

    ''' <summary>
    ''' The main screen block (command 11): alarms, ten relays, readings, then three single bytes.
    ''' </summary>
    Private Shared Function MainScreenBlock() As Byte()
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(&H100S)                                  ' alarm info: one alarm
            w.Write(5S) : w.Write(0S) : w.Write(0S) : w.Write(0S) : w.Write(0S)
            For i As Integer = 0 To 9                        ' device id (group in its low byte), IO state, value:
                w.Write(If(i = 0, CInt(DevicesGroups.FLOOR_HEAT), If(i = 9, CInt(DevicesGroups.LIGHT), 0))) ' relay 0 floor heat, relay 9 light, on
                w.Write(If(i = 0 OrElse i = 9, 1S, 0S)) : w.Write(0S)
            Next
            w.Write(120UI) : w.Write(80UI)                   ' water, feed
            w.Write(0) : w.Write(0)                          ' wind direction, speed
            w.Write(0S)                                      ' time
            w.Write(0S) : w.Write(0S) : w.Write(0S) : w.Write(0S) ' cycle
            w.Write(21S)                                     ' growth day
            w.Write(655S)                                    ' humidity, tenths
            w.Write(2350S)                                   ' average temperature, hundredths
            w.Write(2300S) : w.Write(10000S) : w.Write(2400S) ' sensors 1 to 3 (2: none)
            w.Write(1500S) : w.Write(2400S) : w.Write(600S)  ' outside, target, target humidity
            w.Write(New Byte(13) {})                         ' 4 analog outputs, 2 curtains, triac
            w.Write(CByte(2)) : w.Write(CByte(0)) : w.Write(CByte(1))
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub MainScreenIsReadAsTheEngineReadsIt()
        Dim objController As New ControllerMemory
        objController.Tables(11) = MainScreenBlock()
        Dim objMainScreen As New MainScreen
        objMainScreen.InitializeTable(objController.Preferences())

        Assert.Equal(0, objMainScreen.ReadMainScreen(5, True))
        objMainScreen.CopyData(DataDirection.Read)

        Assert.Equal(21S, objMainScreen.Growth_Day)
        Assert.Equal(CStr(65.5), objMainScreen.Humidity)
        Assert.Equal(CStr(23.5), objMainScreen.AverageTemperature)
        Assert.Equal(CStr(24), objMainScreen.TargetTemperature)
        Assert.Equal("N/A", objMainScreen.TemperatureSensor(modConst.TemeratureSensors.TemeratureSensor2))
        Assert.Equal(1, objMainScreen.Net_Alarm.Alarm.Count)
        ' a floor-heat relay is floor heat, not room heat
        Assert.Equal("SM_OFF_ON1", objMainScreen.Floor_Heat(0))
        Assert.Equal("----", objMainScreen.Room_Heat(0))
        Assert.Equal("SM_OFF_ON1", objMainScreen.Light(8))
        Assert.Equal("----", objMainScreen.Cooling(0))
    End Sub

    <Fact>
    Public Sub ControlSystemClockIsEditedInTheGridAndSent()
        Dim objController As New ControllerMemory
        Dim raw(69) As Byte
        raw(48) = 13 : raw(49) = 45 : raw(50) = 7   ' clock after 10 relays and 4 curtain values
        objController.Tables(27) = raw
        Dim objTable As New ControlSystem
        objTable.InitializeTable(objController.Preferences())
        objTable.SmartType = SmartType.Controller_Smart_8C
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("13:45:07", dg(19, 1).ToString)

        dg(19, 1) = "08:30:00"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.WriteToDevice)
        Assert.True(objTable.TransmitData(5))

        Assert.Equal(New Byte() {8, 30, 0}, objController.Tables(27).Skip(48).Take(3).ToArray())
    End Sub

    ''' <summary>
    ''' Target humidity (command 19) is three fields in wire order Duration (2 bytes), Target, Delay:
    ''' each is read from its own place, not all from the first byte.
    ''' </summary>
    <Fact>
    Public Sub TargetHumidityFieldsAreReadFromTheirOwnBytes()
        Dim objController As New ControllerMemory
        objController.Tables(19) = New Byte() {30, 0, 70, 5}
        Dim objTable As New ControlTargetHumidity
        objTable.InitializeTable(objController.Preferences())
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("70", CStr(dg(0, 1)))
        Assert.Equal("5", CStr(dg(1, 1)))
        Assert.Equal("30", CStr(dg(2, 1)))
    End Sub

    ''' <summary>
    ''' The one-time read (command 12) as the engine makes it: ten relays (group, device number, IO
    ''' type), twelve group totals, four analog outputs, then nine single bytes. A fan relay's device
    ''' number picks the on/off fan that the settings table looks for.
    ''' </summary>
    <Fact>
    Public Sub ReceiveOnceReadFillsTheControllerSetup()
        Dim objController As New ControllerMemory
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(CByte(SmartExtendedRelay.FANRelay)) : w.Write(2S) : w.Write(CByte(1))
            w.Write(CByte(SmartExtendedRelay.HEATRelay)) : w.Write(1S) : w.Write(CByte(1))
            w.Write(New Byte(8 * 4 - 1) {})                  ' eight unused relay slots
            w.Write(3) : w.Write(New Byte(11 * 4 - 1) {})    ' group totals
            w.Write(CShort(Analog_Outputs.VAR_FAN)) : w.Write(CShort(Analog_Outputs.INLET)) : w.Write(0S) : w.Write(0S)
            w.Write(New Byte() {CByte(SmartType.Controller_Smart_8C), CByte(Smart_Curve.Curve_3), 0, 1, 0, 0, 0, CByte(TempUnits.F), 0})
            objController.Tables(12) = ms.ToArray()
        End Using
        Dim objTable As New ReceiveOnce
        objTable.InitializeTable(objController.Preferences())
        Assert.True(objTable.ReadData(5))

        objTable.CopyData(DataDirection.Read)

        Assert.Equal(SmartType.Controller_Smart_8C, objTable.SmartType)
        Assert.Equal(Smart_Curve.Curve_3, objTable.SmartCurve)
        Assert.Equal(TempUnits.F, objTable.TempUnitSetup)
        Assert.Equal(TemperatureSensor3Function.AsOutTemperatureSensor, objTable.TemperatureSensor3Function)
        Assert.Equal(3, objTable.TotalDevicesInGroup(0))
        Assert.Equal({Analog_Outputs.VAR_FAN, Analog_Outputs.INLET, Analog_Outputs.NONE, Analog_Outputs.NONE}, objTable.AnalogOutputsFunctions.ToArray())
        Assert.Equal({SmartExtendedRelay.HEAT_2, SmartExtendedRelay.RELAY_FAN3}, objTable.Devices.Keys.ToArray())
        Assert.Equal(2S, objTable.Devices(SmartExtendedRelay.RELAY_FAN3))
    End Sub
End Class
