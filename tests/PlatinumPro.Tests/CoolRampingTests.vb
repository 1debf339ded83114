''' <summary>
''' The cool pads' cycling hot key (329) read and shown as the engine drives a table, on ControllerMemory.
''' </summary>
Public Class CoolRampingTests

    <Fact>
    Public Sub EachConnectedPadShowsItsOwnSlot()
        ' Three cool pad slots (group 9), pad 2 alone connected. A slot: active and cycle phase (bytes),
        ' on and off times (Shorts), time left (an Integer).
        Dim slot = Function(bytMode As Byte, shtOn As Short, shtOff As Short, intLeft As Integer) New Byte() {1, bytMode}.Concat(BitConverter.GetBytes(shtOn)) _
            .Concat(BitConverter.GetBytes(shtOff)).Concat(BitConverter.GetBytes(intLeft)).ToArray()
        Dim data As Byte() = slot(2, 10, 20, 5).Concat(slot(1, 30, 40, 7)).Concat(New Byte(9) {}).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(329) = data
        Dim objTable As New HK_CoolRamping
        objTable.InitializeTable(InstallationTests.Installed(objTable, objController, 329, data.Length, 1, New cProgramConfigData(11),
            InstallationTests.Devices(New Dictionary(Of Short, Short) From {{9, 3}}, New DeviceID With {.GroupID = 9, .DeviceNumber = 1, .IOType = DeviceIOType.Relay})))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal("2 30 40 7 CycleStatus1", String.Join(" ", Enumerable.Range(0, 5).Select(Function(c) dg(0, c))))
    End Sub
End Class
