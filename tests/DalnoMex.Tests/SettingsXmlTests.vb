Public Class SettingsXmlTests

    Private Shared Function Controller(house As Integer, major As Integer, minor As Integer) As ControllerInfo
        Dim info As New ControllerInfo(ControllerType.PLATINUM_PRO, CShort(major), CShort(minor), 5S)
        info.ControllerID = house
        Return info
    End Function

    <Fact>
    Public Sub SiteSettingFile_StoresControllersAndTheirTableData()
        Dim file As String = TestFolders.NewFile("site_settings.xml")
        Assert.True(Utilities.CreateControllerSettingXMLFile(file, "Farm 'North'"))
        Assert.True(Utilities.AddControllerToSettingFile(file, Controller(3, 1, 2)))
        Assert.True(Utilities.AddControllerToSettingFile(file, Controller(4, 1, 2)))
        ' Adding the same controller again replaces its entry.
        Assert.True(Utilities.AddControllerToSettingFile(file, Controller(3, 1, 2)))
        Assert.True(Utilities.WriteValueToDataTag("Alarms", 93, TableVersion.Ver_1, 4, "0A0B0C0D", file, Controller(3, 1, 2)))

        Dim houses As New List(Of Integer)
        Utilities.GetControllersListFromXMLSettingFile(file, houses)
        Assert.Equal({4, 3}, houses)
        Assert.Equal("Farm 'North'", XDocument.Load(file).Root.@Farm_Name)
        Assert.Equal("0A0B0C0D", Utilities.ReadDataTagValue(93, TableVersion.Ver_1, 4, {"PLATINUM_PRO", "3", "1", "2", "5"}, file, 0))
        Assert.Equal("ERROR: Incorrect Data", Utilities.ReadDataTagValue(93, TableVersion.Ver_1, 8, {"PLATINUM_PRO", "3", "1", "2", "5"}, file, 0))

        Dim house As Object = Nothing
        Assert.True(Utilities.LoadHouseSettingFromFile(file, 3, house))
        Dim err As DOWNLOAD_UPLOAD_SETTING_MESSAGES
        Assert.Equal("0A0B0C0D", Utilities.ReadDataTagValue(93, TableVersion.Ver_1, 4, house, err))
        Assert.Equal("", Utilities.ReadDataTagValue(93, TableVersion.Ver_2, 4, house, err))
        Assert.Equal(DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Ver_Mismatch, err)
        Assert.Equal("", Utilities.ReadDataTagValue(94, TableVersion.Ver_1, 4, house, err))
        Assert.Equal(DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Not_Found, err)
    End Sub

    <Fact>
    Public Sub LoadHouseSetting_ChecksTypeAndFirmware()
        Dim file As String = TestFolders.NewFile("site_check.xml")
        Utilities.CreateControllerSettingXMLFile(file, "Farm")
        Utilities.AddControllerToSettingFile(file, Controller(3, 1, 2))
        Dim house As Object = Nothing
        Dim err As DOWNLOAD_UPLOAD_SETTING_MESSAGES
        Dim src As String = "", target As String = ""

        Assert.True(Utilities.LoadHouseSettingFromFile(file, 3, house, Controller(9, 1, 2), err))
        Assert.Equal(DOWNLOAD_UPLOAD_SETTING_MESSAGES.None, err)
        Assert.False(Utilities.LoadHouseSettingFromFile(file, 3, house, Controller(9, 1, 3), err, src, target))
        Assert.Equal({"Controller_Ver_Mismatch", "1.2", "1.3"}, {err.ToString, src, target})
        Assert.False(Utilities.LoadHouseSettingFromFile(file, 8, house, Controller(9, 1, 2), err))
        Assert.False(Utilities.LoadHouseSettingFromFile(file & ".missing", 3, house, Controller(9, 1, 2), err))
        Assert.Equal(DOWNLOAD_UPLOAD_SETTING_MESSAGES.File_Not_Found, err)
    End Sub

    <Fact>
    Public Sub ObjectsRoundTripThroughXmlFiles()
        Dim name As String = TestFolders.NewFile("limits")
        Dim limits As New NumricMinMaxValueObject With {.MinValue = "-5", .MaxValue = "40", .Message = "range", .IsPreventUnitConversion = True}
        Utilities.SerializeObjectToXMLFile(GetType(NumricMinMaxValueObject), limits, name)
        Dim back As Object = Nothing
        Assert.True(Utilities.DeserializeXMLFileToObject(GetType(NumricMinMaxValueObject), back, name & ".xml"))
        Assert.Equal({"-5", "40", "range", "True"}, {back.MinValue, back.MaxValue, back.Message, CStr(back.IsPreventUnitConversion)})
        Assert.False(Utilities.DeserializeXMLFileToObject(GetType(NumricMinMaxValueObject), back, name & ".missing"))
        ' A file that fails to load is closed again, so it can be written over.
        File.WriteAllText(name & ".xml", "<broken")
        Assert.False(Utilities.DeserializeXMLFileToObject(GetType(NumricMinMaxValueObject), back, name & ".xml"))
        File.WriteAllText(name & ".xml", "")
    End Sub
End Class
