Imports AC2000_Breeder

Public Class BreederTablesTests

    Private ReadOnly m_objController As New ControllerMemory

    ''' <summary>Preferences on day 3; table classes are looked up in the breeder, then the broiler.</summary>
    Private Function Prefs(ByVal ParamArray strCommands() As String) As AC2000TablesPreferencesInitiatorObj
        Dim objPrefs = Bench.Preferences(m_objController, String.Concat(strCommands), GetType(MortalityManagement).Assembly, GetType(AC2000_Broiler.MainScreen).Assembly)
        objPrefs.GrowthDay = 3S
        Return objPrefs
    End Function

    ''' <summary>Reads a table and its related tables as the engine does, and shows it.</summary>
    Private Shared Function ReadAndShow(ByVal objTable As cTable) As datagridTable
        Assert.True(objTable.ReadRelatedTables())
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Return Grid(objTable)
    End Function

    ''' <summary>
    ''' Female (66) and male (67) mortality, one Int16 a day: the day's counts are shown, an entry
    ''' adds to them, and the new totals go back on the same commands.
    ''' </summary>
    <Fact>
    Public Sub TheDaysMortalityIsShownAndTheNewTotalsAreSent()
        m_objController.Tables(66) = Bytes(4S, 2S, 5S)
        m_objController.Tables(67) = Bytes(1S, 0S, 3S)
        Dim objTable As New MortalityManagement
        objTable.InitializeTable(Prefs(Command(66, 2), Command(67, 2)))

        Dim dg = ReadAndShow(objTable)
        Assert.Equal("5", dg(1, 1).ToString)
        Assert.Equal("3", dg(3, 1).ToString)

        Dim objResult = objTable.CheckValidation("2", 0, 1, dg.TheDataTable)
        Assert.Equal("7", objResult.CheckValidationChanges.Rows(1)(1).ToString)
        dg(1, 1) = "7"
        dg(3, 1) = "4"
        objTable.UpdateStruct(dg)
        Assert.True(objTable.TransmitData(5, 0))

        Assert.Equal(New Byte() {7, 0}, m_objController.Tables(66))
        Assert.Equal(New Byte() {4, 0}, m_objController.Tables(67))
    End Sub

    ''' <summary>
    ''' Eggs (77) and hatches (80) of the day; an entry out of 0..9999 falls back, a good one adds to
    ''' the day's total, and the totals go out on the egg (79) and hatch (80) updates.
    ''' </summary>
    <Fact>
    Public Sub TheDaysEggsAndHatchesAreShownCheckedAndSent()
        m_objController.Tables(77) = Bytes(100S, 120S, 130S)
        m_objController.Tables(80) = Bytes(0S, 0S, 90S)
        m_objController.Tables(67) = Bytes(0S, 0S, 0S)
        m_objController.Tables(79) = Bytes(0S)
        Dim objTable As New ManagementEggs
        objTable.InitializeTable(Prefs(Command(77, 2), Command(79, 2), Command(80, 2), Command(67, 2)))

        Dim dg = ReadAndShow(objTable)
        Assert.Equal("130", dg(1, 1).ToString)
        Assert.Equal("90", dg(3, 1).ToString)

        Assert.Equal("9999", objTable.GetMinMaxValue(0, 1, dg.TheDataTable, Nothing).MaxValue.ToString)
        Assert.Equal("0", objTable.CheckValidation("10000", 0, 1, dg.TheDataTable).CheckValidationChanges.Rows(0)(1).ToString)
        Assert.Equal("145", objTable.CheckValidation("15", 0, 1, dg.TheDataTable).CheckValidationChanges.Rows(1)(1).ToString)

        dg(1, 1) = "145"
        objTable.UpdateStruct(dg)
        Assert.True(objTable.TransmitData(5, 0))
        Assert.Equal(New Byte() {145, 0}, m_objController.Tables(79))
        Assert.Equal(New Byte() {90, 0}, m_objController.Tables(80))
    End Sub

    ''' <summary>
    ''' The mortality history joins each day's male count (67) to the female one (66), with running
    ''' totals of both.
    ''' </summary>
    <Fact>
    Public Sub TheMortalityHistoryJoinsTheMaleDaysToTheFemaleDays()
        m_objController.Tables(66) = Bytes(4S, 2S, 5S)
        m_objController.Tables(67) = Bytes(1S, 0S, 3S)
        Dim objHistory As New NewHistoryMortality
        objHistory.InitializeTable(Prefs(Command(66, 0), Command(67, 0)))
        Assert.True(objHistory.ReadRelatedTables())

        Dim dt = ReadHistory(objHistory, 3, 0)

        Assert.Equal({"1", "2", "3"}, dt.AsEnumerable().Select(Function(r) r("GrowthDay").ToString).ToArray())
        Assert.Equal({"4", "6", "11"}, dt.AsEnumerable().Select(Function(r) r("FemaleAccumulate").ToString).ToArray())
        Assert.Equal({"1", "0", "3"}, dt.AsEnumerable().Select(Function(r) r("Male").ToString).ToArray())
        Assert.Equal("4", dt.Rows(2)("MaleAccumulate").ToString)
    End Sub

    ''' <summary>
    ''' Placement (24: female then male Int32) less the mortality of every day read gives the
    ''' current counts; a new placement goes back on command 24.
    ''' </summary>
    <Fact>
    Public Sub TheBirdCountIsThePlacementLessAllTheMortalityRead()
        m_objController.Tables(66) = Bytes(4S, 2S, 5S)
        m_objController.Tables(67) = Bytes(1S, 0S, 3S)
        m_objController.Tables(24) = Bytes(5000, 400)
        Dim objTable As New PoultryCount
        objTable.InitializeTable(Prefs(Command(66, 2), Command(67, 2), Command(24, 8)))

        Dim dg = ReadAndShow(objTable)
        Assert.Equal({"5000", "4989"}, {dg(0, 1).ToString, dg(0, 2).ToString})
        Assert.Equal({"400", "396"}, {dg(1, 1).ToString, dg(1, 2).ToString})

        dg(0, 1) = "6000"
        objTable.UpdateStruct(dg)
        Assert.True(objTable.TransmitData(5, 0))
        Assert.Equal(Bytes(6000, 400), m_objController.Tables(24))
    End Sub

    ''' <summary>
    ''' Version 2 configuration (18), the broiler's layout with the breeder's rows: a save of the
    ''' table as shown keeps every byte, the empty house flag (last) too.
    ''' </summary>
    <Fact>
    Public Sub AConfigurationSavedUneditedGoesBackAsItWasRead()
        Dim buf(27) As Byte
        buf(0) = 1 : buf(6) = 2 : buf(7) = 30 : buf(27) = 1
        m_objController.Tables(18) = CType(buf.Clone(), Byte())
        Dim objTable As New Configuration
        objTable.InitializeTable(Prefs(Command(18, 28, 2)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        objTable.UpdateStruct(Grid(objTable))
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(buf, m_objController.Tables(18))
    End Sub
End Class
