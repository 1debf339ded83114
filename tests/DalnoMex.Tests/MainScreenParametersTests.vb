Public Class MainScreenParametersTests

    Private Shared ReadOnly ShippedFile As String = Path.Combine(TestFolders.ShippedData, "LanguageFiles", "LanguageMainScreen.CSV")

    <Fact>
    Public Sub ShippedFile_LoadsDefinitions_AndKeepsLiveValuesPerController()
        TestFolders.Init()
        Dim mgr As New clsMainScreenParametersManager(ShippedFile, Lang.ENGLISH)
        mgr.LoadControllerType(New ControllerInfo(ControllerType.PLATINUM_PRO, 3, 2, 5))

        mgr.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, 23.5, 1)
        mgr.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, 19, 2)

        Assert.Equal(23.5, mgr.GetItemValueByKey(MainScreenParametersKeys.Average_Temperature, 1))
        Assert.Equal(19, mgr.GetItemValueByKey(MainScreenParametersKeys.Average_Temperature, 2))
        Assert.Equal("", mgr.GetItemValueByKey(MainScreenParametersKeys.Average_Temperature, 3))
        Assert.Equal("Average Temperature", mgr.GetItemNameByKey(MainScreenParametersKeys.Average_Temperature, Lang.ENGLISH))
        Assert.Equal("UT_Temperature", mgr.GetItemUnitTypeByKey(MainScreenParametersKeys.Average_Temperature))
        Assert.Equal("Sensor", mgr.ItemCategory(MainScreenParametersKeys.Average_Temperature))
        Assert.True(mgr.IsFastMainScreenParameter(MainScreenParametersKeys.Average_Temperature))
        Assert.False(mgr.IsFastMainScreenParameter(MainScreenParametersKeys.Tunnel_Temperature))
        Assert.Contains(MainScreenParametersKeys.Heaters, mgr.DisplayedItemsKeys)
        ' Section marker rows are not relevant, so they are never displayed.
        Assert.DoesNotContain(MainScreenParametersKeys.SENSORS_START, mgr.DisplayedItemsKeys)
    End Sub

    <Fact>
    Public Sub Relevance_FollowsControllerTypeAndVersionRules()
        Dim header As String = String.Join(vbTab, {"KEY", "ENGLISH", "SPANISH", "POLISH", "CHINESE", "HEBREW", "RUSSIAN", "PORTUGUESE", "JAPANESE", "KOREAN", "ROMANIAN",
                                                   "ParameterRelevent", "ParameterTable", "RelevantScreen", "Category", "Position", "Title", "Icon", "ShortKeyName", "UnitType"})
        Dim row = Function(key As String, spanish As String, relevance As String) String.Join(vbTab, {key, key & " en", spanish, "", "", "", "", "", "", "", "", relevance, "#", "", "Status", "1", "", "", key, "UT_Number"})
        Dim file As String = TestFolders.NewFile("relevance.csv", String.Join(vbCrLf, {header,
            row("Alarm", "Alarma", "[AC;PLATINUM_PRO],[xx;5.2]"),
            row("Growth_Day", "", "[PLATINUM_PRO],[5.2.1]"),
            row("Siren", "", "[ALL_P],[]"),
            row("Stage", "", "#"),
            row("Mode", "", "[PLATINUM_PRO;NoSuchType],[9.0;xx]"),
            row("NotAKey", "", "[ALL],[xx]")}))

        Dim exact As New clsMainScreenParametersManager(file, Lang.SPANISH)
        exact.LoadControllerType(New ControllerInfo(ControllerType.PLATINUM_PRO, 5, 3, 2))
        ' 5.3.2 passes "5.2" (minor at least 2) but fails "5.2.1" (a given revision must match).
        Assert.True(exact.ItemRelevant(MainScreenParametersKeys.Alarm))
        Assert.False(exact.ItemRelevant(MainScreenParametersKeys.Growth_Day))
        Assert.True(exact.ItemRelevant(MainScreenParametersKeys.Siren))
        Assert.False(exact.ItemRelevant(MainScreenParametersKeys.Stage))
        ' An unknown type token is skipped, not judged as the token before it.
        Assert.False(exact.ItemRelevant(MainScreenParametersKeys.Mode))
        ' A row whose key is no MainScreenParametersKeys name is skipped.
        Assert.Equal(-1, exact.GetItemIndex(MainScreenParametersKeys.Cycle))
        ' Names come from the language column; an empty one falls back to English.
        Assert.Equal("Alarma", exact.GetItemNameByKey(MainScreenParametersKeys.Alarm, Lang.SPANISH))
        Assert.Equal("Siren en", exact.GetItemNameByKey(MainScreenParametersKeys.Siren, Lang.SPANISH))

        Dim older As New clsMainScreenParametersManager(file, Lang.ENGLISH)
        older.LoadControllerType(New ControllerInfo(ControllerType.PLATINUM_PRO, 5, 1, 0))
        Assert.False(older.ItemRelevant(MainScreenParametersKeys.Alarm))
        ' A newer major version passes whatever its minor number.
        Dim newer As New clsMainScreenParametersManager(file, Lang.ENGLISH)
        newer.LoadControllerType(New ControllerInfo(ControllerType.PLATINUM_PRO, 6, 0, 0))
        Assert.True(newer.ItemRelevant(MainScreenParametersKeys.Alarm))

        Dim ac As New clsMainScreenParametersManager(file, Lang.ENGLISH)
        ac.LoadControllerType(New ControllerInfo(ControllerType.AC2000_BROILER, 1, 0, 0))
        Assert.True(ac.ItemRelevant(MainScreenParametersKeys.Alarm))
        Assert.False(ac.ItemRelevant(MainScreenParametersKeys.Siren))
        ' Loading another controller brings back what the first one hid.
        ac.LoadControllerType(New ControllerInfo(ControllerType.PLATINUM_PRO, 5, 3, 2))
        Assert.True(ac.ItemRelevant(MainScreenParametersKeys.Siren))
    End Sub

    <Fact>
    Public Sub MissingFile_LeavesTheListsEmpty()
        Dim mgr As New clsMainScreenParametersManager(TestFolders.NewFile("absent.csv"), Lang.ENGLISH)
        Assert.Equal(-1, mgr.GetItemIndex(MainScreenParametersKeys.Alarm))
        Assert.Equal("", mgr.GetItemValueByKey(MainScreenParametersKeys.Alarm, 1))
    End Sub
End Class
