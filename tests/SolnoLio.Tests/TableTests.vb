''' <summary>
''' A table of two Short values, command 93, as the part's own tables are written.
''' </summary>
Public Class TwoValuesTable
    Inherits cEmptyTable

    Public First As Short
    Public Second As Short

    Public Sub New()
        m_intTableCommandID = 93
        m_intTotalTableDataSize = 4
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intIndex As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        Utilities.ElementConverterA(conv_buf, First, data_direction, intIndex)
        Utilities.ElementConverterA(conv_buf, Second, data_direction, intIndex)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 3
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        AddRowsAndColumnsToDatatable(dg_table)
        dg_table(0, 0) = "title"
        dg_table(1, 1) = First
        dg_table(2, 1) = Second
    End Sub
End Class

Public Class TableTests
    Implements IDisposable

    Private ReadOnly m_strOfflineFolder As String = Path.Combine(Path.GetTempPath(), "SolnoLioTests_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly m_objController As New ControllerMemory

    Public Sub New()
        modConsts.OfflineFolder = m_strOfflineFolder
        Directory.CreateDirectory(Path.Combine(m_strOfflineFolder, "5"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_strOfflineFolder, True)
    End Sub

    Private Shared Function Metadata() As DataTable
        Return LaidOutMetadata(New String() {"TwoValuesTable", "93", "0", "10", "Second"},
                               New String() {"TwoValuesTable", "93", "0", "9", "First"},
                               New String() {"TwoValuesTable", "94", "0", "1", "OtherCommand"},
                               New String() {"OtherTable", "93", "0", "1", "OtherTable"},
                               New String() {"TwoValuesTable", "93", "2", "1", "OtherLevel"})
    End Function

    Private Function Preferences() As TablesPreferencesInitiator
        Dim objPrefs As New TablesPreferencesInitiator(m_objController)
        objPrefs.EventManager = New clsEventsManager
        objPrefs.AllTablesMetadata = Metadata()
        objPrefs.ControllerCommandsSet = XElement.Parse("<Version_1><Command_93><ID>93</ID><Size>4</Size><Version>1</Version></Command_93></Version_1>")
        Return objPrefs
    End Function

    Private Function NewTable(Optional ByVal objPrefs As TablesPreferencesInitiator = Nothing) As TwoValuesTable
        Dim objTable As New TwoValuesTable
        objTable.TableSize = 0
        objTable.InitializeTable(If(objPrefs, Preferences()))
        Return objTable
    End Function

    <Fact>
    Public Sub InitializeTableLoadsItsCommandAndMetadataInVisibleIndexOrder()
        Dim objTable = NewTable()

        Assert.Equal(4, objTable.TableSize)
        Assert.Equal(1, objTable.Table_Version)
        Assert.Equal(New String() {"First", "Second"}, objTable.MetadataTable.AsEnumerable().Select(Function(r) r.Field(Of String)("FieldName")).ToArray())
        Assert.Same(m_objController, objTable.CommunicationMessageAssembly)
    End Sub

    <Fact>
    Public Sub MetadataLookupReturnsNothingWithoutMetadataOrAMatch()
        Dim objPrefs = Preferences()

        Assert.Null(objPrefs.GetMDTByCommandID("TwoValuesTable", 95))
        objPrefs.AllTablesMetadata = Nothing
        Assert.Null(objPrefs.GetMDTByCommandID("TwoValuesTable", 93))
    End Sub

    <Fact>
    Public Sub GridConversionPutsTheFieldNamesBesideTheValuesAndDropsHeaderLines()
        Dim objTable = NewTable()
        objTable.First = 21
        objTable.Second = 7
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.ConvertDataFromStructureToDataTable(dg, Nothing)

        Assert.True(objTable.SetMetaDataFieldsNameInDataTable(dg))

        Assert.Equal(New String() {"key", "text"}, dg.TheDataTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(2, dg.TheDataTable.Rows.Count)
        Assert.Equal("First", dg(0, 0))
        Assert.Equal("21", dg(0, 1).ToString)
        Assert.Equal("Second", dg(1, 0))
    End Sub

    <Fact>
    Public Sub ValidationChangesACopyAndAnInvalidCellFallsBackToTheShownValue()
        Dim objTable = NewTable()
        Dim dt As New DataTable
        dt.Columns.Add("key") : dt.Columns.Add("text")
        dt.Rows.Add("First", "21")
        objTable.UpdateHelpArray(dt)

        Dim objResult = objTable.CheckValidation("30", 0, 1, dt)

        Assert.Equal("30", objResult.CheckValidationChanges.Rows(0)(1))
        Assert.Equal("21", dt.Rows(0)(1))
        Dim dg As New datagridTable
        dg.Initialize(dt)
        dg(0, 1) = "abc"
        Assert.False(objTable.GeneralValidationOK(0, 1, dg))
        Assert.Equal("30", dg(0, 1))
        dg(0, 1) = "12"
        Assert.True(objTable.GeneralValidationOK(0, 1, dg))
    End Sub

    <Fact>
    Public Sub ATableIsReadFromAndWrittenToTheController()
        m_objController.Tables(93) = New Byte() {5, 0, 250, 255}
        Dim objTable = NewTable()

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(5S, objTable.First)
        Assert.Equal(-6S, objTable.Second)

        objTable.Second = 300
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(New Byte() {5, 0, 44, 1}, m_objController.Tables(93))
    End Sub

    <Fact>
    Public Sub AReadTheControllerRefusesFails()
        Dim objTable = NewTable()

        Assert.False(objTable.ReadData(5))
        Assert.Equal("read 93 4@0", m_objController.Requests.Last())
    End Sub

    <Fact>
    Public Sub RelatedTablesAreReadInTurnAndTheFirstRefusalEndsTheRead()
        m_objController.Tables(93) = New Byte() {1, 0, 2, 0}
        m_objController.Tables(95) = New Byte() {3, 0, 4, 0}
        Dim lstRelated As New List(Of Object)
        For Each intCmd As Short In {93S, 94S, 95S}
            Dim objRelated = NewTable()
            objRelated.TableCmd = intCmd
            lstRelated.Add(objRelated)
        Next
        Dim objTable As New TwoValuesTable
        objTable.DeviceID = 5
        objTable.InitializeTable(Preferences(), lstRelated.Take(1).ToList())

        Assert.True(objTable.ReadRelatedTables())

        Dim objAllRelated As New TwoValuesTable
        objAllRelated.DeviceID = 5
        objAllRelated.InitializeTable(Preferences(), lstRelated)
        Assert.False(objAllRelated.ReadRelatedTables())
        Assert.Equal(New String() {"read 93 4@0", "read 93 4@0", "read 94 4@0"}, m_objController.Requests.ToArray())
    End Sub

    <Fact>
    Public Sub ATableReadOnceIsServedFromTheOfflineCache()
        m_objController.Tables(93) = New Byte() {1, 0, 2, 0}
        Dim objPrefs = Preferences()
        objPrefs.IsSaveToOffline = True
        Dim objTable = NewTable(objPrefs)
        objTable.DeviceID = 5
        Assert.True(objTable.ReadData(5))

        m_objController.Tables.Clear()
        Dim objOfflinePrefs = Preferences()
        objOfflinePrefs.IsOfflineMode = True
        Dim objOffline = NewTable(objOfflinePrefs)
        objOffline.DeviceID = 5

        Assert.True(objOffline.ReadData(5))
        objOffline.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(1S, objOffline.First)
        Assert.Equal(2S, objOffline.Second)
        Assert.DoesNotContain(m_objController.Requests, Function(r) r.StartsWith("read") And m_objController.Requests.IndexOf(r) > 0)
    End Sub

    <Fact>
    Public Sub TheSizeCommandAsksTheControllerForATablesSize()
        m_objController.Tables(93) = New Byte(5) {}
        Dim objSize As New cCommandSize
        objSize.InitializeTable(Preferences())
        objSize.TableCmd = 93
        objSize.DeviceID = 5
        objSize.Table_Version = TableVersion.Ver_1

        Assert.True(objSize.ReadData(5))
        objSize.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(6, objSize.RequestedTableSize)
        Assert.Equal("size 93", m_objController.Requests.Last())

        objSize.TableCmd = 77
        Assert.False(objSize.ReadData(5))
    End Sub

    <Fact>
    Public Sub ATableGivenNoRelatedTablesCreatesTheOnesItNames()
        Dim objTable As New TwoValuesTable
        objTable.RelatedObjectsNames.Add("TwoValuesTable")
        objTable.FuncCreateReferenceToTableObject = Function(strName) New TwoValuesTable
        objTable.GetTableSizeAndVersion = Sub(intCmd As Short, ByRef intVersion As Integer, ByRef intSize As Integer) intSize = 4

        objTable.InitializeTable(Preferences())

        Assert.IsType(Of TwoValuesTable)(Assert.Single(objTable.RelatedObjects))
    End Sub

    <Fact>
    Public Sub ATemperatureBelowZeroFahrenheitIsShownAsItIs()
        Dim objPrefs = Preferences()
        objPrefs.TemperatureUnit = TempUnits.Fahrenheit
        Assert.Equal("-4", NewTable(objPrefs).TempToView_Int(-2000))
    End Sub

    <Fact>
    Public Sub UnitsFollowThePreferencesTemperatureUnit()
        Dim objPrefs = Preferences()
        objPrefs.TemperatureUnit = TempUnits.Fahrenheit
        Dim objTable = NewTable(objPrefs)

        Assert.Equal("77", objTable.TempToView(25))
        Assert.Equal(25.0F, objTable.TempToTransmit(77))
        ' An entered 0 F is sent as 0, and the sentinels are shown as text.
        Assert.Equal(0.0F, objTable.TempToTransmit(0))
        Assert.Equal("- - -", objTable.TempToView(10000))
        ' ShowFZero keeps a raw 0 at "0" and converts every other temperature.
        Assert.Equal({"0", "158"}, {objTable.TempToView(0, True), objTable.TempToView(70, True)})
        objPrefs.TemperatureUnit = TempUnits.Celsius
        Assert.Equal("25", objTable.TempToView(25))
    End Sub

End Class
