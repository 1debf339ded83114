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

End Class
