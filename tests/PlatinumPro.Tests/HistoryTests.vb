Public Class HistoryTests

    <Fact>
    Public Sub ATemperatureHistoryIsReadOverTwoBlocks()
        ' Three 10-byte records (growth day, index, average, minimum, maximum), two to a 20-byte
        ' block; record n has growth day n, index n, average 100 * n.
        Dim objController As New ControllerMemory With {.ProtocolBlockSize = 20}
        Dim lstBytes As New List(Of Byte)
        For n As Short = 1 To 3
            For Each v As Short In {n, n, CShort(100 * n), CShort(90 * n), CShort(110 * n)}
                lstBytes.AddRange(BitConverter.GetBytes(v))
            Next
        Next
        objController.Tables(83) = lstBytes.ToArray()
        Dim objHistory As New HistoryTemperature()
        Dim dtSaved As DataTable = Nothing
        objHistory.InitializeTable(Preferences(objController, "Temperature", 83, 30))
        objHistory.SaveHistoryTableDatabaseFunction = Sub(dt) dtSaved = dt
        objHistory.PrepareForRead(3, 1)
        objHistory.StartReadProcess()

        Dim intBlocks As Integer = 0
        While Not objHistory.DoneReadProcess()
            Assert.True(objHistory.ReadData(5))
            objHistory.ProcessReceivedBlockOfData()
            intBlocks += 1
        End While
        objHistory.DequeueData()

        Assert.Equal(3, intBlocks)
        Assert.NotNull(dtSaved)
        Assert.Equal(New String() {"1", "2", "3"}, dtSaved.AsEnumerable().Select(Function(r) r("GrowthDay").ToString).ToArray())
        Assert.Equal(New String() {"1", "2", "3"}, dtSaved.AsEnumerable().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal(New String() {"read 83 20@0", "read 83 10@20"}, objController.Requests.ToArray())
    End Sub

    <Fact>
    Public Sub AT5BroilerScaleHistoryIsReadRecordByRecord()
        ' A T5 record: growth day, index, then seven scale blocks of six UInt16s (uniformity, count,
        ' weight, daily gain, deviation, CV): broiler Scale1, Scale2, Common, breeder Scale1, Scale2,
        ' Male, Female; 88 bytes, one to a block. Record n has growth day 10 + n, Common uniformity 80 + n
        ' and 500 in every other field.
        Dim objController As New ControllerMemory With {.ProtocolBlockSize = 88}
        objController.Tables(336) = Enumerable.Range(1, 2).SelectMany(Function(n) New Short() {CShort(10 + n), CShort(n)}.Concat(
            Enumerable.Range(0, 42).Select(Function(k) If(k = 12, CShort(80 + n), 500S)))).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        Dim objHistory As New HistoryScalesBroBreAsBroNewVer33
        Dim objPrefs = InstallationTests.Installed(objHistory, objController, 336, 176, 1, New cProgramConfigData(11) With {.AsBroBre = BroAsBre.PlatinumBroAsBroNewVer33})
        objPrefs.PlatinumType = ControllerType.PlatinumProT5
        objHistory.InitializeTable(objPrefs)
        Dim dtSaved As DataTable = ReadHistory(objHistory, 2, 0)

        Assert.Equal(New String() {"11 81", "12 82"}, dtSaved.AsEnumerable().Select(Function(r) r("GrowthDay").ToString & " " & r("Common_Uniformity").ToString).ToArray())
    End Sub

    <Fact>
    Public Sub AnAlarmRecordInTheActiveStateIsMarkedActive()
        ' Two 12-byte records (growth day, index, source, state, time): state 1 is active, 0 is not.
        Dim objController As New ControllerMemory
        Dim lstBytes As New List(Of Byte)
        For n As Short = 1 To 2
            For Each v As Short In {n, n, 5S, CShort(2 - n)}
                lstBytes.AddRange(BitConverter.GetBytes(v))
            Next
            lstBytes.AddRange(BitConverter.GetBytes(0UI))
        Next
        objController.Tables(87) = lstBytes.ToArray()
        Dim objHistory As New HistoryAlarms()
        objHistory.InitializeTable(Preferences(objController, "Alarms", 87, 24))
        Dim dtSaved As DataTable = ReadHistory(objHistory, 2, 0)

        Assert.Equal(New String() {"1", "0"}, dtSaved.AsEnumerable().Select(Function(r) r("IsActive").ToString).ToArray())
    End Sub

End Class
