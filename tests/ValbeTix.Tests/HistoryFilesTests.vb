Imports System.Data

''' <summary>
''' A house's history table files as the history read keeps them: saved after each read, loaded
''' and checked on the engine's start, and archived when found invalid.
''' </summary>
Public Class HistoryFilesTests

    Private Shared Function History(ByVal TableName As String, ByVal ParamArray RecordIndexes() As Integer) As DataTable
        Dim dtHistory As New DataTable(TableName)
        dtHistory.Columns.Add("GrowthDay", GetType(Integer))
        dtHistory.Columns.Add("RecordIndex", GetType(Integer))
        For Each intIndex As Integer In RecordIndexes
            dtHistory.Rows.Add(intIndex, intIndex)
        Next
        Return dtHistory
    End Function

    ''' <summary>
    ''' Record 999 is a record like any other; an invalid table is archived as it came, and the
    ''' saved table stays.
    ''' </summary>
    <Fact>
    Public Sub AHistoryPastRecord999IsSavedAndAnInvalidOneIsArchivedAsItCame()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "HistoryFilesTests", Guid.NewGuid.ToString)
        Dim objFiles As New clsMngIns_LoadedTableFilesData("Feed") With {.FilePath = strFolder}
        objFiles.SaveDataToFile(History("Feed", 998, 999, 1000))
        objFiles.SaveDataToFile(History("Feed", 1001, 0))

        Dim dtArchived As New DataTable
        dtArchived.ReadXml(Path.Combine(strFolder, "Feed.archived"))
        Assert.Equal(New Object() {1001, 0}, dtArchived.Rows.Cast(Of DataRow).Select(Function(r) r("RecordIndex")))
        Dim objLoaded As New clsMngIns_LoadedTableFilesData("Feed") With {.FilePath = strFolder}
        Assert.True(objLoaded.LoadAndValidateHistoryTableFiles())
        Assert.Equal(3, objLoaded.dtData.Rows.Count)
        Assert.Equal(1000, objLoaded.LastIndex)
    End Sub

    ''' <summary>
    ''' A file whose rows have no RecordIndex is archived on load, and the load says why.
    ''' </summary>
    <Fact>
    Public Sub AFileWithoutRecordIndexesIsArchivedOnLoadWithItsReason()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "HistoryFilesTests", Guid.NewGuid.ToString)
        Directory.CreateDirectory(strFolder)
        Dim dtHistory As DataTable = History("Water", 1, 2)
        dtHistory.Columns.Remove("RecordIndex")
        dtHistory.WriteXml(Path.Combine(strFolder, "Water.dat"), XmlWriteMode.WriteSchema)

        Dim objFiles As New clsMngIns_LoadedTableFilesData("Water") With {.FilePath = strFolder}
        Assert.False(objFiles.LoadAndValidateHistoryTableFiles())
        Assert.Contains("'Record Index' column is missing", objFiles.ErrorMsg)
        Dim dtArchived As New DataTable
        dtArchived.ReadXml(Path.Combine(strFolder, "Water.archived"))
        Assert.Equal(2, dtArchived.Rows.Count)
    End Sub
End Class
