Public Class StatusAndAlarmTests
    Private ReadOnly m_objController As New ControllerMemory

    <Fact>
    Public Sub TheStatusBarShowsDayTimeAndRaisesAChangeOnlyOnce()
        ' Growth day 42, 14:35 as a DOS time, alarm flag 1, house mode 2, signature 7, unlocked,
        ' user 3.
        Dim intTime As Short = (14 << 11) Or (35 << 5)
        m_objController.Tables(264) = BitConverter.GetBytes(42).Concat(BitConverter.GetBytes(intTime)).Concat(New Byte() {1, 2, 7, 0, 3}).ToArray()
        Dim objTable As New StatusBar
        objTable.InitializeTable(Preferences(m_objController, "StatusBar", 264, 0))
        objTable.TableSize = m_objController.Tables(264).Length

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal(42, objTable.GrowthDay)
        Assert.Equal(intTime, objTable.CurrentTime)
        Assert.True(objTable.IsSiren)
        Assert.Equal(3, objTable.CurrentUser)
        Assert.False(objTable.ControllerLocked)
        Assert.True(objTable.AlarmFlagHasChange)
        Assert.False(objTable.AlarmFlagHasChange)
        Assert.True(objTable.SignaturesHasChanged)
        Assert.False(objTable.SignaturesHasChanged)
    End Sub

    <Fact>
    Public Sub AnAlarmResetIsSentOnceAndTheGridThenShowsZero()
        Dim objTable As New AlarmReset
        objTable.TableSize = 0
        objTable.InitializeTable(Preferences(m_objController, "AlarmReset", 3, 1, "AlarmReset"))
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        dg(0, 1) = "1"

        objTable.UpdateStruct(dg)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.FromPCToDevice)
        Assert.True(objTable.TransmitData(5))

        Assert.Equal(New Byte() {1}, m_objController.Tables(3))
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("0", dg(0, 1).ToString)
    End Sub
End Class

Public Class ActiveAlarmTests

    <Fact>
    Public Sub TheActiveAlarmsAreListedOneARowAndEmptySlotsAreSkipped()
        Dim objController As New ControllerMemory
        Dim intTime As UShort = (14 << 11) Or (5 << 5)
        ' Three 8-byte slots: alarm 12 on day 5 at 14:05, an empty slot, alarm 0x0305 on day 6.
        Dim lstBytes As New List(Of Byte)
        For Each slot As Short() In {New Short() {12, 1, 5, CShort(intTime)}, New Short() {0, 0, 0, 0}, New Short() {&H305, 0, 6, 0}}
            lstBytes.AddRange(slot.SelectMany(Function(v) BitConverter.GetBytes(v)))
        Next
        objController.Tables(7) = lstBytes.ToArray()
        Dim objTable As New ActiveAlarm
        objTable.InitializeTable(Preferences(objController, "ActiveAlarm", 7, 0))
        objTable.TableSize = lstBytes.Count
        Assert.Equal(3, objTable.MaxActiveAlarms)

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)

        Assert.Equal(2, dg.TheDataTable.Rows.Count)
        Assert.Equal(New String() {"1", "Alarm_List_12", "5", "14:05:00", "12"}, {0, 1, 2, 3, 5}.Select(Function(c) dg(0, c).ToString).ToArray())
        Assert.Equal(New String() {"2", "Alarm_List_5||3", "6"}, {0, 1, 2}.Select(Function(c) dg(1, c).ToString).ToArray())
    End Sub
End Class
