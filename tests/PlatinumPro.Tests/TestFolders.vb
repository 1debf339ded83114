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
        Dim dt As DataTable = LaidOutMetadata(strFields.Select(Function(f, i) New String() {strTableName, intCommand.ToString, "0", i.ToString, f}).ToArray())
        Dim objPrefs As New TablesPreferencesInitiator(objController)
        objPrefs.EventManager = New clsEventsManager
        objPrefs.AllTablesMetadata = dt
        objPrefs.ControllerCommandsSet = XElement.Parse(String.Format("<Version_1><Command_{0}><ID>{0}</ID><Size>{1}</Size><Version>1</Version></Command_{0}></Version_1>", intCommand, intSize))
        Return objPrefs
    End Function
End Module
