''' <summary>
''' Set points and climate programs (the Sys_* tables, the levels of ventilation, the system
''' parameters) read, shown, edited and sent back as the engine drives a table, on ControllerMemory.
''' </summary>
Public Class ClimateProgramTests

    ''' <summary>
    ''' Initializes a table on one command of the given bytes and version, reads it and fills the grid.
    ''' </summary>
    Friend Shared Function Open(objTable As cTable, intCommand As Short, data As Byte(), intVersion As Integer, Optional intMemoryVersion As Short = 0) As ControllerMemory
        Dim objController As New ControllerMemory
        objController.Tables(intCommand) = data
        Dim objPrefs = Preferences(objController, objTable.GetType.Name, intCommand, data.Length)
        objPrefs.ControllerCommandsSet = XElement.Parse(String.Format("<Version_1><Command_{0}><ID>{0}</ID><Size>{1}</Size><Version>{2}</Version></Command_{0}></Version_1>", intCommand, data.Length, intVersion))
        If intMemoryVersion > 0 Then objTable.MemoryVersion = intMemoryVersion
        objTable.InitializeTable(objPrefs)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Return objController
    End Function

    Friend Shared Function Grid(objTable As cTable) As datagridTable
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Return dg
    End Function

    Friend Shared Sub Send(objTable As cTable, dg As datagridTable)
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
    End Sub

    Private Shared Function Bytes(ParamArray values() As Object) As Byte()
        Return values.SelectMany(Function(v) As Byte()
                                     Select Case True
                                         Case TypeOf v Is Byte : Return {CByte(v)}
                                         Case TypeOf v Is Short : Return BitConverter.GetBytes(CShort(v))
                                         Case TypeOf v Is Single : Return BitConverter.GetBytes(CSng(v))
                                         Case Else : Return BitConverter.GetBytes(CInt(v))
                                     End Select
                                 End Function).ToArray()
    End Function

    <Fact>
    Public Sub TheHumidityTreatmentIsSentBackWithTheLeadingRecordItCameWith()
        ' A leading record, then 20 rows, each of day, target, duration and on (Shorts).
        Dim data As Byte() = Enumerable.Range(1, 21 * 4).SelectMany(Function(v) BitConverter.GetBytes(CShort(v))).ToArray()
        Dim objTable As New HumidityTreatment
        Dim objController = Open(objTable, 34, data, 1)
        Send(objTable, Grid(objTable))
        Assert.Equal(data, objController.Tables(34))
    End Sub

    <Fact>
    Public Sub AVersion1MinMaxLevelByWeightShowsEachRecordsDayAndLevels()
        ' Version 1: 12 bytes before the records, then 10 records of min and max level (bytes), day
        ' (a Short) and the cold and warm air (Singles); record r has levels r and r + 5 from day 7 * r.
        Dim data As Byte() = New Byte(11) {}.Concat(Enumerable.Range(1, 10).SelectMany(Function(r) Bytes(CByte(r), CByte(r + 5), CShort(7 * r), 0.0F, 0.0F))).ToArray()
        Dim objTable As New MinMaxLevelWeight
        Open(objTable, 154, data, 1)
        Dim dg = Grid(objTable)
        Assert.Equal("14 2 7", String.Join(" ", dg(1, 0), dg(1, 1), dg(1, 4)))
    End Sub

    <Fact>
    Public Sub TheLevelsOfVentilationShowTheFansStatesAndAirCapacityAndSendTheEditedLevels()
        ' Two exhaust fans (group 6) and one tunnel fan (group 5) on relays, of 1000, 1000 and 5000;
        ' the tunnel starts at level 3.
        Dim lstFans = {New DeviceID With {.GroupID = 6, .DeviceNumber = 0, .IOType = DeviceIOType.Relay},
                       New DeviceID With {.GroupID = 6, .DeviceNumber = 1, .IOType = DeviceIOType.Relay},
                       New DeviceID With {.GroupID = 5, .DeviceNumber = 0, .IOType = DeviceIOType.Relay}}
        Dim objDevices = InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}}, lstFans)
        Dim objProgram As New cProgramConfigData(11) With {.FirstTunnelLevel = 3}
        objProgram.FansCapacity = lstFans.Zip({1000.0F, 1000.0F, 5000.0F}, Function(f, c) New ControllerFanAirCapacityData With {.DeviceID = f.v, .AirCapacity = c}).ToList()

        ' Version 2: cycle time, house dimension and tunnel temperature, then 30 levels of difference,
        ' on and off seconds and, for each fan, its ID, state and percentage.
        Dim states As Byte(,) = {{1, 0, 0}, {1, 1, 0}, {0, 0, 1}}
        Dim level = Function(i As Integer, diff As Single, onSec As Short, offSec As Short) Bytes(diff, onSec, offSec).Concat(
            Enumerable.Range(0, 3).SelectMany(Function(k) Bytes(lstFans(k).v, If(i < 3, states(i, k), CByte(0)), CByte(0)))).ToArray()
        Dim data As Byte() = Bytes(0, 0.0F, 28.5F).Concat(level(0, 1.0F, 60S, 240S)).Concat(level(1, 2.0F, 0S, 0S)).Concat(
            Enumerable.Range(2, 28).SelectMany(Function(i) level(i, 0.0F, 0S, 0S))).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(153) = data
        Dim objTable As New LevelsOfVentilation
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 153, data.Length, 2, objProgram, objDevices))
        Assert.Equal(data.Length, objTable.TableSize)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = Grid(objTable)
        ' Level, on, off, air capacity, difference, tunnel flag, then the two exhaust fans and the tunnel fan.
        Assert.Equal({"1 60 240 1000 1 0 1 0 0", "2 0 0 2000 2 0 1 1 0", "3 0 0 5000 28.5 1 0 0 1"},
                     Enumerable.Range(0, 3).Select(Function(r) String.Join(" ", Enumerable.Range(0, 9).Select(Function(c) dg(r, c)))).ToArray())

        ' The columns take the metadata names as the engine sets them.
        dg.ColumnName(1) = "LevelCompleteInfo_LevelOnSeconds"
        dg.ColumnName(2) = "LevelCompleteInfo_LevelOffSeconds"
        dg.ColumnName(4) = "LevelCompleteInfo_LevelDiffTemperature"
        dg(0, 1) = "90"
        dg(1, 7) = "0"
        Send(objTable, dg)
        Dim sent As Byte() = objController.Tables(153)
        Assert.Equal(90S, BitConverter.ToInt16(sent, 12 + 4))
        ' Level 2's second exhaust fan: after the level's 8 bytes and the first fan's 6.
        Assert.Equal(0, sent(12 + 26 + 8 + 6 + 4))
        Assert.Equal(data.Skip(12 + 26 * 3).ToArray(), sent.Skip(12 + 26 * 3).ToArray())
    End Sub

    <Fact>
    Public Sub WithOnlyTunnelFansTheCO2TreatmentByTunnelFanIsChosenAndSent()
        ' Two tunnel fans (group 5) on relays and no exhaust fan, so the treatment list offers the
        ' tunnel fan as 2. Version 2: below heat, treatment (0, none), then the fan's ID.
        Dim lstFans = {New DeviceID With {.GroupID = 5, .DeviceNumber = 0, .IOType = DeviceIOType.Relay},
                       New DeviceID With {.GroupID = 5, .DeviceNumber = 1, .IOType = DeviceIOType.Relay}}
        Dim objDevices = InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}}, lstFans)
        Dim data As Byte() = {CByte(4), CByte(0)}.Concat(BitConverter.GetBytes(0)).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(134) = data
        Dim objTable As New Sys_CO2
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 134, data.Length, 2, New cProgramConfigData(11), objDevices))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = Grid(objTable)
        dg(1, 0) = "SysPar_CO2_Treatment"
        dg(1, 1) = objTable.CheckValidation("2", 1, 1, dg.TheDataTable).CheckValidationChanges.Rows(1)(1)
        Send(objTable, dg)
        ' Stored as 3 (tunnel fan) with the first tunnel fan.
        Assert.Equal(New Byte() {4, 3}.Concat(BitConverter.GetBytes(lstFans(0).v)).ToArray(), objController.Tables(134))
    End Sub

    <Fact>
    Public Sub TheVersion1StaticPressureSavesTheMotorAndTheSecondFanItShowsAsText()
        ' Version 1, not in V mode: twelve bytes from the side vent to the attic opening, the second
        ' pressure fan (22, an exhaust fan), a spare byte, the emergency delay (a Short) and two
        ' temperatures. Rows 8 to 10 show the motor and the second fan as text, the produce time between.
        Dim data As Byte() = New Byte() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 22, 0, 30, 0}.Concat(New Byte(7) {}).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(105) = data
        Dim objTable As New Sys_StaticPressure
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 105, data.Length, 1, New cProgramConfigData(11), InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}})))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = Grid(objTable)
        Assert.Equal("LangKey_SlowFast1", dg(8, 1))
        dg(9, 1) = "12"
        Send(objTable, dg)
        data(10) = 12
        Assert.Equal(data, objController.Tables(105))
    End Sub

    <Fact>
    Public Sub TheStirFanSensorProgramsAreSavedEachUnderItsOwnLetter()
        ' Five 30-byte records: heater, minimum ventilation, then sensor programs C, D and E. A record
        ' holds 10 bytes, then the cycle on and off times (Shorts) and the rest.
        Dim data(149) As Byte
        data(2 * 30 + 10) = 40 : data(3 * 30 + 10) = 50 : data(4 * 30 + 10) = 60
        Dim objTable As New Sys_StirFanProgram
        Dim objController = Open(objTable, 164, data, 1)
        Dim dg = Grid(objTable)
        dg.ColumnName(0) = "key"
        dg(GetRowNumFromGridByName(dg, "Sys_StirFanProgram_D_CycleOnTime"), 1) = "55"
        Send(objTable, dg)
        data(3 * 30 + 10) = 55
        Assert.Equal(data, objController.Tables(164))
    End Sub
End Class
