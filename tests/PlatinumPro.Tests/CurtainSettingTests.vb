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

End Class
