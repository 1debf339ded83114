Public Class LoggingTests

    Private Shared Function ReadShared(p As String) As String
        Using fs As New FileStream(p, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            Using r As New StreamReader(fs)
                Return r.ReadToEnd()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub ErrorsAndLogLines_GoThroughTheLoggerToItsFiles()
        TestFolders.Init()
        Utilities.WriteErrorToFile("ModA", "FuncB", 7, 0, "something failed")
        Utilities.WriteLoggerFile("ModA", "FuncC", 0, 0, "plain line", 0, True)
        ' Lines of tables 2 and 121 are dropped even when forced.
        Utilities.WriteLoggerFile("ModA", "FuncC", 0, 2, "table two line", 0, True)
        Utilities.WriteErrorToSystemMessageFile("Tbl", "Event happened", "Err text", 12, 3)

        Dim log As String = ReadShared(modConsts.LogsFolder & "DalnoMexTests.Log")
        Assert.Contains("ERROR MSG: [Date: ", log)
        Assert.Contains(",[Module: ModA],,[Function: FuncB],,[House: 7],,[something failed],", log)
        Assert.Contains(",[Module: ModA],[Function: FuncC], plain line", log)
        Assert.DoesNotContain("table two line", log)

        Dim msg As XElement = XDocument.Load(modConsts.DBFolder & "SystemMessage.xml").Root.Elements("Message").Last()
        Assert.Equal("Tbl", msg.@Table_Name)
        Assert.Equal("Err text", msg.@Error_Message)
        Assert.Equal("12", msg.@Growth_Day)
    End Sub

    <Fact>
    Public Sub PerformanceLog_WritesBothCsvFilesThroughLog4net()
        TestFolders.Init()
        Utilities.InitPerformanceLogger(True)
        Dim t0 As New Date(2026, 1, 2, 3, 4, 5, 250)
        Utilities.WriteSystemLoadingActionToPerformanceLog("LoadSite", t0, t0.AddMilliseconds(1500))
        Utilities.WriteSystemLoadingActionToPerformanceLog("LoadFarm", t0.AddHours(12), t0.AddHours(12).AddSeconds(1))
        ' Menu "0" is complete on its first call.
        Utilities.WriteToPerformanceLog("0", "12")
        ' Menu "45" waits for the UI receipt, start and delivery times; the first size given stays.
        Utilities.WriteToPerformanceLog("45", "100", "10:00:00")
        Utilities.WriteToPerformanceLog("45", "999", Nothing, "10:00:01")
        Dim before As String = ReadShared(modConsts.LogsFolder & "PerformanceActivityLog.csv")
        Assert.DoesNotContain(",45,", before)
        Utilities.WriteToPerformanceLog("45", Nothing, Nothing, Nothing, Nothing, Nothing, "10:00:03")

        Dim loading As String = ReadShared(modConsts.LogsFolder & "SystemLoadingPerformanceActivityLog.csv")
        Assert.Contains("Action Name, Action Start Time, Action End Time, Total Time", loading)
        Assert.Contains("LoadSite,03:04:05.250,03:04:06.750,00:00:01.5000000", loading)
        ' Afternoon times are on the 24-hour clock.
        Assert.Contains("LoadFarm,15:04:05.250,15:04:06.250,", loading)
        Dim perf As String = ReadShared(modConsts.LogsFolder & "PerformanceActivityLog.csv")
        Assert.StartsWith("Date, MenuID, CommandSizeInByte", perf)
        Assert.Contains(",0,12,,,,,,0,", perf)
        Assert.Contains(",45,100,10:00:00,10:00:01,,,10:00:03,0,00:00:03", perf)
    End Sub
End Class
