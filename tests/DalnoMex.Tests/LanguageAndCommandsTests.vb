Public Class LanguageAndCommandsTests

    <Fact>
    Public Sub ShippedLanguageFile_GivesTextsByKey()
        TestFolders.Init()
        Dim texts As LanguageCollection = Utilities.Load_International_Msg(Lang.ENGLISH, Path.Combine(TestFolders.ShippedData, "LanguageFiles", "Language.txt"))
        Assert.Equal("On", texts(Utilities.LANG_KEY_ON_OFF(1)))
        Assert.Equal("Yes", texts(Utilities.LANG_KEY_YES_NO(1)))
        Assert.Equal("Manual", texts(Utilities.LANG_KEY_MODE(1)))
        Assert.Equal("", texts("NoSuchKey"))
        ' Keys are texts, not the numbers 1 to Count.
        Assert.True(texts.Contains(Utilities.LANG_KEY_ON_OFF(1)))
    End Sub

    <Fact>
    Public Sub LanguageColumns_FallBackToEnglishWhenEmpty_AndALaterKeyReplacesTheEarlier()
        Dim file As String = TestFolders.NewFile("alarms.txt",
            "Alarm_List_5" & vbTab & "High temperature" & vbTab & "Temperatura" & vbCrLf &
            "Alarm_List_6" & vbTab & "Low temperature" & vbTab & vbCrLf &
            "Alarm_List_7" & vbTab & "No Spanish column" & vbCrLf &
            "Alarm_List_5" & vbTab & "High temperature" & vbTab & "Temperatura alta" & vbCrLf)
        Dim spanish As LanguageCollection = Utilities.Load_International_Msg(Lang.SPANISH, file)
        Dim code As String = Utilities.GetAlarmMessage(773)
        Assert.Equal("Alarm_List_5||3", code)
        Assert.Equal("Temperatura alta", spanish(code.Split({Utilities.DELIM}, StringSplitOptions.None)(0)))
        Assert.Equal("Low temperature", spanish("Alarm_List_6"))
        Assert.Equal("", spanish("Alarm_List_7"))
        Assert.Equal("High temperature", spanish("Alarm_List_5", Lang.ENGLISH))
        Assert.Equal(3, spanish.Count)
        Assert.Equal(".....", Utilities.GetAlarmMessage(0))
        Assert.Equal("Alarm_List_0||2", Utilities.GetAlarmMessage(512))
        Assert.Equal(0, Utilities.Load_International_Msg(Lang.ENGLISH, TestFolders.NewFile("none.txt")).Count)
    End Sub

    <Fact>
    Public Sub ShippedCommandSet_GivesTableSizeAndVersion()
        TestFolders.Init()
        Dim saved As String = modConsts.DBFolder
        Try
            modConsts.DBFolder = Path.Combine(TestFolders.ShippedData, "DB") & "/"
            Dim commands As XElement = Utilities.GetControllerCommandsData(New XElement("CommandsSet"), ControllerType.PLATINUM_PRO, 0, 0, 0, 3)
            Dim version As Byte = 0, size As Short = 0
            Utilities.GetCommandData(93, version, size, commands)
            Assert.Equal({1, 4}, {CInt(version), CInt(size)})
            ' An unknown command leaves the values as they came in.
            Utilities.GetCommandData(999, version, size, commands)
            Assert.Equal({1, 4}, {CInt(version), CInt(size)})
        Finally
            modConsts.DBFolder = saved
        End Try
    End Sub

    <Fact>
    Public Sub CommandSetVersion_IsTheHighestNotAboveTheController()
        TestFolders.Init()
        Dim saved As String = modConsts.DBFolder
        Try
            modConsts.DBFolder = Path.Combine(TestFolders.Root, "cmds") & "/"
            Directory.CreateDirectory(modConsts.DBFolder)
            File.WriteAllText(modConsts.DBFolder & "ControllersCommands.DB",
                "<Root><PLATINUM_PRO><Version_03.01.00><Command_1><ID>1</ID><Size>10</Size><Version>1</Version></Command_1></Version_03.01.00>" &
                "<Version_03.02.05><Command_1><ID>1</ID><Size>20</Size><Version>2</Version></Command_1></Version_03.02.05>" &
                "<Version_04.00.00><Command_1><ID>1</ID><Size>30</Size><Version>3</Version></Command_1></Version_04.00.00></PLATINUM_PRO>" &
                "<AC2000_BROILER><Version_03.02><Command_1><ID>1</ID><Size>40</Size><Version>4</Version></Command_1></Version_03.02></AC2000_BROILER></Root>")
            Dim sizeOf = Function(type As ControllerType, major As Short, minor As Short, revision As Short) As Short
                             Dim v As Byte = 0, s As Short = -1
                             Utilities.GetCommandData(1, v, s, Utilities.GetControllerCommandsData(New XElement("CommandsSet"), type, major, minor, revision, 0))
                             Return s
                         End Function
            Assert.Equal(20S, sizeOf(ControllerType.PLATINUM_PRO, 3, 9, 0))
            Assert.Equal(10S, sizeOf(ControllerType.PLATINUM_PRO, 3, 2, 4))
            Assert.Equal(30S, sizeOf(ControllerType.PLATINUM_PRO, 7, 0, 0))
            ' AC2000 versions leave the revision out.
            Assert.Equal(40S, sizeOf(ControllerType.AC2000_BROILER, 3, 2, 99))
            ' Below every stored version nothing is selected.
            Assert.Equal(-1S, sizeOf(ControllerType.PLATINUM_PRO, 2, 0, 0))
        Finally
            modConsts.DBFolder = saved
        End Try
    End Sub
End Class
