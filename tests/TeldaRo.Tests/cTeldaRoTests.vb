Public Class cTeldaRoTests
    Implements IDisposable

    Private ReadOnly m_strRoot As String = Path.Combine(Path.GetTempPath(), "TeldaRoTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_strLogs As String = Path.Combine(m_strRoot, "Logs") & "/"
    Private ReadOnly m_strArchive As String = Path.Combine(m_strRoot, "Archive")
    Private ReadOnly m_strDb As String = Path.Combine(m_strRoot, "DB") & "/"

    Public Sub New()
        Directory.CreateDirectory(m_strLogs)
        Directory.CreateDirectory(m_strDb)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_strRoot, True)
    End Sub

    Private Function NewLogger(Optional maxLength As Integer = 50000000) As cTeldaRo
        Return New cTeldaRo("app.log", m_strLogs, m_strArchive, m_strDb, "1.2.3", 30, maxLength)
    End Function

    Private Function MainLog() As String
        Return File.ReadAllText(m_strLogs & "app.log")
    End Function

    Private Function ModuleLog(name As String) As String
        Return File.ReadAllText(Path.Combine(m_strLogs, name & ".log"))
    End Function

    <Fact>
    Public Sub WriteLoggerFile_WritesOnlyWhenActiveOrForced()
        Dim logger = NewLogger()
        Assert.Contains("App Version", MainLog())

        logger.WriteLoggerFile("dropped line")
        logger.WriteLoggerFile("forced line", write_anyway:=True)
        logger.ActivateLogger = True
        logger.WriteLoggerFile("active line")

        Dim text = MainLog()
        Assert.DoesNotContain("dropped line", text)
        Assert.Contains("forced line" & Environment.NewLine, text)
        Assert.Contains("active line" & Environment.NewLine, text)
    End Sub

    <Fact>
    Public Sub WriteLoggerFile_ModuleOnlyLinesGoToTheFirstModuleNamed()
        Dim logger = NewLogger()
        logger.ActivateLogger = True

        logger.WriteLoggerFile("no module yet", DebugModule:="", WriteToDebugModuleOnly:=True)
        logger.WriteLoggerFile("to collect", DebugModule:="COLLECT", WriteToDebugModuleOnly:=True)
        logger.WriteLoggerFile("still collect", DebugModule:="OTHER", WriteToDebugModuleOnly:=True)

        Assert.Equal("to collect" & Environment.NewLine & "still collect" & Environment.NewLine, ModuleLog("COLLECT"))
        Assert.False(File.Exists(Path.Combine(m_strLogs, "OTHER.log")))
        Dim text = MainLog()
        Assert.DoesNotContain("no module yet", text)
        Assert.DoesNotContain("collect", text)
    End Sub

    <Fact>
    Public Sub WriteErrorToFile_WritesEvenWhenInactive()
        Dim logger = NewLogger()

        logger.WriteErrorToFile("bad thing", "SAVE_AND_LOAD_SETTING")

        Assert.Contains("ERROR MSG: bad thing" & Environment.NewLine, MainLog())
        Assert.Equal("ERROR MSG: bad thing" & Environment.NewLine, ModuleLog("SAVE_AND_LOAD_SETTING"))
    End Sub

    <Fact>
    Public Sub WriteErrorToSystemMessageFile_AppendsMessages()
        Dim logger = NewLogger()

        logger.WriteErrorToSystemMessageFile("tblHistory", "load", "timeout", 12, 7)
        logger.WriteErrorToSystemMessageFile(errorMsg:="second")

        Dim doc As New XmlDocument()
        doc.Load(m_strDb & "SystemMessage.xml")
        Dim messages = doc.SelectNodes("/Messages/Message")
        Assert.Equal(2, messages.Count)
        Dim first = CType(messages(0), XmlElement)
        Assert.Equal("12", first.GetAttribute("Growth_Day"))
        Assert.Equal("7", first.GetAttribute("Controller_ID"))
        Assert.Equal("tblHistory", first.GetAttribute("Table_Name"))
        Assert.Equal("load", first.GetAttribute("Event_Message"))
        Assert.Equal("timeout", first.GetAttribute("Error_Message"))
        Assert.Equal("second", CType(messages(1), XmlElement).GetAttribute("Error_Message"))
    End Sub

    <Fact>
    Public Sub ClearArchiveFolder_RunsOnTheHundredthSizeCheck()
        Directory.CreateDirectory(m_strArchive)
        Dim oldFile = Path.Combine(m_strArchive, "old.Log")
        Dim recentFile = Path.Combine(m_strArchive, "recent.Log")
        File.WriteAllText(oldFile, "x")
        File.WriteAllText(recentFile, "x")
        File.SetLastWriteTime(oldFile, Date.Now.AddDays(-32))
        File.SetLastWriteTime(recentFile, Date.Now.AddDays(-30).AddHours(-23))

        ' The constructor makes the first size check, each write one more.
        Dim logger = NewLogger()
        logger.ActivateLogger = True
        For i = 1 To 98
            logger.WriteLoggerFile("line " & i)
        Next
        Assert.True(File.Exists(oldFile))

        logger.WriteLoggerFile("line 99")
        Assert.False(File.Exists(oldFile))
        Assert.True(File.Exists(recentFile))
    End Sub

    <Fact>
    Public Sub HundredthLineIsKeptBeforeAnyArchiveExists()
        Dim logger = NewLogger()
        logger.ActivateLogger = True
        For i = 1 To 100
            logger.WriteLoggerFile("line " & i)
        Next

        Dim text = MainLog()
        Assert.Contains("line 99" & Environment.NewLine, text)
        Assert.Contains("line 100" & Environment.NewLine, text)
    End Sub

    <Fact>
    Public Sub FullLogIsMovedToTheArchive()
        Dim logger = NewLogger(maxLength:=200)
        logger.ActivateLogger = True

        logger.WriteLoggerFile("after the move")

        Dim archived = Directory.GetFiles(m_strArchive)
        Assert.Single(archived)
        Assert.Contains("App Version", File.ReadAllText(archived(0)))
        Dim text = MainLog()
        Assert.Contains("App Version", text)
        Assert.EndsWith("after the move" & Environment.NewLine, text)
    End Sub
End Class
