Public Class ScaleAndFeedTests

    Private Shared Function Factory() As PlatinumProTableFactory
        Return New PlatinumProTableFactory(DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, 11)
    End Function

    ''' <summary>
    ''' Preferences as the engine hands them to a table with related tables: the commands it holds
    ''' (command, size), and the tables created by class name as the engine creates them.
    ''' </summary>
    Private Shared Function RelatedPreferences(objController As ControllerMemory, strTableName As String, intCommand As Short, sizes As Dictionary(Of Short, Integer), ParamArray strFields() As String) As TablesPreferencesInitiator
        Dim objPrefs As TablesPreferencesInitiator = Preferences(objController, strTableName, intCommand, sizes(intCommand), strFields)
        objPrefs.ControllerCommandsSet = New XElement("Version_1", sizes.Select(Function(c) New XElement("Command_" & c.Key, New XElement("ID", c.Key), New XElement("Size", c.Value), New XElement("Version", 1))))
        objPrefs.FuncCreateReferenceToTableObject = Function(name) CType(GetType(cPlatinumProTable).Assembly.CreateInstance("PlatinumPro." & name), cTable)
        objPrefs.GetTableSizeAndVersion = Sub(cmd As Short, ByRef version As Integer, ByRef size As Integer)
                                              version = 1
                                              size = sizes(cmd)
                                          End Sub
        Return objPrefs
    End Function

    <Fact>
    Public Sub TheSelectedFemaleCurveIsShownWithTheCurrentDaysWeightAndSavedBack()
        ' 30 days (0, 7, 14, ...), then six blocks of 30 weights: curve 0 female and male, curve 1
        ' female and male, curve 2 female and male. The general setting (58) selects curve 1; the
        ' growth day (11) is 10 and the time (93) noon.
        Dim objController As New ControllerMemory
        Dim curve As New List(Of Byte)
        curve.AddRange(Enumerable.Range(0, 30).SelectMany(Function(i) BitConverter.GetBytes(CShort(7 * i))))
        For block As Integer = 0 To 5
            Dim intBlock As Integer = block
            curve.AddRange(Enumerable.Range(0, 30).SelectMany(Function(i) BitConverter.GetBytes(CSng(intBlock + 0.1 * i + 0.05))))
        Next
        objController.Tables(44) = curve.ToArray()
        objController.Tables(58) = {CByte(0), CByte(10), CByte(1)}.Concat(New Byte(10) {}).ToArray()
        objController.Tables(11) = BitConverter.GetBytes(10S).Concat(New Byte(1) {}).ToArray()
        objController.Tables(93) = BitConverter.GetBytes(720.0F)
        For Each intCommand As Short In {79, 218, 13, 94}
            objController.Tables(intCommand) = New Byte(7) {}
        Next
        Dim sizes As New Dictionary(Of Short, Integer) From {{44, 780}, {58, 14}, {11, 4}, {93, 4}, {79, 8}, {218, 8}, {13, 8}, {94, 8}}

        Dim objTable As cTable = Factory().CreateTable("scale", "Bird Curve")
        objTable.MemoryVersion = 11
        Dim objPrefs As TablesPreferencesInitiator = RelatedPreferences(objController, "BirdCurve", 44, sizes, "Day", "FemaleWeight")
        ' The scale mode as the controller's installation data names it: a female flock.
        objPrefs.ScaleMode = ScaleMode.FEMALE
        objTable.InitializeTable(objPrefs)
        Assert.True(objTable.ReadData(5))
        Assert.True(objTable.ReadRelatedTables())
        objTable.CopyData(DataDirection.DATA_TO_PC)

        ' Curve 1's female weights; on day 10 at noon the weight is halfway from day 7 to day 14.
        Dim dg As datagridTable = ConvertedGrid(objTable)
        Assert.Equal(New String() {"0 2.050", "7 2.150", "14 2.250"}, Enumerable.Range(0, 3).Select(Function(r) dg(r, 0).ToString & " " & dg(r, 1).ToString).ToArray())
        Assert.Equal("LangKey_CurrentDay 2.20", dg(30, 0).ToString & " " & dg(30, 1).ToString)

        dg(1, 1) = "2.180"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        ' Curve 1's female block starts after the days and two blocks: 60 + 2 * 120 bytes.
        Assert.Equal(2.18F, BitConverter.ToSingle(objController.Tables(44), 300 + 4))
        Assert.Equal(curve.Skip(420).ToArray(), objController.Tables(44).Skip(420).ToArray())
    End Sub

    <Fact>
    Public Sub BeforeMemoryVersion15TheScaleTestReadsTheShortRecordOfEachScaleChannel()
        ' Two scale channels, neither connected: device, A/D and channel, 7 bytes each.
        Dim objController As New ControllerMemory
        objController.Tables(90) = Enumerable.Range(0, 2).SelectMany(Function(c) BitConverter.GetBytes(Utilities.NOT_CONNECTED_IO).Concat(BitConverter.GetBytes(CUShort(0))).Concat({CByte(c)})).ToArray()
        Dim objTable As cTable = Factory().CreateTable("scale", "Scale Test")
        objTable.MemoryVersion = 11
        CType(objTable, ScaleTest).Configurator = CardsConfigurator(CardRecord(0, CARD_KIND.SCALE_CARD, 0, 4, 2, 0))
        objTable.InitializeTable(Preferences(objController, "ScaleTest", 90, 14))
        Assert.True(objTable.ReadData(5))
        Assert.Equal("read 90 14@0", objController.Requests.Single())
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(New String() {"LangKey_NONE", "0", "0"}, Enumerable.Range(0, 3).Select(Function(c) ConvertedGrid(objTable)(0, c).ToString).ToArray())
    End Sub
End Class
