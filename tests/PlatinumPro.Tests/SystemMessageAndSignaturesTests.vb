Public Class SystemMessageAndSignaturesTests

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
