Imports Irrigation

Public Class AlarmTests

    ''' <summary>
    ''' Ten alarms of stop_irri, stop_fert, alarm (bytes) and delay (seconds, UInteger).
    ''' </summary>
    Private Shared Function AlarmSettingBlock() As Byte()
        Dim lst As New List(Of Byte)
        For i As Integer = 0 To 9
            lst.AddRange({CByte(1), CByte(0), CByte(1)})
            lst.AddRange(BitConverter.GetBytes(CUInt(90)))
        Next
        Return lst.ToArray()
    End Function

    <Fact>
    Public Sub AlarmSettingRejectsANegativeEditAndKeepsTheCell()
        Dim objController As New ControllerMemory
        objController.Tables(32) = AlarmSettingBlock()
        Dim objTable As New AlarmAlarmSetting
        objTable.InitializeTable(objController.Preferences())
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("01:30", dg(0, 3).ToString)

        Dim objResult As CheckValidationResult = objTable.CheckValidation("5-", 0, 1, dg.TheDataTable)
        Assert.Equal(CheckValidErrorCodes.CheckNegetivValue, objResult.ErrorCode)
        Assert.Equal("1", objResult.CheckValidationChanges.Rows(0)(1).ToString)

        objResult = objTable.CheckValidation("0", 0, 1, dg.TheDataTable)
        Assert.Equal(CheckValidErrorCodes.NO_ERROR, objResult.ErrorCode)
        Assert.Equal("0", objResult.CheckValidationChanges.Rows(0)(1).ToString)
    End Sub

    <Fact>
    Public Sub NonNumericEditsKeepTheCellAndTimeEditsAreTaken()
        Dim objController As New ControllerMemory
        objController.Tables(32) = AlarmSettingBlock()
        objController.Tables(31) = New Byte(28) {}
        Dim objSetting As New AlarmAlarmSetting
        Dim dgSetting = ProgramTests.ReadIntoGrid(objSetting, objController)
        Dim objDefinition As New AlarmAlarmDefinition
        Dim dgDefinition = ProgramTests.ReadIntoGrid(objDefinition, objController)

        ' A bad entry in a number cell puts the cell back; the short-output row compared it as a number.
        Assert.Equal("1", objSetting.CheckValidation("abc", 0, 1, dgSetting.TheDataTable).CheckValidationChanges.Rows(0)(1).ToString)
        Assert.Equal("0", objDefinition.CheckValidation("abc", 12, 1, dgDefinition.TheDataTable).CheckValidationChanges.Rows(12)(1).ToString)
        ' Delays and the leak time are entered as time text.
        Assert.Equal("02:00", objSetting.CheckValidation("02:00", 0, 3, dgSetting.TheDataTable).CheckValidationChanges.Rows(0)(3).ToString)
        Assert.Equal("00:20", objDefinition.CheckValidation("00:20", 2, 1, dgDefinition.TheDataTable).CheckValidationChanges.Rows(2)(1).ToString)
    End Sub

    <Fact>
    Public Sub ActiveAlarmsAreReadFromTheirSlots()
        Dim objController As New ControllerMemory
        Dim lst As New List(Of Byte)
        For Each slot As Short() In {New Short() {5, 1, 12, 0}, New Short() {0, 0, 0, 0}, New Short() {9, 0, 3, 0}}
            For Each value As Short In slot
                lst.AddRange(BitConverter.GetBytes(value))
            Next
        Next
        objController.Tables(7) = lst.ToArray()
        Dim objAlarms As New ActiveAlarm
        objAlarms.InitializeTable(objController.Preferences())
        Assert.True(objAlarms.GetCommandSize(objAlarms))
        Assert.True(objAlarms.ReadData(5))

        objAlarms.CopyData(DataDirection.ReadFromDevice)

        Assert.Equal(3, objAlarms.MaxActiveAlarms)
        Assert.Equal(2, objAlarms.ListStructActiveAlarm.Count)
        Assert.Equal(12S, objAlarms.Alarm(0).Day)
        ' State 1 is the controller's active state.
        Assert.True(objAlarms.Alarm(0).IsAlarmActive)
        Assert.False(objAlarms.Alarm(1).IsAlarmActive)
        Assert.True(objAlarms.IsSirenOnExist)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objAlarms.AddRowsAndColumnsToDatatable(dg)
        objAlarms.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("Alarm_List_9", dg(1, 1).ToString)
    End Sub

End Class
