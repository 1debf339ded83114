' The library keeps its folders and its logger in shared state, so every test runs one at a time
' against one temporary root, set up once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestFolders
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "DalnoMexTests_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ShippedData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    Private m_boolReady As Boolean

    Public Sub Init()
        If m_boolReady Then Return
        modConsts.LogsFolder = Path.Combine(Root, "Logs") & "/"
        modConsts.DBFolder = Path.Combine(Root, "DB") & "/"
        Directory.CreateDirectory(modConsts.LogsFolder)
        Directory.CreateDirectory(modConsts.DBFolder)
        Utilities.InitLogger("DalnoMexTests", "1.0", 30)
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                             Try
                                                                 Directory.Delete(Root, True)
                                                             Catch
                                                             End Try
                                                         End Sub
        m_boolReady = True
    End Sub

    Public Function NewFile(name As String, Optional content As String = Nothing) As String
        Init()
        Dim p As String = Path.Combine(Root, name)
        If content IsNot Nothing Then File.WriteAllText(p, content)
        Return p
    End Function
End Module
