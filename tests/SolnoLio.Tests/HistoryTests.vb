Public Class HistoryTests

    Private Shared Function Preferences(ByVal objController As ControllerMemory) As TablesPreferencesInitiator
        Dim objPrefs As New TablesPreferencesInitiator(objController)
        objPrefs.EventManager = New clsEventsManager
        Return objPrefs
    End Function

    ''' <summary>
    ''' Heater records of 8 Low/High pairs (minutes); record n holds Low_1 = 60 * n.
    ''' </summary>
    Private Shared Function HeaterRecords(ByVal Count As Integer) As Byte()
        Dim lstBytes As New List(Of Byte)
        For n As Integer = 1 To Count
            For j As Integer = 0 To 7
                lstBytes.AddRange(BitConverter.GetBytes(CShort(If(j = 0, 60 * n, 0))))
                lstBytes.AddRange(BitConverter.GetBytes(CShort(0)))
            Next
        Next
        Return lstBytes.ToArray()
    End Function

    <Fact>
    Public Sub HistoryBlocksAreReadQueuedAndSavedAsRows()
        Dim objController As New ControllerMemory With {.ProtocolBlockSize = 64}
        Dim objHistory As New PlatinumHistoryHeaters()
        objHistory.TableCmd = 40
        objController.Tables(40) = HeaterRecords(3)
        Dim dtSaved As DataTable = Nothing
        objHistory.InitializeTable(Preferences(objController))
        objHistory.SaveHistoryTableDatabaseFunction = Sub(dt) dtSaved = dt
        objHistory.PrepareForRead(3, 1)
        objHistory.StartReadProcess()

        Dim intBlocks As Integer = 0
        While Not objHistory.DoneReadProcess()
            Assert.True(objHistory.ReadData(5))
            objHistory.ProcessReceivedBlockOfData()
            intBlocks += 1
        End While
        objHistory.DequeueData()

        ' 32-byte records, two to a 64-byte block: blocks at 0 and 64, then the end.
        Assert.Equal(New String() {"read 40 64@0", "read 40 32@64"}, objController.Requests.ToArray())
        Assert.Equal(3, intBlocks)
        Assert.NotNull(dtSaved)
        Assert.Equal(New String() {"1", "2", "3"}, dtSaved.AsEnumerable().Select(Function(r) r("GrowthDay").ToString).ToArray())
        Assert.Equal(FromNumToTimeText(120), dtSaved.Rows(1)("Low_1").ToString)
        Assert.True(objHistory.DoneSavingData())
    End Sub

    <Fact>
    Public Sub SingleHeaterHistoryIsSavedInItsLowColumns()
        Dim objController As New ControllerMemory
        Dim objHistory As New PlatinumHistoryHeaters("Heaters", False)
        objHistory.TableCmd = 40
        objController.Tables(40) = HeaterRecords(2)
        Dim dtSaved As DataTable = Nothing
        objHistory.InitializeTable(Preferences(objController))
        objHistory.SaveHistoryTableDatabaseFunction = Sub(dt) dtSaved = dt
        objHistory.PrepareForRead(2, 1)
        objHistory.StartReadProcess()
        While Not objHistory.DoneReadProcess()
            Assert.True(objHistory.ReadData(5))
            objHistory.ProcessReceivedBlockOfData()
        End While
        objHistory.DequeueData()

        Assert.Equal(2, dtSaved.Rows.Count)
        Assert.Equal(FromNumToTimeText(60), dtSaved.Rows(0)("Low_1").ToString)
        Assert.False(dtSaved.Columns.Contains("High_1"))
    End Sub

    Private Shared Function FromNumToTimeText(ByVal Minutes As Short) As String
        Return Utilities.FromNumToTime(Minutes).ToString
    End Function

    <Fact>
    Public Sub NothingIsReadWhenThePCHasEveryRecord()
        Dim objController As New ControllerMemory
        Dim objHistory As New PlatinumHistoryHeaters()
        objHistory.TableCmd = 40
        objHistory.InitializeTable(Preferences(objController))
        objHistory.PrepareForRead(3, 4)
        objHistory.StartReadProcess()

        Assert.True(objHistory.ReadData(5))

        Assert.True(objHistory.DoneReadProcess())
        Assert.Empty(objController.Requests)
    End Sub

    <Fact>
    Public Sub ThePropertyTableGivesTheSignaturesAndTheControllerIndex()
        Dim objController As New ControllerMemory
        Dim objProperty As New HistoryPropertyBaseTable()
        objProperty.TableCmd = 150
        Dim lstBytes As New List(Of Byte)
        lstBytes.AddRange(BitConverter.GetBytes(0UI))
        lstBytes.AddRange(BitConverter.GetBytes(&H4A2B6C3DUI))
        lstBytes.AddRange(BitConverter.GetBytes(42UI))
        objController.Tables(150) = lstBytes.ToArray()
        Dim objPrefs = Preferences(objController)
        objPrefs.ControllerCommandsSet = XElement.Parse("<Version_1><Command_150><ID>150</ID><Size>12</Size><Version>1</Version></Command_150></Version_1>")
        objProperty.InitializeTable(objPrefs)

        Assert.True(objProperty.ReadData(5))
        objProperty.CopyData(DataDirection.DATA_TO_PC)

        Assert.Equal(42L, objProperty.CurrentControllerTableIndex)
        Assert.Equal("EMPTY", objProperty.GetSignature(SignatureType.DATABASE_SIGNATURE))
        Assert.NotEqual("EMPTY", objProperty.GetSignature(SignatureType.TABLE_SIGNATURE))
    End Sub

End Class
