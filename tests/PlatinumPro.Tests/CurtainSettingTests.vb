Public Class CurtainSettingTests

    <Fact>
    Public Sub TheCurtainSettingIsReadAndSentBackFieldByField()
        ' Steps delay 300 (a Short), minimum position 15, step size 5 %.
        Dim objController As New ControllerMemory
        objController.Tables(162) = New Byte() {44, 1, 15, 5}
        Dim objTable As New Sys_STD_Curtain
        objTable.InitializeTable(Preferences(objController, "STD_Curtain", 162, 4))

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(300S, objTable.StepsDelay)
        Assert.Equal(15, objTable.MinPosition)
        Assert.Equal(5, objTable.StepSizePercent)

        ' The second pass over the same buffer starts again after the command byte.
        objTable.StepSizePercent = 7
        objTable.CopyData(DataDirection.FromPCToDevice)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(New Byte() {44, 1, 15, 7}, objController.Tables(162))
    End Sub

    <Fact>
    Public Sub TheVersion2CurtainSetupIsReadAndSentBackUnchanged()
        ' One version 2 record (its size as InitializeTable gives it): the zone inlet block, then
        ' the attic and curtain fields, the relay lock among them.
        Dim objController As New ControllerMemory
        Dim objTable As New Sys_VentAndCurtainLevels
        Dim objDevices = InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}})
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, &H6E, 0, 2, New cProgramConfigData(Memory_Version.VER17), objDevices))
        Dim data As Byte() = Enumerable.Range(1, objTable.TableSize).Select(Function(i) CByte(i)).ToArray()
        objController.Tables(&H6E) = data
        objTable.TableSize = data.Length

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(data, objController.Tables(&H6E))
    End Sub

    <Fact>
    Public Sub TheVersion7CurtainSetupShowsItsStandardRows()
        ' A Platinum Pro (two vents: one day and level pair) in standard vent mode: the zone inlet
        ' block (14 bytes), attic temperatures 18 and 30, tunnel fan 1 as the attic stop fan, day 5,
        ' no curtain stop fan, attic times 08:00 to 20:00, then the bytes up to the temperature choice.
        Dim intFan As Integer = New DeviceID With {.GroupID = 5, .DeviceNumber = 0, .IOType = DeviceIOType.Relay}.v
        Dim data As Byte() = New Byte(13) {}.Concat(BitConverter.GetBytes(18.0F)).Concat(BitConverter.GetBytes(30.0F)).Concat(BitConverter.GetBytes(intFan)) _
            .Concat({5S, 0S, 480S, 1200S}.SelectMany(Function(v) BitConverter.GetBytes(v))).Concat(New Byte(5) {}).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(110) = data
        Dim objTable As New Sys_VentAndCurtainLevelsTableVer7
        Dim objDevices = InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}})
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 110, data.Length, 1, New cProgramConfigData(24), objDevices))
        objTable.TableSize = data.Length
        objTable.VentMode = VentMode.STANDARD
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal({"18", "30", "08:00", "20:00", "TunnelFan"}, Enumerable.Range(4, 5).Select(Function(r) dg(r, 1).ToString).ToArray())
    End Sub

End Class
