''' <summary>
''' A Platinum's warning table, read when its main screen raises the warning flag, as the main
''' screen thread asks for it; the controller here is its offline files.
''' </summary>
Public Class WarningCheckTests

    <Fact>
    Public Sub AFailedWarningTableReadGivesNoWarningAndIsTriedAgain()
        config_set = New Config
        Dim strOldFolder As String = modConsts.OfflineFolder
        modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "ValbeTixOffline" & Guid.NewGuid().ToString("N")) & "\"
        Try
            Directory.CreateDirectory(modConsts.OfflineFolder & "0")
            ' The main screen's block with every byte 1, so its warning flag is set.
            File.WriteAllText(modConsts.OfflineFolder & "0\261_data.hex", String.Concat(Enumerable.Repeat("01", 4096)))
            Dim objController As New cControl_PlatinumPro(Nothing)
            objController.SetWorkMode(True, False)
            objController.TablesPreferencesInitiatorObj.ControllerCommandsSet = Xml.Linq.XElement.Parse("<Version_1><Command_261><ID>261</ID><Size>4096</Size><Version>1013</Version></Command_261></Version_1>")
            objController.CreateMainScreenObject()
            objController.InitMainScreenTableData()
            objController.ReadAndDisplayMainScreenData(Nothing, Lang.ENGLISH)

            Assert.Null(objController.CheckWarning())
            File.WriteAllText(modConsts.OfflineFolder & "0\319_data.hex", "0001")
            Assert.NotNull(objController.CheckWarning())
        Finally
            Directory.Delete(modConsts.OfflineFolder, True)
            modConsts.OfflineFolder = strOldFolder
        End Try
    End Sub
End Class
