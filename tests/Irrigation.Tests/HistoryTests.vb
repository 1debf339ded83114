Imports Irrigation

' The tables share the engine's static helpers (logger, metadata); run alongside other classes, the
' history reads crashed the Mono test host now and then.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class HistoryTests

    ''' <summary>
    ''' What the engine's irrigation preferences hand a history table by name: the history view
    ''' item names (none given, so the tables' defaults stand) and the pressure view function.
    ''' </summary>
    Public Class IrrigationPreferences
        Inherits TablesPreferencesInitiator
        Public HistoryViewItems As New List(Of String)
        Public PressureToViewFunction As modConsts.ValueConvertor
        Public Sub New(ByVal objController As ControllerMemory)
            MyBase.New(objController)
        End Sub
    End Class

    ''' <summary>
    ''' The preferences with the factory that finds a table class by name in this assembly, and the
    ''' command sizes of the memory, as the engine hands them.
    ''' </summary>
    Private Shared Function Preferences(ByVal objController As ControllerMemory) As TablesPreferencesInitiator
        Dim objPrefs = objController.Preferences(New IrrigationPreferences(objController))
        objPrefs.EventManager = New clsEventsManager
        objPrefs.FuncCreateReferenceToTableObject =
            Function(strName) CType(Activator.CreateInstance(GetType(HistoryAlarms).Assembly.GetTypes().First(Function(t) t.Name = strName)), cTable)
        objPrefs.GetTableSizeAndVersion =
            Sub(intCommand As Short, ByRef intVersion As Integer, ByRef intSize As Integer)
                intVersion = 1
                If objController.Tables.ContainsKey(intCommand) Then intSize = objController.Tables(intCommand).Length
            End Sub
        Return objPrefs
    End Function

    ''' <summary>The property table's buffer: two signatures, then the controller's record index.</summary>
    Private Shared Function PropertyBlock(ByVal intIndex As UInteger) As Byte()
        Return {0UI, &H4A2B6C3DUI, intIndex}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    ''' <summary>
    ''' Drives a history table as the engine does: reads its property table for the controller's
    ''' index, reads and loads its related tables, then reads block after block from the PC's index
    ''' and saves what was queued.
    ''' </summary>
    Private Shared Function ReadHistory(ByVal objTable As cIrrigationHistoryTable, ByVal lngPCIndex As Long) As DataTable
        Dim dtSaved As DataTable = Nothing
        Dim objProperty As HistoryPropertyBaseTable = objTable.PropertyTable
        Assert.True(objProperty.ReadData(5))
        objProperty.CopyData(DataDirection.DATA_TO_PC)
        If objTable.RelatedObjects IsNot Nothing AndAlso objTable.RelatedObjects.Count > 0 Then
            Assert.True(objTable.ReadRelatedTables())
            objTable.LoadRelatedTableData()
        End If
        objTable.SaveHistoryTableDatabaseFunction = Sub(dt) dtSaved = dt
        objTable.PrepareForRead(objProperty.CurrentControllerTableIndex, lngPCIndex)
        objTable.StartReadProcess()
        While Not objTable.DoneReadProcess()
            Assert.True(objTable.ReadData(5))
            objTable.ProcessReceivedBlockOfData()
        End While
        objTable.DequeueData()
        Return dtSaved
    End Function

    ''' <summary>
    ''' A controller with records 1 to intRecords in its sensors log and the given index in its
    ''' property table; of the 78 default items, HUMIDITY_AVG and HUMIDITY_1 are chosen.
    ''' </summary>
    Private Shared Function SensorsLogController(ByVal intRecords As Integer, ByVal intIndex As UInteger) As ControllerMemory
        Dim objController As New ControllerMemory With {.ProtocolBlockSize = 24}
        objController.Tables(196) = PropertyBlock(intIndex)
        Dim lstItems As New List(Of Byte)
        For i As Integer = 0 To 77
            lstItems.AddRange(If(i = 11 OrElse i = 12, {CByte(HISTORY_VIEW_ITEMS_GROUP.HUMIDITY), CByte(YES_NO.Yes)}, {CByte(0), CByte(YES_NO.No)}))
        Next
        objController.Tables(36) = lstItems.ToArray()
        ' Record n: its index, then humidity 60 + n and 50, in tenths.
        objController.Tables(94) = Enumerable.Range(1, intRecords).SelectMany(
            Function(n) {n, 600 + 10 * n, 500}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray()
        Return objController
    End Function

    <Fact>
    Public Sub SensorsLogReadsItsSelectedItemsOverTwoBlocks()
        Dim objController = SensorsLogController(3, 3)
        Dim objLog As New HistorySensorsLog
        objLog.InitializeTable(Preferences(objController))

        Dim dtSaved = ReadHistory(objLog, 0)

        ' 12-byte records, two to a 24-byte block.
        Assert.Equal({"read 94 24@0", "read 94 12@24"}, objController.Requests.Where(Function(r) r.StartsWith("read 94 ")).ToArray())
        Assert.Equal({"1", "2", "3"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal({"61.0", "62.0", "63.0"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("HUMIDITY_AVG").ToString).ToArray())
        Assert.Equal("50.0", dtSaved.Rows(2)("HUMIDITY_1").ToString)
    End Sub

    <Fact>
    Public Sub SensorsLogSkipsARecordItHoldsAndReadsOn()
        Dim objController = SensorsLogController(4, 2)
        Dim objLog As New HistorySensorsLog
        objLog.InitializeTable(Preferences(objController))
        ReadHistory(objLog, 0)
        objController.Tables(196) = PropertyBlock(4)

        ' The sensors log starts one record before the PC's index, so record 2 comes again; the
        ' engine reloads the PC's saved rows after the related tables, so only the new ones are here.
        Dim dtSaved = ReadHistory(objLog, 2)

        Assert.Equal({"read 94 24@12", "read 94 12@36"}, objController.Requests.Where(Function(r) r.StartsWith("read 94 ")).Skip(1).ToArray())
        Assert.Equal({"3", "4"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal("64.0", dtSaved.Rows(1)("HUMIDITY_AVG").ToString)
    End Sub

    <Fact>
    Public Sub AlarmsHistoryReadsOnFromThePCIndex()
        Dim objController As New ControllerMemory With {.ProtocolBlockSize = 24}
        objController.Tables(198) = PropertyBlock(4)
        ' Record n: valve n, state (Start for odd n), day 5, month 3, index n, code 100 + n, time.
        Dim lstRecords As New List(Of Byte)
        For n As Integer = 1 To 4
            lstRecords.AddRange({CByte(n), CByte(If(n Mod 2 = 1, AlarmState.Start, AlarmState.OFF)), CByte(5), CByte(3)})
            lstRecords.AddRange(BitConverter.GetBytes(CUShort(n)))
            lstRecords.AddRange(BitConverter.GetBytes(CUInt(100 + n)))
            lstRecords.AddRange(BitConverter.GetBytes(CUShort(3600)))
        Next
        objController.Tables(96) = lstRecords.ToArray()
        Dim objAlarms As New HistoryAlarms
        objAlarms.InitializeTable(Preferences(objController))

        Dim dtSaved = ReadHistory(objAlarms, 1)

        ' The PC holds record 1: records 2 to 4 from byte 12, two 12-byte records to a block.
        Assert.Equal({"read 96 24@12", "read 96 12@36"}, objController.Requests.Where(Function(r) r.StartsWith("read 96 ")).ToArray())
        Assert.Equal({"2", "3", "4"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("RecordIndex").ToString).ToArray())
        Assert.Equal({"102", "103", "104"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("Code").ToString).ToArray())
        Assert.Equal({"0", "1", "0"}, dtSaved.Rows.Cast(Of DataRow)().Select(Function(r) r("IsActive").ToString).ToArray())
        Assert.Equal("3", dtSaved.Rows(1)("Valve_Num").ToString)
    End Sub

    <Fact>
    Public Sub ItemDefinitionsKeepTheirGroupsWhenTheStoredTableIsLoaded()
        Dim objController = SensorsLogController(1, 1)
        Dim objItems As New HistoryViewItemsDefinition
        objItems.InitializeTable(Preferences(objController))
        Assert.True(objItems.ReadData(5, 0))
        objItems.CopyData(DataDirection.Receive)

        ' The engine loads the stored selections, then sends the definitions back.
        objItems.TableDB = objItems.TableDB.Copy()
        objItems.CopyData(DataDirection.Transmit)
        Assert.True(objItems.TransmitData(5))

        Assert.Equal(CByte(HISTORY_VIEW_ITEMS_GROUP.HUMIDITY), objController.Tables(36)(22))
        Assert.Equal(CByte(YES_NO.Yes), objController.Tables(36)(23))
    End Sub

End Class
