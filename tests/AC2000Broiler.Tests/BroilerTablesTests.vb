Imports AC2000_Broiler

Public Class BroilerTablesTests

    Private ReadOnly m_objController As New ControllerMemory

    Private Function Prefs(ByVal ParamArray strCommands() As String) As AC2000TablesPreferencesInitiatorObj
        Return Bench.Preferences(m_objController, String.Concat(strCommands), GetType(MainScreen).Assembly)
    End Function

    ''' <summary>
    ''' Version 4 main screen (44 bytes): vent level at 1, growth day at 6, inside temperature at
    ''' 12, CO2 at 40; read as the engine does, then copied into the structure.
    ''' </summary>
    <Fact>
    Public Sub TheMainScreenIsReadIntoItsStructureAndAFailedReadGivesTheProtocolError()
        Dim buf(43) As Byte
        buf(1) = 5
        Array.Copy(Bytes(21S), 0, buf, 6, 2)
        Array.Copy(Bytes(2450S), 0, buf, 12, 2)
        Array.Copy(Bytes(812S), 0, buf, 40, 2)
        m_objController.Tables(50) = buf
        Dim objPrefs = Prefs(Command(50, 44, 4))
        objPrefs.TunnelLevel = 4
        Dim objMain As New MainScreen
        objMain.InitializeTable(objPrefs)

        Assert.Equal(0, objMain.ReadMainScreen(5, False))
        objMain.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal(21S, objMain.MainScreen.growth_day)
        Assert.Equal(2450S, objMain.MainScreen.inside_temp)
        Assert.Equal(812S, DirectCast(objMain.MainScreen, MainScreen.MainScreen_Version4).CO2Sensor)
        Assert.Equal(2, objMain.VentMode)
        objPrefs.TunnelLevel = 6
        Assert.Equal(1, objMain.VentMode)

        m_objController.Tables.Clear()
        m_objController.ReadError = &H77 ' the controller stops answering: NackTimeout
        Assert.Equal(&H77, objMain.ReadMainScreen(5, False))
    End Sub

    ''' <summary>
    ''' Ten records of day (UInt16) and vent, heat, cool (Single): read, shown, edited, written.
    ''' </summary>
    <Fact>
    Public Sub TheTemperatureCurveGoesFromBytesToTheGridAndBack()
        Dim lstBytes As New List(Of Byte)
        For i As Integer = 0 To 9
            lstBytes.AddRange(Bytes(CUShort(i * 7), 25.0F - i, 23.0F - i, 27.0F - i))
        Next
        ' The last row is empty but for its day.
        lstBytes.RemoveRange(126 + 2, 12)
        lstBytes.AddRange(Bytes(0.0F, 0.0F, 0.0F))
        m_objController.Tables(10) = lstBytes.ToArray()
        Dim objTable As New ControlTemperature
        objTable.InitializeTable(Prefs(Command(10, 140)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg = Grid(objTable)
        Assert.Equal("14", dg(2, 0).ToString)
        Assert.Equal("23", dg(2, 1).ToString)
        Assert.Equal("63", dg(9, 0).ToString)

        dg(0, 3) = "29.5"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))

        Dim written = m_objController.Tables(10)
        Assert.Equal(29.5F, BitConverter.ToSingle(written, 10))
        Assert.Equal(22.0F, BitConverter.ToSingle(written, 3 * 14 + 2))
        ' A row whose temperatures add up to zero is sent as day 0.
        Assert.Equal(0US, BitConverter.ToUInt16(written, 126))
    End Sub

    <Fact>
    Public Sub TemperatureEditsAreBoundedByTheRowAndTheSensorLimit()
        Dim objTable As New ControlTemperature
        objTable.InitializeTable(Prefs(Command(10, 140)))
        Dim dt As New DataTable
        For c As Integer = 0 To 3 : dt.Columns.Add() : Next
        dt.Rows.Add("1", "25", "23", "27")
        objTable.UpdateHelpArray(dt)

        ' Heat may not rise above the row's vent temperature; -10..40 with the default sensors.
        Dim objHeat = objTable.GetMinMaxValue(0, 2, dt, Nothing)
        Assert.Equal("25", objHeat.MaxValue.ToString)
        Dim objVent = objTable.GetMinMaxValue(0, 1, dt, Nothing)
        Assert.Equal({"-10", "40"}, {objVent.MinValue.ToString, objVent.MaxValue.ToString})
        objTable.SensorTemperatureLimit = 1
        Assert.Equal("50", objTable.GetMinMaxValue(0, 1, dt, Nothing).MaxValue.ToString)

        ' Lowering the vent temperature below heat pulls heat down with it, on a copy.
        Dim objResult = objTable.CheckValidation("20", 0, 1, dt)
        Assert.Equal({"20", "20", "27"}, {1, 2, 3}.Select(Function(c) objResult.CheckValidationChanges.Rows(0)(c).ToString).ToArray())
        Assert.Equal("23", dt.Rows(0)(2))
        Assert.Equal(CheckValidErrorCodes.EmptyCell, objTable.CheckValidation("", 0, 1, dt).ErrorCode)
    End Sub

    ''' <summary>
    ''' Pressure (15), version 1: a pressure row goes up to 124 Pa in the controller's pressure unit
    ''' (system variable 28), that is 1.24 mbar, 0.5 inches, 1.27 cm or 12.7 mm of water.
    ''' </summary>
    <Fact>
    Public Sub APressureRowIsBoundedBy124PascalInTheControllersUnit()
        Dim objPrefs = Prefs(Command(15, 21))
        Dim objTable As New ControlPressure
        objTable.InitializeTable(objPrefs)
        Dim MaxIn = Function(eUnit As PressureUnits)
                        objPrefs.PressureUnit = eUnit
                        Return objTable.GetMinMaxValue(1, 1, Nothing, Nothing).MaxValue
                    End Function

        Assert.Equal({"1.24", "0.5", "1.27", "12.7"}, {MaxIn(PressureUnits.mbar), MaxIn(PressureUnits.InchWC), MaxIn(PressureUnits.CMWC), MaxIn(PressureUnits.MMWC)})
    End Sub

    ''' <summary>
    ''' Temperature history, three Int16 (min, average, max, in 1/100 degrees) a day, read in
    ''' blocks of two days.
    ''' </summary>
    <Fact>
    Public Sub TheTemperatureHistoryIsReadFromThePCsDayToTheControllersDay()
        m_objController.Tables(58) = Bytes(2000S, 2150S, 2300S, 2010S, 2160S, 2310S, 2020S, 2170S, 2320S, 2030S, 2180S, 2330S, 2040S, 2190S, 2340S)
        m_objController.ProtocolBlockSize = 12
        Dim objHistory As New NewHistoryTemperature
        objHistory.InitializeTable(Prefs(Command(58, 0)))

        Dim dtAll = ReadHistory(objHistory, 5, 0)
        Assert.Equal({"1", "2", "3", "4", "5"}, dtAll.AsEnumerable().Select(Function(r) r("GrowthDay").ToString).ToArray())
        Assert.Equal({"21.5", "21.6", "21.7", "21.8", "21.9"}, dtAll.AsEnumerable().Select(Function(r) r("AverageValue").ToString).ToArray())
        Assert.Equal("23.4", dtAll.Rows(4)("MaximumValue").ToString)

        ' The PC holds up to day 2 (12 bytes): day 2 is read again, then days 3 to 5.
        Dim objAgain As New NewHistoryTemperature
        objAgain.InitializeTable(Prefs(Command(58, 0)))
        Dim dtRest = ReadHistory(objAgain, 5, 12)
        Assert.Equal({"2", "3", "4", "5"}, dtRest.AsEnumerable().Select(Function(r) r("GrowthDay").ToString).ToArray())
        Assert.Equal({"21.6", "21.7", "21.8", "21.9"}, dtRest.AsEnumerable().Select(Function(r) r("AverageValue").ToString).ToArray())
    End Sub

    ''' <summary>
    ''' The day's entry goes out through the update table asked for by name: mortality then culled,
    ''' two UInt16.
    ''' </summary>
    <Fact>
    Public Sub TheDaysMortalityEntryIsSentAsMortalityThenCulled()
        Dim objTable As New NewManagementMortality
        objTable.InitializeTable(Prefs(Command(66, 0), Command(68, 4)))
        Dim dg = Grid(objTable)
        dg(0, 1) = "3"
        dg(2, 1) = "2"

        objTable.UpdateStruct(dg)
        Assert.True(objTable.TransmitData(5, 0))

        Assert.Equal(New Byte() {3, 0, 2, 0}, m_objController.Tables(68))
    End Sub

    ''' <summary>
    ''' Relay test: the icons come from the skin folder; relay 1 is bit 27 of the status (56) and
    ''' relay 28 bit 0; the mode comes from the relay layout (21), two bytes a relay.
    ''' </summary>
    <Fact>
    Public Sub TheRelayTestLightsEachRelayFromTheStatusBitsAndTellsItsMode()
        DalnoMex.modConsts.SkinFolder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins")
        m_objController.Tables(56) = Bytes(&H8000001UI)
        Dim layout(55) As Byte
        layout(0) = 3 : layout(1) = 1
        layout(2) = 4 : layout(3) = 0
        m_objController.Tables(21) = layout
        Dim objPrefs = Prefs(Command(21, 56), Command(56, 4))
        Dim objStatus As New RelaysStatus
        objStatus.InitializeTable(objPrefs)
        Dim objTest As New RelaysTest
        objTest.InitializeTable(objPrefs, New List(Of Object) From {objStatus})

        Assert.True(objTest.ReadRelatedTables())
        Assert.True(objTest.ReadData(5, 0))
        objTest.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal({1, 0, 1}, {objTest.RelayLight(1), objTest.RelayLight(2), objTest.RelayLight(28)}.Select(Function(b) CInt(b)).ToArray())
        Assert.Equal({2, 0}, {objTest.RelayMode(1), objTest.RelayMode(2)}.Select(Function(b) CInt(b)).ToArray())
        Assert.Equal(RelayCardType.NORMALY_OPEN, objTest.SwitchCardType(1))
    End Sub

    ''' <summary>The engine takes the min/max mode, the sensor limit and the subtype from command 49.</summary>
    <Fact>
    Public Sub TheCommSettingGivesTheControllersDefaultsAndSubtype()
        m_objController.Tables(49) = New Byte() {1, 1, 1}
        Dim objComm As New CommSetting
        objComm.InitializeTable(Prefs(Command(49, 3, 3)))

        Assert.True(objComm.ReadData(5))
        objComm.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal(ACControllerSubType.AC_PULLET, objComm.AC_ControllerType)
        Assert.Equal(SensorsTemperatureLimits.ST_LIMIT_0_TO_50, objComm.DefSensorTemperatureLimit)
        Assert.Equal(1, CInt(objComm.DefMinMax))
    End Sub

    ''' <summary>
    ''' Version 2 configuration (18): seven bytes, five open and five close Int16, empty house last.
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

    ''' <summary>
    ''' Vent levels (19): 20 records of fan mask (Int16), on, off, diff (Single), speed and, from
    ''' version 3, speed2; the curtain openings come from the curtain levels (20).
    ''' </summary>
    <Theory, InlineData(2, 15), InlineData(3, 16)>
    Public Sub TheVentLevelsKeepTwentyLevelsAcrossReadsAndSends(ByVal intVersion As Integer, ByVal intRecordSize As Integer)
        Dim buf(20 * intRecordSize - 1) As Byte
        Array.Copy(Bytes(5S, 20.0F, 19.0F, 1.0F), buf, 14)
        m_objController.Tables(19) = CType(buf.Clone(), Byte())
        Dim objTable As New InstVentLevels
        objTable.InitializeTable(Prefs(Command(19, buf.Length, intVersion), Command(20, 100)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg = Grid(objTable)
        Assert.Equal(20, dg.TheDataTable.Rows.Count)
        Assert.Equal({"1", "3", "0"}, {1, 2, 3}.Select(Function(c) dg(0, c).ToString).ToArray())
        ' Diff allows up to 20 levels and the first curtain, the column after it, up to 100%.
        Dim intDiff = 12 + If(intVersion = 3, 5, 4)
        Assert.Equal({"20", "100"}, {intDiff, intDiff + 1}.Select(Function(c) objTable.GetMinMaxValue(0, c, dg.TheDataTable, Nothing).MaxValue.ToString).ToArray())
        ' A fan typed into a row joins the row's group in order, and an accepted On level is kept.
        Dim objFans = objTable.CheckValidation("2", 0, 3, dg.TheDataTable).CheckValidationChanges
        Assert.Equal({"1", "2", "3"}, {1, 2, 3}.Select(Function(c) objFans.Rows(0)(c).ToString).ToArray())
        Assert.Equal("21", objTable.CheckValidation("21", 0, 13, dg.TheDataTable).CheckValidationChanges.Rows(0)(13).ToString)

        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5, 0))
        Assert.Equal(buf, m_objController.Tables(19))
        Assert.Equal(20, Grid(objTable).TheDataTable.Rows.Count)
    End Sub

    ''' <summary>
    ''' Feed inventory (54), one Single: a supply entered on row 0 raises the inventory row, and
    ''' that row is what goes out.
    ''' </summary>
    <Fact>
    Public Sub AFeedSupplyIsAddedToTheInventoryOnce()
        m_objController.Tables(54) = Bytes(120.0F)
        Dim objTable As New ManagementFeedInventory
        objTable.InitializeTable(Prefs(Command(54, 4)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = Grid(objTable)
        dg.TheDataTable = objTable.CheckValidation("30", 0, 1, dg.TheDataTable).CheckValidationChanges
        Assert.Equal("150", dg(1, 1).ToString)

        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(150.0F, BitConverter.ToSingle(m_objController.Tables(54), 0))
    End Sub

    ''' <summary>
    ''' Mortality history (66) of versions 8 to 13, eight bytes a day: day, dead, culled, removed.
    ''' </summary>
    <Fact>
    Public Sub TheCulledBirdsAddUpDayByDayInTheMortalityHistory()
        m_objController.Tables(66) = Bytes(1S, 4S, 2S, 0S, 2S, 1S, 3S, 0S)
        Dim objHistory As New NewHistoryMortalityVer8_13
        objHistory.InitializeTable(Prefs(Command(66, 0)))

        Dim dt = ReadHistory(objHistory, 2, 0)
        Assert.Equal({"2", "5"}, dt.AsEnumerable().Select(Function(r) r("CulledAccumulate").ToString).ToArray())
    End Sub

    ''' <summary>
    ''' Last weighings (76): 128 Int16 and a pointer byte for each scale; a house weighing on one
    ''' scale leaves the other's pointer at 0.
    ''' </summary>
    <Fact>
    Public Sub TheLastWeighingsOfOneScaleAreShownWhenTheOtherHasNone()
        Dim buf(513) As Byte
        Array.Copy(Bytes(2125S, 2250S, 2500S), buf, 6)
        buf(256) = 3
        m_objController.Tables(76) = buf
        Dim objTable As New NewLast100Weights
        objTable.InitializeTable(Prefs(Command(76, 514)))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg = Grid(objTable)
        Assert.Equal({"3", "2.5", "1", "2.125"}, {dg(0, 0), dg(0, 1), dg(2, 0), dg(2, 1)}.Select(Function(o) o.ToString).ToArray())
    End Sub

    ''' <summary>
    ''' Scale history (75), versions 1 and 2: weight, count and deviation (Int16) of each scale, a
    ''' spare Int16, then a uniformity byte each; the common column weighs each scale by its count.
    ''' </summary>
    <Fact>
    Public Sub TheCommonUniformityWeighsEachScaleByItsCount()
        m_objController.Tables(75) = Bytes(2000S, 2100S, 50S, 150S, 100S, 120S, 0S, CByte(80), CByte(60))
        Dim objHistory As New NewScaleHistory
        objHistory.InitializeTable(Prefs(Command(75, 0)))

        Dim dt = ReadHistory(objHistory, 1, 0)
        Assert.Equal("65.00", dt.Rows(0)("Common_Uniformity").ToString)
    End Sub

    ''' <summary>
    ''' Birds inventory (12): the day's dead and culled birds go out in the mortality update (68),
    ''' two UInt16.
    ''' </summary>
    <Fact>
    Public Sub TheInventorysDailyMortalityIsSent()
        Dim objTable As New BirdsInventory
        objTable.InitializeTable(Prefs(Command(12, 0), Command(68, 4), Command(24, 4)))
        ' The grid's columns in the order of the metadata's fields (ValbeTix's AC2000 grids metadata).
        Dim dtMDT As New DataTable
        dtMDT.Columns.Add("FieldName") : dtMDT.Columns.Add("FromCol", GetType(Integer))
        For Each strField In {"birds_placed", "deadbirds_update", "deadbirds_daily", "culledbirds_update", "culledbirds_daily", "birdcount"}
            dtMDT.Rows.Add("bird_inventory_" & strField, dtMDT.Rows.Count)
        Next
        objTable.MetadataTable = dtMDT
        Dim dg = Grid(objTable)
        dg(0, 2) = "4" : dg(0, 4) = "2"

        objTable.UpdateStruct(dg)
        objTable.TransmitData(5, 0)
        Assert.Equal(Bytes(4US, 2US), m_objController.Tables(68))
    End Sub
End Class
