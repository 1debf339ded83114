Imports System.IO
Imports Irrigation

Public Class StatusTests

    <Fact>
    Public Sub HotKeyMenuKeysCreateTheirStatusTables()
        Dim objFactory As New IrrigationTableFactory(TableVersion.Ver_1)

        Assert.IsType(Of HK_EC_PH_Status)(objFactory.CreateTable("hot key", "EC_PH_Status"))
        Assert.IsType(Of HK_WeatherStation)(objFactory.CreateTable("Hot Key", "WeatherStation"))
        Assert.IsType(Of HK_DrainStatus)(objFactory.CreateTable("HOT KEY", "DrainStatus"))
        ' The table part of the key must match exactly, and an unknown key gives no table.
        Assert.Null(objFactory.CreateTable("HOT KEY", "drainstatus"))
        Assert.Null(objFactory.CreateTable("SETUP", "DrainStatus"))
    End Sub

    <Fact>
    Public Sub HotKeyEcPhStatusShowsTheControllerReadings()
        Dim objController As New ControllerMemory
        Using ms As New IO.MemoryStream, w As New IO.BinaryWriter(ms)
            w.Write(CByte(1)) : w.Write(CByte(0))       ' status, no dosing channels
            w.Write(250.0F) : w.Write(10000.0F)         ' EC target, EC actual (no reading)
            w.Write(New Byte(193) {})
            objController.Tables(60) = ms.ToArray()
        End Using
        Dim objStatus As HK_EC_PH_Status = CType(New IrrigationTableFactory(TableVersion.Ver_1).CreateTable("HOT KEY", "EC_PH_Status"), HK_EC_PH_Status)
        objStatus.InitializeTable(objController.Preferences())
        Assert.True(objStatus.ReadData(5))

        objStatus.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objStatus.SetRowsAndColsNum()
        objStatus.AddRowsAndColumnsToDatatable(dg)
        objStatus.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)

        Assert.Equal(FormatNumber(2.5, 1), dg(0, 1).ToString)
        Assert.Equal(Utilities.DASHBOARD_NONE_STRING, dg(1, 1).ToString)
    End Sub

    <Fact>
    Public Sub HotKeyFilterFlushingShowsEachDelayFromItsOwnField()
        Dim objController As New ControllerMemory
        ' Six bytes (one main filter first), then Time, Time_Delay (no value), Main_Filter_Delay, pressure.
        Dim raw(21) As Byte
        raw(0) = 1
        BitConverter.GetBytes(-1).CopyTo(raw, 10)
        BitConverter.GetBytes(90).CopyTo(raw, 14)
        objController.Tables(61) = raw
        Dim dg = ProgramTests.ReadIntoGrid(New HK_FilterFlushingStatus, objController)

        Assert.Equal("- - -", dg(6, 1).ToString)
        Assert.Equal("00:01:30", dg(8, 1).ToString)
    End Sub

    ''' <summary>
    ''' The dashboard block (command 12) in the controller's field order.
    ''' </summary>
    Private Shared Function DashBoardBlock() As Byte()
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(New Byte() {3, 4, 2, 1})            ' Sequence, Cycle_Prog, Cycle_Act, Active_Order
            w.Write(New Byte(5) {})                     ' Pump
            w.Write(New Byte(5) {})                     ' Main_Valve
            w.Write(New Byte(3) {})                     ' Valve
            w.Write(CByte(9))                           ' Valve_Prog
            w.Write(New Byte() {5, 3, 24})              ' Ddate
            w.Write(New Byte(8) {})                     ' Fert_Prog .. Valves_In_Irrigation
            w.Write(185S) : w.Write(10000S)             ' Ec_Prog, Ec_Act (10000: no reading)
            w.Write(620S) : w.Write(598S)               ' Ph_Prog, Ph_Act
            w.Write(253S) : w.Write(655S)               ' Avg_Temp, Humidity
            w.Write(12.34F) : w.Write(15.0F)            ' Flow, Flow_nom
            w.Write(0F) : w.Write(0F) : w.Write(0F)     ' Time, Next_Seq_Time, Remaining_Time
            w.Write(187.0F)                             ' Outside_Temperature
            w.Write(CByte(1))                           ' mode
            w.Write(100.0F) : w.Write(40.0F) : w.Write(60.0F) ' water programmed, actual, left
            w.Write(0UI) : w.Write(0UI)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub DashBoardIsReadFromTheControllerBlock()
        Dim objController As New ControllerMemory
        objController.Tables(12) = DashBoardBlock()
        objController.Tables(60) = New Byte(300) {}
        Dim objDashBoard As New DashBoard
        objDashBoard.InitializeTable(objController.Preferences())

        Assert.Equal(0, objDashBoard.ReadMainScreen(5, False))
        objDashBoard.CopyData(DataDirection.ReadFromDevice)

        Assert.Equal("3", objDashBoard.Sequence)
        Assert.Equal("05/03/24", objDashBoard.DDate)
        Assert.Equal(FormatNumber(1.85, 1), objDashBoard.Ec_Prog)
        Assert.Equal(Utilities.DASHBOARD_NONE_STRING, objDashBoard.Ec_Act)
        Assert.Equal("25.3", objDashBoard.Avg_Temp)
        Assert.Equal("18.7", objDashBoard.Outside_Temperature)
        Assert.Equal("12.3", objDashBoard.Flow)
        ' Each read pushes the newest EC sample in front of the ten-point chart history.
        Assert.StartsWith("[" & CStr(1.85) & ", 0, 0", objDashBoard.m_structDashBoard.m_obj_Irrigation_Charts_Data.EC_Prg_Array)
    End Sub

    <Fact>
    Public Sub ReadMainScreenReportsTheProtocolErrorOfAFailedRead()
        Dim objController As New ControllerMemory
        Dim objDashBoard As New DashBoard
        objDashBoard.InitializeTable(objController.Preferences())

        Assert.Equal(&H70, objDashBoard.ReadMainScreen(5, False))
    End Sub

    <Fact>
    Public Sub StatusBarReportsEachChangeOnce()
        Dim objController As New ControllerMemory
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(42)                              ' growth day
            w.Write(CShort((13 << 11) Or (45 << 5))) ' 13:45 in the DOS time layout
            w.Write(CByte(2))                        ' alarm flag
            w.Write(CByte(0)) : w.Write(CByte(7))    ' house mode, signature
            w.Write(CByte(1)) : w.Write(CByte(3))    ' locked, current user
            objController.Tables(264) = ms.ToArray()
        End Using
        Dim objStatusBar As New StatusBar
        objStatusBar.InitializeTable(objController.Preferences())
        Assert.True(objStatusBar.GetCommandSize(objStatusBar))
        Assert.True(objStatusBar.ReadData(5))

        objStatusBar.CopyData(DataDirection.ReadFromDevice)

        Assert.Equal(42, objStatusBar.GrowthDay)
        Assert.True(objStatusBar.IsSiren)
        Assert.True(objStatusBar.ControllerLocked)
        Assert.True(objStatusBar.SignaturesHasChanged)
        Assert.False(objStatusBar.SignaturesHasChanged)
        Assert.True(objStatusBar.AlarmFlagHasChange)
        Assert.False(objStatusBar.AlarmFlagHasChange)
    End Sub

    ''' <summary>
    ''' The engine hands every table the command set that the shipped file holds for the irrigation
    ''' controller; the EC/pH status table is read with that set's size and one-byte version.
    ''' </summary>
    <Fact>
    Public Sub HotKeyStatusIsReadThroughTheShippedCommandSet()
        Dim saved As String = DalnoMex.modConsts.DBFolder
        Try
            DalnoMex.modConsts.DBFolder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DB") & "/"
            Dim objController As New ControllerMemory
            Dim raw(201) As Byte
            BitConverter.GetBytes(250.0F).CopyTo(raw, 2) ' EC target
            objController.Tables(60) = raw
            Dim objPrefs As New TablesPreferencesInitiator(objController)
            objPrefs.ControllerCommandsSet = Utilities.GetControllerCommandsData(New Xml.Linq.XElement("CommandsSet"), ControllerType.IRRIGATION, 0, 0, 0, 3)
            Dim objStatus As cTable = New IrrigationTableFactory(TableVersion.Ver_3).CreateTable("HOT KEY", "EC_PH_Status")
            objStatus.InitializeTable(objPrefs)

            Assert.True(objStatus.ReadData(5))
            Assert.Equal(1, objController.LastReadVersion)
            Assert.Equal(202, objStatus.TableSize)
            objStatus.CopyData(DataDirection.ReadFromDevice)
            Dim dg As New datagridTable
            dg.Initialize(New DataTable)
            objStatus.SetRowsAndColsNum()
            objStatus.AddRowsAndColumnsToDatatable(dg)
            objStatus.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
            Assert.Equal(FormatNumber(2.5, 1), dg(0, 1).ToString)
        Finally
            DalnoMex.modConsts.DBFolder = saved
        End Try
    End Sub

    ''' <summary>
    ''' A hot-key program status (178-192) takes its one-byte version from the shipped command set, so the
    ''' read goes out instead of overflowing on the table's own version name.
    ''' </summary>
    <Fact>
    Public Sub HotKeyProgramStatusIsReadThroughTheShippedCommandSet()
        Dim saved As String = DalnoMex.modConsts.DBFolder
        Try
            DalnoMex.modConsts.DBFolder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DB") & "/"
            Dim objController As New ControllerMemory
            Dim raw(37) As Byte
            raw(0) = 1 : raw(3) = 1                       ' program 1, irrigating
            BitConverter.GetBytes(4S).CopyTo(raw, 24)     ' total cycles
            objController.Tables(178) = raw
            Dim objPrefs As New TablesPreferencesInitiator(objController)
            objPrefs.ControllerCommandsSet = Utilities.GetControllerCommandsData(New Xml.Linq.XElement("CommandsSet"), ControllerType.IRRIGATION, 0, 0, 0, 3)
            Dim objStatus As HK_ProgramStatus = CType(New IrrigationTableFactory(TableVersion.Ver_3).CreateTable("HOT KEY", "ProgramStatus"), HK_ProgramStatus)
            objStatus.InitializeTable(objPrefs)

            Assert.True(objStatus.ReadData(5))
            Assert.Equal(0, objController.LastReadVersion)
            objStatus.CopyData(DataDirection.ReadFromDevice)
            Assert.Equal("LangKey_Irrigation", objStatus.Status)
            Assert.Equal("4", objStatus.Total_Cycles)
        Finally
            DalnoMex.modConsts.DBFolder = saved
        End Try
    End Sub

End Class
