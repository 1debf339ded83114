Imports RSW2_Tables

Public Class RSW2TablesTests

    Private ReadOnly m_objController As New ControllerMemory

    Private Function Prefs(ByVal ParamArray strCommands() As String) As AC2000TablesPreferencesInitiatorObj
        Return Bench.Preferences(m_objController, String.Concat(strCommands), GetType(MainScreen).Assembly)
    End Function

    ''' <summary>
    ''' Version 4 main screen (32 bytes): alarm info and five alarm codes, flock (Int32), daily
    ''' feed 1/2, silo 1/2, growth day, then mode, augers, alarm, feed by quantity, feed cycle.
    ''' </summary>
    <Fact>
    Public Sub TheMainScreenIsReadWithItsAlarmsGrowthDayAndFeedMode()
        Dim buf = Bytes(1S, 12S, 0S, 0S, 0S, 0S, 7I, 0S, 0S, 0S, 0S, 35S, CByte(0), CByte(0), CByte(0), CByte(0), CByte(1), CByte(1))
        m_objController.Tables(44) = buf
        Dim objMain As New MainScreen
        objMain.InitializeTable(Prefs(Command(44, 32, 4)))
        objMain.RSW2Type = RSW2_TYPES.BROILER

        Assert.Equal(0, objMain.ReadMainScreen(5, False))
        objMain.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal("35", objMain.Growth_Day)
        Assert.True(objMain.Feed_Cycle)
        Assert.True(objMain.Feed_By_Qty)
        Assert.Equal(New Short() {12}, objMain.Net_Alarm.Alarm.ToArray())
        ' The eant model shows no growth day.
        objMain.RSW2Type = RSW2_TYPES.eant
        Assert.Equal("", objMain.Growth_Day)
    End Sub

    ''' <summary>
    ''' Ten feed times of from/to (minutes, Int16) and on/off (Byte): shown as times, an on time
    ''' above 99 is refused and the old value kept, and an edit is written back.
    ''' </summary>
    <Fact>
    Public Sub FeedTimesGoToTheGridAreCheckedAndAreWrittenBack()
        Dim lstBytes As New List(Of Byte)
        For i As Integer = 0 To 9
            lstBytes.AddRange(Bytes(CShort(360 + i * 60), CShort(390 + i * 60), CByte(5), CByte(10)))
        Next
        m_objController.Tables(56) = lstBytes.ToArray()
        Dim objTable As New ControlFeedTime
        objTable.InitializeTable(Prefs(Command(56, 60)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg = Grid(objTable)
        Assert.Equal(Utilities.FromNumToTime(420).ToString, dg(1, 1).ToString)
        Assert.Equal("5", dg(1, 3).ToString)

        Dim objRefused = objTable.CheckValidation("100", 1, 3, dg.TheDataTable)
        Assert.Equal(CheckValidErrorCodes.ERROR_OUT_OF_RANGE, CType(objRefused.ErrorCode, CheckValidErrorCodes))
        Assert.Equal("5", objRefused.CheckValidationChanges.Rows(1)(3).ToString)
        Assert.Equal("99", objTable.CheckValidation("99", 1, 3, dg.TheDataTable).CheckValidationChanges.Rows(1)(3).ToString)

        dg(1, 3) = "99"
        dg(1, 2) = Utilities.FromNumToTime(500).ToString
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))

        Dim written = m_objController.Tables(56)
        Assert.Equal(500S, BitConverter.ToInt16(written, 6 + 2))
        Assert.Equal(99, written(6 + 4))
        Assert.Equal(10, written(6 + 5))
    End Sub
    ''' <summary>
    ''' Feed and water history, six UInt16 a record (date, growth day, index, water, feed, water per
    ''' feed in 1/100), read in blocks of two records up to the controller's index.
    ''' </summary>
    <Fact>
    Public Sub TheFeedAndWaterHistoryIsReadFromThePCsRecordToTheControllersIndex()
        Dim lstBytes As New List(Of Byte)
        For n As Integer = 1 To 5
            lstBytes.AddRange(Bytes(0US, CShort(n), CUShort(n), CUShort(100 * n), 0US, CUShort(150 + n)))
        Next
        m_objController.Tables(62) = lstBytes.ToArray()
        m_objController.ProtocolBlockSize = 24
        Dim objHistory As New HistoryFeedWaterNew
        objHistory.InitializeTable(Prefs(Command(62, 0)))

        Dim dtAll = ReadHistory(objHistory, 5, 0)
        Assert.Equal({"1", "2", "3", "4", "5"}, dtAll.AsEnumerable().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal({"100", "200", "300", "400", "500"}, dtAll.AsEnumerable().Select(Function(r) r("Water").ToString).ToArray())
        Assert.Equal("1.55", dtAll.Rows(4)("W/F").ToString)

        ' The PC holds up to record 3: record 3 is read again, then 4 and 5.
        Dim objAgain As New HistoryFeedWaterNew
        objAgain.InitializeTable(Prefs(Command(62, 0)))
        Dim dtRest = ReadHistory(objAgain, 5, 3)
        Assert.Equal({"3", "4", "5"}, dtRest.AsEnumerable().Select(Function(r) r("RecordIndex").ToString).ToArray())
    End Sub

    ''' <summary>
    ''' The off time (column 4) is a Byte on the controller: 300 is refused and the old value kept.
    ''' </summary>
    <Fact>
    Public Sub AFeedOffTimeTheByteCannotHoldIsRefused()
        m_objController.Tables(56) = New Byte(59) {}
        Dim objTable As New ControlFeedTime
        objTable.InitializeTable(Prefs(Command(56, 60)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim objResult = objTable.CheckValidation("300", 0, 4, Grid(objTable).TheDataTable)
        Assert.Equal(CheckValidErrorCodes.ERROR_OUT_OF_RANGE, CType(objResult.ErrorCode, CheckValidErrorCodes))
        Assert.Equal("0", objResult.CheckValidationChanges.Rows(0)(4).ToString)
    End Sub

    ''' <summary>
    ''' Silo filling history, 12 bytes a record (clock UInt32, index, growth day, feed, inventory as
    ''' UInt16), in one block of two records: each record is read from its own bytes.
    ''' </summary>
    <Fact>
    Public Sub TheSiloFillingHistoryReadsEachRecordFromItsOwnBytes()
        m_objController.Tables(26) = Bytes(0UI, 1US, 21US, 100US, 1000US, 0UI, 2US, 22US, 200US, 2000US)
        m_objController.ProtocolBlockSize = 24
        Dim objHistory As New HistorySiloFillingNew
        objHistory.InitializeTable(Prefs(Command(26, 0)))
        Dim dt As DataTable = Nothing
        objHistory.SaveHistoryTableDatabaseFunction = Sub(d) dt = d
        objHistory.PrepareForRead(2, 0)
        objHistory.StartReadProcess()
        Assert.True(objHistory.ReadData(5))
        objHistory.ProcessReceivedBlockOfData()
        ' The PC index has reached the controller's, so the next read ends the process.
        objHistory.ReadData(5)
        Assert.True(objHistory.DoneReadProcess())
        objHistory.DequeueData()

        Assert.Equal({"1", "2"}, dt.AsEnumerable().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal({"100", "200"}, dt.AsEnumerable().Select(Function(r) r("SiloFilling_Filled").ToString).ToArray())
        Assert.Equal({"1000", "2000"}, dt.AsEnumerable().Select(Function(r) r("SiloFilling_Inventory").ToString).ToArray())
    End Sub
End Class
