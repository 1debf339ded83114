' The library logs through shared state, so the tests run one at a time against one temporary root.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestFolders
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ControllerConfigurationTests_" & Guid.NewGuid().ToString("N"))
    Private m_boolReady As Boolean

    ''' <summary>A new, empty settings folder for one test.</summary>
    Public Function NewSettingFolder() As String
        If Not m_boolReady Then
            modConsts.LogsFolder = Path.Combine(Root, "Logs") & "/"
            Directory.CreateDirectory(modConsts.LogsFolder)
            Utilities.InitLogger("ControllerConfigurationTests", "1.0", 30)
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                                 Try
                                                                     Directory.Delete(Root, True)
                                                                 Catch
                                                                 End Try
                                                             End Sub
            m_boolReady = True
        End If
        Dim strFolder As String = Path.Combine(Root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function
End Module
