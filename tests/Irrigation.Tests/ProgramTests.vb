Imports Irrigation

Public Class ProgramTests

    <Fact>
    Public Sub ProgramTableGoesToJsonAndBackToTheController()
        Dim objController As New ControllerMemory
        ' One program record: 4 bytes, then progNumber (UInteger) and so on, 679 bytes in all.
        Dim raw(678) As Byte
        raw(0) = 40 ' display_percent
        raw(4) = 7  ' progNumber, low byte
        objController.Tables(101) = raw
        Dim objProgram As New ProgIrrigation
        objProgram.InitializeTable(objController.Preferences())

        Assert.True(objProgram.ReadData(5))
        objProgram.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objProgram.SetRowsAndColsNum()
        objProgram.AddRowsAndColumnsToDatatable(dg)
        objProgram.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)

        Dim json As String = CStr(dg.TheDataTable.Rows(0)(0))
        Assert.Contains("""display_percent"":40", json)
        Assert.Contains("""progNumber"":7", json)
        dg(0, 0) = json.Replace("""display_percent"":40", """display_percent"":55")
        objProgram.UpdateStruct(dg)
        objProgram.CopyData(DataDirection.WriteToDevice)
        Assert.True(objProgram.TransmitData(5))

        Assert.Equal(55, objController.Tables(101)(0))
        Assert.Equal(7, objController.Tables(101)(4))
    End Sub

    <Fact>
    Public Sub WaterRunTimeProgramsAreEditedInTheGrid()
        Dim objController As New ControllerMemory
        ' 60 programs of method (byte), water, before, after (Single) and three run times (seconds).
        Dim raw(60 * 25 - 1) As Byte
        raw(0) = 1
        BitConverter.GetBytes(12.5F).CopyTo(raw, 1)
        BitConverter.GetBytes(3725UI).CopyTo(raw, 13)
        objController.Tables(23) = raw
        Dim objTable As New ProgWaterRunTime
        objTable.InitializeTable(objController.Preferences())
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal(12.5.ToString("0.0"), dg(0, 2).ToString)
        Assert.Equal("01:02:05", dg(0, 5).ToString)

        dg(0, 2) = 20.25.ToString("0.00")
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.WriteToDevice)
        Assert.True(objTable.TransmitData(5))

        Dim sent As Byte() = objController.Tables(23)
        Assert.Equal(20.25F, BitConverter.ToSingle(sent, 1))
        Assert.Equal(3725UI, BitConverter.ToUInt32(sent, 13))
    End Sub

    ''' <summary>Reads a table from the controller memory into a fresh grid, as the engine shows it.</summary>
    Friend Shared Function ReadIntoGrid(ByVal objTable As cTable, ByVal objController As ControllerMemory) As datagridTable
        objTable.InitializeTable(objController.Preferences())
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Return dg
    End Function

    <Fact>
    Public Sub CoolingProgramsEditedInTheGridAreSent()
        Dim objController As New ControllerMemory
        ' Eight 59-byte programs: ten valves, two T and two RH sensors, then priority at byte 14.
        Dim raw(471) As Byte
        raw(0) = 3 : raw(14) = 2
        objController.Tables(27) = raw
        Dim objTable As New ProgCooling
        Dim dg = ReadIntoGrid(objTable, objController)
        Dim json As String = CStr(dg(0, 0))
        Assert.Contains("""priority"":2", json)

        dg(0, 0) = json.Replace("""priority"":2", """priority"":5")
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.WriteToDevice)
        Assert.True(objTable.TransmitData(5))

        Assert.Equal(5, objController.Tables(27)(14))
        Assert.Equal(3, objController.Tables(27)(0))
    End Sub

    <Fact>
    Public Sub MistingRowsFollowTheOneInstalledCount()
        Dim objController As New ControllerMemory
        ' The installed count, then 40 rows of a sprinkler byte and four times (17 bytes each).
        Dim raw(680) As Byte
        raw(0) = 12
        raw(1 + 17) = 7
        BitConverter.GetBytes(3600UI).CopyTo(raw, 1 + 17 + 1)
        raw(1 + 39 * 17) = 9
        objController.Tables(28) = raw
        Dim objTable As New ProgMisting
        Dim dg = ReadIntoGrid(objTable, objController)

        Assert.Equal("7", dg(1, 1).ToString)
        Assert.Equal("01:00", dg(1, 2).ToString)
        Assert.Equal("9", dg(39, 1).ToString)
        Assert.Equal("12", objTable.GetMinMaxValue(0, 1, dg.TheDataTable, Nothing).MaxValue.ToString)
    End Sub

    <Fact>
    Public Sub SelectorCellThatDoesNotFitStopsTheTransmit()
        Dim objController As New ControllerMemory
        ' Ten programs of seven selector bytes.
        objController.Tables(30) = New Byte(69) {}
        Dim objTable As New ProgSelector
        Dim dg = ReadIntoGrid(objTable, objController)

        dg(0, 1) = "300"
        Dim abort As Boolean = False
        objTable.UpdateStruct(dg, abort)
        Assert.True(abort)
    End Sub

    <Fact>
    Public Sub DosingGridShowsTheUpdatedPrograms()
        Dim objController As New ControllerMemory
        objController.Tables(24) = New Byte(1089) {}
        Dim objTable As New ProgDosing
        Dim dg = ReadIntoGrid(objTable, objController)

        dg(0, 0) = CStr(dg(0, 0)).Replace("""EC"":0", """EC"":2.5")
        objTable.UpdateStruct(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)

        Assert.Contains("""EC"":2.5", CStr(dg(0, 0)))
    End Sub

End Class
