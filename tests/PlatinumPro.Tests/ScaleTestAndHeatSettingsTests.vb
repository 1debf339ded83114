''' <summary>
''' The scale test of command 314, the temperature and timer settings and the temperature curve's
''' part of the shared settings grid, as the engine drives a table, on ControllerMemory.
''' </summary>
Public Class ScaleTestAndHeatSettingsTests

    <Fact>
    Public Sub TheScaleTestVer3ShowsEachScaleChannelOutsideThePROTypes()
        ' A Platinum Pro (none of the PRO types) with a scale card of 2 channels: one record a channel
        ' of device, weight, A/D, channel and status (12 bytes); nothing connected, both report OK.
        Dim data As Byte() = Enumerable.Range(0, 2).SelectMany(Function(c) BitConverter.GetBytes(Utilities.NOT_CONNECTED_IO).Concat(BitConverter.GetBytes(0.0F)) _
            .Concat(BitConverter.GetBytes(CUShort(0))).Concat({CByte(c), CByte(CardStatus.CardOK)})).ToArray()
        Dim objController As New ControllerMemory
        objController.Tables(314) = data
        Dim objTable As New ScaleTestVer3
        Dim objPrefs = InstallationTests.Installed(objTable, objController, 314, data.Length, 3, New cProgramConfigData(11))
        Dim objCards As New CardsConfigData
        objCards.CardsMap = New List(Of CardAttribute) From {New CardAttribute With {.CardKind = CARD_KIND.SCALE_CARD, .CardTotalChannels = 2}}
        objPrefs.Configurator.UpdateConfiguration(ConfigurationType.Hardware, objCards)
        objTable.InitializeTable(objPrefs)
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal({"LangKey_NONE LangKey_OK", "LangKey_NONE LangKey_OK"}, Enumerable.Range(0, 2).Select(Function(r) dg(r, 0) & " " & dg(r, 3)).ToArray())
    End Sub

    <Fact>
    Public Sub TheTempAndTimerSettingsSaveKeepsAStopFanThatIsNoLongerInTheFanList()
        ' Memory version 17: the attic stop fan (row 16) holds tunnel fan 2, which is not connected, so
        ' the grid shows -1 for it; the vent and curtain levels are a version 2 record.
        Dim objController As New ControllerMemory
        Dim objTable As New Sys_TempAndTimerSetting
        Dim objPrefs = InstallationTests.Installed(objTable, objController, 102, 0, 1, New cProgramConfigData(Memory_Version.VER17), InstallationTests.Devices(New Dictionary(Of Short, Short) From {{5, 2}, {6, 4}}))
        objPrefs.ControllerCommandsSet.Add(XElement.Parse("<Command_110><ID>110</ID><Size>0</Size><Version>2</Version></Command_110>"))
        objTable.InitializeTable(objPrefs)
        Dim objLevels = objTable.RelatedObjects.OfType(Of Sys_VentAndCurtainLevels).Single()
        Dim intFan As Integer = New DeviceID With {.GroupID = 5, .DeviceNumber = 1, .IOType = DeviceIOType.Relay}.v
        objLevels.AtticStopFanNew = intFan
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal(-1, CInt(dg(16, 1)))
        objTable.UpdateStruct(dg)
        Assert.Equal(intFan, objLevels.AtticStopFanNew)
    End Sub

    <Fact>
    Public Sub TheSharedGridSavesTheProportionalHeatersDiffBelowHeatAndResponseTime()
        ' Memory version 11, ventilation mode, proportional heat: the variable heaters (a version 3
        ' record) take the diffs above and below heat and the response time from the rows they show.
        Dim objController As New ControllerMemory
        Dim objTable As New Sys_TemperatureCurve
        Dim objPrefs = InstallationTests.Installed(objTable, objController, 101, 0, 1, New cProgramConfigData(11))
        objPrefs.ControllerCommandsSet.Add(XElement.Parse("<Command_166><ID>166</ID><Size>18</Size><Version>3</Version></Command_166>"))
        objTable.InitializeTable(objPrefs)
        objTable.VentMode = VentMode.Ventilation
        objTable.HeatMode = VarHeatMode.Proportional
        Dim dt As New DataTable
        dt.Columns.Add("key")
        dt.Columns.Add("value")
        dt.Rows.Add("SysPar_VarHeat_Proportional_DiffAboveHeat", "1.5")
        dt.Rows.Add("SysPar_VarHeat_Proportional_DiffBelowHeat", "2.5")
        dt.Rows.Add("SysPar_VarHeat_ResponseTime", "30")
        Dim dg As New datagridTable
        dg.Initialize(dt)
        objTable.UpdateStructFromDataTable(dg)
        Dim objHeaters = objTable.RelatedObjects.OfType(Of Sys_VariabletHeaters).Single()
        Assert.Equal({1.5F, 2.5F, 30.0F}, {objHeaters.DiffAboveHeat, objHeaters.DiffBelowHeat, CSng(objHeaters.ResponseTime)})

        ' Memory version 10 has no cycle heater; the same grid saves there too.
        Dim objOld As New Sys_TemperatureCurve
        Dim objOldPrefs = InstallationTests.Installed(objOld, New ControllerMemory, 101, 0, 1, New cProgramConfigData(10))
        objOldPrefs.ControllerCommandsSet.Add(XElement.Parse("<Command_166><ID>166</ID><Size>18</Size><Version>3</Version></Command_166>"))
        objOld.InitializeTable(objOldPrefs)
        objOld.VentMode = VentMode.Ventilation
        objOld.HeatMode = VarHeatMode.Proportional
        objOld.UpdateStructFromDataTable(dg)
        objHeaters = objOld.RelatedObjects.OfType(Of Sys_VariabletHeaters).Single()
        Assert.Equal({1.5F, 2.5F, 30.0F}, {objHeaters.DiffAboveHeat, objHeaters.DiffBelowHeat, CSng(objHeaters.ResponseTime)})
    End Sub

    ' A curve on a Platinum Pro of the given memory version and heat mode, with its radiant heaters
    ' (102) and variable heaters (166) of the given record versions.
    Private Shared Function Curve(intMemory As Integer, intRadiant As Integer, intVariable As Integer, mode As VarHeatMode) As Sys_TemperatureCurve
        Dim objTable As New Sys_TemperatureCurve
        Dim objProgram As New cProgramConfigData(intMemory)
        objProgram.HeatMode = mode
        Dim objPrefs = InstallationTests.Installed(objTable, New ControllerMemory, 101, 0, 1, objProgram)
        objPrefs.ControllerCommandsSet.Add(XElement.Parse(String.Format("<Command_102><ID>102</ID><Size>0</Size><Version>{0}</Version></Command_102>", intRadiant)))
        objPrefs.ControllerCommandsSet.Add(XElement.Parse(String.Format("<Command_166><ID>166</ID><Size>18</Size><Version>{0}</Version></Command_166>", intVariable)))
        objTable.InitializeTable(objPrefs)
        objTable.HeatMode = mode
        Return objTable
    End Function

    <Fact>
    Public Sub TheCurveGridShowsAndSavesTheTHIRows()
        ' Memory version 33, linear heat: the curve, cycle heater and radiant (version 2) rows, the
        ' two variable heater diffs (a version 2 record), then the four THI rows from row 17.
        Dim objTable = Curve(33, 2, 2, VarHeatMode.LINEAR)
        Dim objTHI = objTable.RelatedObjects.OfType(Of Sys_THI).Single()
        objTHI.Thi_RhSet_Ver33 = 70
        objTHI.MaxTempOffsetBelowRef_Ver33 = 3
        Dim dg = ClimateProgramTests.Grid(objTable)
        Assert.Equal({"70", "0", "0", "3"}, Enumerable.Range(17, 4).Select(Function(r) dg(r, 1).ToString).ToArray())
        dg(20, 1) = "4"
        objTable.UpdateStruct(dg)
        Assert.Equal({70.0F, 4.0F}, {CSng(objTHI.Thi_RhSet_Ver33), objTHI.MaxTempOffsetBelowRef_Ver33})

        ' Memory version 29, proportional heat, radiant heaters of version 1 (three rows): the three
        ' THI rows follow the three variable heater rows, from row 17 too.
        objTable = Curve(29, 1, 3, VarHeatMode.PROPORTIONAL)
        objTHI = objTable.RelatedObjects.OfType(Of Sys_THI).Single()
        objTHI.Thi_RhSet = 71
        objTHI.Max_TempOffset = 4
        objTable.UpdateStruct(ClimateProgramTests.Grid(objTable))
        Assert.Equal({71.0F, 4.0F}, {CSng(objTHI.Thi_RhSet), objTHI.Max_TempOffset})
    End Sub

    <Fact>
    Public Sub ALowOutputDiffRaisedPastTheHighOneRaisesItToo()
        ' Memory version 10: the variable heaters' low and high output diffs, 2 and 10, in the rows
        ' they show.
        Dim objTable = Curve(10, 1, 2, VarHeatMode.LINEAR)
        Dim objHeaters = objTable.RelatedObjects.OfType(Of Sys_VariabletHeaters).Single()
        objHeaters.LowOutputTemperatureDiff = 2
        objHeaters.HighOutputTemperatureDiff = 10
        Dim dt As New DataTable
        dt.Columns.Add("key")
        dt.Columns.Add("value")
        dt.Rows.Add("SysPar_VarHeat_LowOutputTemperatureDiff", "2")
        dt.Rows.Add("SysPar_VarHeat_HighOutputTemperatureDiff", "10")
        Assert.Equal("10", objTable.CheckValidation("3", 0, 1, dt).CheckValidationChanges.Rows(1)(1))
        Assert.Equal("12", objTable.CheckValidation("12", 0, 1, dt).CheckValidationChanges.Rows(1)(1))
    End Sub

    <Fact>
    Public Sub ACurveWhoseOwnSendFailsIsReportedAsFailed()
        ' Offline, with no folder for the controller's files, the curve's own send fails.
        Dim objTable As New Sys_TemperatureCurve
        Dim objPrefs = InstallationTests.Installed(objTable, New ControllerMemory, 101, 0, 1, New cProgramConfigData(11))
        objPrefs.IsOfflineMode = True
        objTable.InitializeTable(objPrefs)
        Dim strOldFolder As String = DalnoMex.modConsts.OfflineFolder
        DalnoMex.modConsts.OfflineFolder = Path.Combine(TestFolders.Root, "NoOffline") & "/"
        Try
            Assert.False(objTable.TransmitData(5, 0))
        Finally
            DalnoMex.modConsts.OfflineFolder = strOldFolder
        End Try
    End Sub
End Class
