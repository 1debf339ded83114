Public Class DashBoardTests

    <Fact>
    Public Sub TheDashBoardReadsItsStatusBlock()
        ' Table version 1: five Singles, five 4-byte counters, 19 Shorts, 13 status bytes, then
        ' 10 + 10 daily weights and 24 + 24 hourly temperatures, all Singles.
        Dim objController As New ControllerMemory
        Dim lstBytes As New List(Of Byte)
        For Each s As Single In {0, 0, 1234, 0, 0} : lstBytes.AddRange(BitConverter.GetBytes(s)) : Next
        For i As Integer = 1 To 5 : lstBytes.AddRange(BitConverter.GetBytes(0)) : Next
        For i As Integer = 1 To 19
            ' The fifth Short is the growth day.
            lstBytes.AddRange(BitConverter.GetBytes(CShort(If(i = 5, 42, 0))))
        Next
        ' Status, brooding zone, vent mode, stage, cycle, humidity, rain, signature, alarm flag,
        ' locked, current user, switch change flag, reminder flag.
        lstBytes.AddRange(New Byte() {0, 0, 0, 0, 0, 0, 0, 7, 1, 0, 3, 0, 0})
        For i As Integer = 1 To 20 : lstBytes.AddRange(BitConverter.GetBytes(CSng(i * 1000))) : Next
        For i As Integer = 1 To 48 : lstBytes.AddRange(BitConverter.GetBytes(CSng(If(i = 1, 100, 20)))) : Next
        objController.Tables(261) = lstBytes.ToArray()
        Dim objTable As New DashBoard
        objTable.InitializeTable(Preferences(objController, "DashBoard", 261, 0))
        objTable.TableSize = lstBytes.Count

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal("42", objTable.Day)
        Assert.Equal("123", objTable.DailyWater.ToString)
        Assert.True(objTable.AlarmFlag)
        Assert.Equal(3, objTable.CurrentUser)
        ' The daily weights come newest first; an hourly 100 means no reading.
        Assert.Equal(10, objTable.Last10DaysAvgWeight.Count)
        Assert.True(objTable.Last10DaysAvgWeight(0) > objTable.Last10DaysAvgWeight(9))
        Assert.Equal(-9999.0F, objTable.TemeratureDataForLast24Hours.AvgData(0))
    End Sub

End Class
