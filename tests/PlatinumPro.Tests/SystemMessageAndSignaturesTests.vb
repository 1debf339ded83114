Public Class SystemMessageAndSignaturesTests

    <Fact>
    Public Sub TheMessagesTheLoggerWroteAreShownOneARow()
        TestFolders.Init()
        Dim strFile = Path.Combine(DalnoMex.modConsts.DBFolder, "SystemMessage.xml")
        If File.Exists(strFile) Then File.Delete(strFile)
        Dim objLogger As New TeldaRo.cTeldaRo("pp.log", DalnoMex.modConsts.LogsFolder, DalnoMex.modConsts.LogsFolder, DalnoMex.modConsts.DBFolder, "1.0", 30)
        objLogger.WriteErrorToSystemMessageFile("TableName_Setup", "Setup read", "timeout", 12, 3)
        objLogger.WriteErrorToSystemMessageFile("TableName_Password", "Password sent", "", 13, 4)

        Dim objTable As New SystemMessage
        Assert.Equal(2, objTable.GetNumberOfMessageInSystemMessageFile())
        objTable.CopyDataFromXmlFileToStructure()
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)

        Assert.Equal(New String() {"1", "12", "3", "TableName_Setup", "Setup read", "timeout"},
                     {0, 2, 3, 4, 5, 6}.Select(Function(c) dg(0, c).ToString).ToArray())
        Assert.Equal("Password sent", dg(1, 5).ToString)
        Assert.Equal("2", dg(1, 0).ToString)
    End Sub

    <Fact>
    Public Sub TheMenuSignaturesAreReadByteForByte()
        Dim objController As New ControllerMemory
        objController.Tables(267) = New Byte() {7, 0, 255, 42}
        Dim objTable As New PlatinumTablesSignatures
        objTable.TableSize = 0
        objTable.InitializeTable(Preferences(objController, "PlatinumTablesSignatures", 267, 4))

        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        ' The engine looks up the signature of command c at Data(c + 1), so byte c of the table
        ' (0-based) lands there.
        Assert.Equal(New Byte() {0, 7, 0, 255, 42}, objTable.Data)
    End Sub
End Class
