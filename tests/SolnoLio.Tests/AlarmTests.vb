Public Class AlarmTests

    ''' <summary>
    ''' Alarm info: the count in the high byte, one status bit per alarm (0 = active); each alarm
    ''' word: the code in the low byte, its attribute in the high one.
    ''' </summary>
    <Fact>
    Public Sub AlarmsAreCountedAndTheirStatusTakenFromTheInfoBits()
        Dim objAlarms As New cNetAlarm
        objAlarms.Alarm_Info = &H201S
        objAlarms.Alarm.AddRange({&H105S, 7S})

        objAlarms.SetAlarmID()

        Assert.Equal(2, objAlarms.AlarmCount)
        Assert.Equal(5, objAlarms.AlarmCode(0))
        Assert.Equal(1, objAlarms.AlarmAttribute(0))
        Assert.Equal(Alarm_Status.Alarm_No, objAlarms.AlarmStatus(1))
        Assert.Equal(Alarm_Status.Alarm_Yes, objAlarms.AlarmStatus(2))
        Assert.Equal(Alarm_Status.Alarm_Empty, objAlarms.AlarmStatus(3))
        Assert.Equal(Alarm_Status.Alarm_No, objAlarms.Global_Alarm_Status)
        Assert.Equal(2, objAlarms.AlarmsIDs.Count)
        Assert.True(objAlarms.AlarmExist(objAlarms.AlarmsIDs(1)))
        Assert.StartsWith("7#", objAlarms.AlarmsIDs(1))
        Assert.Equal("Alarm_List_5||1", objAlarms.AlarmString(1))
    End Sub

    <Fact>
    Public Sub NoAlarmsMeansAnEmptyGlobalStatus()
        Dim objAlarms As New cNetAlarm

        objAlarms.SetAlarmID()

        Assert.Equal(Alarm_Status.Alarm_Empty, objAlarms.Global_Alarm_Status)
        Assert.Empty(objAlarms.AlarmsIDs)
    End Sub

    <Fact>
    Public Sub TheAlarmTableIsReadFromTheControllerIntoItsAlarms()
        Dim objController As New ControllerMemory
        objController.Tables(2) = New Byte() {1, 2, 5, 1, 7, 0, 0, 0, 0, 0, 0, 0}
        Dim objPrefs As New TablesPreferencesInitiator(objController)
        objPrefs.EventManager = New clsEventsManager
        Dim objTable As New NetAlarm
        objTable.InitializeTable(objPrefs)

        Assert.True(objTable.ReadAlarm(5))
        objTable.CopyData(DataDirection.ReadFromDevice)

        Assert.Equal(2, objTable.NetAlarm.AlarmCount)
        Assert.Equal(5, objTable.NetAlarm.AlarmCode(0))
        Assert.Equal(7, objTable.NetAlarm.AlarmCode(1))
        Assert.Equal(objTable.AlarmCount, objTable.NetAlarm.AlarmCount)
        ' A controller that does not answer gives no read.
        objController.Tables.Remove(2)
        Assert.False(objTable.ReadAlarm(5))
    End Sub

End Class
