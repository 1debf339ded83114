''' <summary>
''' The tables keep their folders and logger in shared state, so the tests run one at a time
''' against one temporary root.
''' </summary>
Public Module TestFolders
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "PlatinumProTests_" & Guid.NewGuid().ToString("N"))
    Private m_boolReady As Boolean

    Public Sub Init()
        If m_boolReady Then Return
        DalnoMex.modConsts.LogsFolder = Path.Combine(Root, "Logs") & "/"
        DalnoMex.modConsts.DBFolder = Path.Combine(Root, "DB") & "/"
        Directory.CreateDirectory(DalnoMex.modConsts.LogsFolder)
        Directory.CreateDirectory(DalnoMex.modConsts.DBFolder)
        Utilities.InitLogger("PlatinumProTests", "1.0", 30)
        m_boolReady = True
    End Sub

    ''' <summary>
    ''' Preferences as the engine hands them to a table: the controller, the command's size and
    ''' version, and the metadata rows of the table (FieldName in VisibleIndex order).
    ''' </summary>
    Public Function Preferences(objController As ControllerMemory, strTableName As String, intCommand As Short, intSize As Integer, ParamArray strFields() As String) As TablesPreferencesInitiator
        Init()
        Dim dt As New DataTable
        For i As Integer = 0 To MDT_COLUMNS.Filters
            Select Case i
                Case MDT_COLUMNS.COMMAND_NAME : dt.Columns.Add("CommandName")
                Case MDT_COLUMNS.COMMAND_ID : dt.Columns.Add("CommandID")
                Case MDT_COLUMNS.LEVEL_CONTROL : dt.Columns.Add("LevelControl")
                Case MDT_COLUMNS.SCALE_MODE : dt.Columns.Add("ScaleMode")
                Case MDT_COLUMNS.FIELD_NAME : dt.Columns.Add("FieldName")
                Case MDT_COLUMNS.VISIBLE_INDEX : dt.Columns.Add("VisibleIndex")
                Case Else : dt.Columns.Add("C" & i)
            End Select
        Next
        For i As Integer = 0 To strFields.Length - 1
            Dim dr As DataRow = dt.NewRow
            dr("CommandName") = strTableName
            dr("CommandID") = intCommand.ToString
            dr("LevelControl") = "0"
            dr("ScaleMode") = "0"
            dr("VisibleIndex") = i.ToString
            dr("FieldName") = strFields(i)
            dr(MDT_COLUMNS.ScreenTamplate) = MDT_ScreenTemplate.ST_MenuTable.ToString
            dt.Rows.Add(dr)
        Next
        Dim objPrefs As New TablesPreferencesInitiator(objController)
        objPrefs.EventManager = New clsEventsManager
        objPrefs.AllTablesMetadata = dt
        objPrefs.ControllerCommandsSet = XElement.Parse(String.Format("<Version_1><Command_{0}><ID>{0}</ID><Size>{1}</Size><Version>1</Version></Command_{0}></Version_1>", intCommand, intSize))
        Return objPrefs
    End Function
End Module
