Public Class VelvonoDBTests

    <Fact>
    Public Sub TablesAreCreatedFilledUpdatedAndQueried_AndKeptInTheFile()
        Dim folder As String = TestFolders.NewFile("velvonodb")
        Directory.CreateDirectory(folder)
        Using db As New cVelvonoDB(folder, "collect.xml")
            Assert.False(db.DBExist())
            Assert.True(db.CreateTable("Houses", New List(Of String) From {"House", "Name", "State"}))
            Assert.True(db.InsertData("Houses", "1", "North", "idle"))
            Assert.True(db.InsertData("Houses", "2", "South", "idle"))
            Assert.True(db.UpdateTable("Houses", New List(Of String) From {"State"}, New List(Of String) From {"collecting"}, "House = '2'"))
            Assert.True(db.DBExist())
        End Using

        Using reopened As New cVelvonoDB(folder, "collect.xml")
            Dim found As DataTable = Nothing
            Assert.True(reopened.QueryTable("Houses", New List(Of String) From {"Name", "State"}, "State = 'collecting'", found))
            Assert.Equal(1, found.Rows.Count)
            Assert.Equal({"South", "collecting"}, {CStr(found.Rows(0)("Name")), CStr(found.Rows(0)("State"))})
            Assert.Equal(2, reopened.GetTable("Houses").Rows.Count)
            Assert.Equal(New List(Of String) From {"Houses"}, reopened.GetDBTablesNames())
            Assert.Equal(New List(Of Object) From {"South"}, reopened.GetOneColumnDataFromTable("Houses", "Name", 0, 0, True, "State = 'collecting'"))
            Assert.True(reopened.DeleteTable("Houses"))
        End Using
        ' The deleted table stays deleted in the file.
        Using again As New cVelvonoDB(folder, "collect.xml")
            Assert.Empty(again.GetDBTablesNames())
        End Using
    End Sub

    <Fact>
    Public Sub MissingTablesAndUnmatchedCriteria_ReturnFalse()
        Dim folder As String = TestFolders.NewFile("velvonodb_err")
        Directory.CreateDirectory(folder)
        Using db As New cVelvonoDB(folder, "err.xml")
            Assert.False(db.InsertData("Nope", "1"))
            Assert.Null(db.GetTable("Nope"))
            db.CreateTable("T", New List(Of String) From {"A"})
            Assert.False(db.UpdateTable("T", New List(Of String) From {"A"}, New List(Of String) From {"x"}, "A = 'none'"))
            ' More values than columns fails the insert.
            Assert.False(db.InsertData("T", "1", "2"))
            Dim found As DataTable = Nothing
            Assert.False(db.QueryTable("T", New List(Of String) From {"A"}, "A = 'none'", found))
            Assert.Equal(0, found.Rows.Count)
        End Using
    End Sub
End Class
