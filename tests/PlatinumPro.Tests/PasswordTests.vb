<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Password (command 18): owner, users 1 to 5 and visitor as seven Shorts, shown masked by the
''' current PasswordLevel.
''' </summary>
Public Class PasswordTests
    Private ReadOnly m_objController As New ControllerMemory

    Private Shared Function Bytes(ParamArray values() As Short) As Byte()
        Return values.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    ''' <summary>
    ''' Reads the passwords owner 1234, users 1111, 0, 3333, 0, 5555 and visitor 0.
    ''' </summary>
    Private Function ReadPasswords(enumLevel As PasswordLevel, Optional strRow1 As String = "UsersPaswwords_1", Optional strRow2 As String = "UsersPaswwords_2") As Password
        m_objController.Tables(18) = Bytes(1234, 1111, 0, 3333, 0, 5555, 0)
        Dim objTable As New Password
        objTable.TableSize = 0
        objTable.InitializeTable(Preferences(m_objController, "Password", 18, 14, "OwnerPassword",
                                             strRow1, strRow2, "UsersPaswwords_3",
                                             "UsersPaswwords_4", "UsersPaswwords_5", "VisitorPassword"))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        objTable.CurrentUserPassword = enumLevel
        Return objTable
    End Function

    Private Shared Function Grid(objTable As Password) As datagridTable
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Return dg
    End Function

    <Fact>
    Public Sub TheOwnerSeesEveryPasswordMaskedAndAUserOnlyHisOwn()
        Dim objOwner = ReadPasswords(PasswordLevel.OWNER)
        Assert.Equal(1234S, objOwner.MasterPassword)
        Assert.Equal(5555S, objOwner.UserPassword(5))

        Dim dg = Grid(objOwner)
        Assert.Equal(7, dg.TheDataTable.Rows.Count)
        Assert.Equal(New String() {"****", "****", "- - - - - - - - - -", "****", "- - - - - - - - - -", "****", "- - - - - - - - - -"},
                     Enumerable.Range(0, 7).Select(Function(r) dg(r, 1).ToString).ToArray())

        Dim dgUser = Grid(ReadPasswords(PasswordLevel.USER3))
        Assert.Equal(1, dgUser.TheDataTable.Rows.Count)
        Assert.Equal("3333", dgUser(0, 1).ToString)

        Dim dgHidden = Grid(ReadPasswords(PasswordLevel.Hidden_mode))
        Assert.Equal("", dgHidden(0, 1).ToString)
    End Sub

    <Fact>
    Public Sub AMaskedCellIsSentBackUnchangedDashesClearAndATypedNumberReplaces()
        Dim objTable = ReadPasswords(PasswordLevel.OWNER)
        Dim dg = Grid(objTable)
        dg(2, 1) = "2222"
        dg(3, 1) = "- - - - - - - - - -"

        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))

        Assert.Equal(Bytes(1234, 1111, 2222, 0, 0, 5555, 0), m_objController.Tables(18))
    End Sub

    <Fact>
    Public Sub AMaskedUserKeepsHisOwnPasswordWhenTheMetadataShowsTheUsersInAnotherOrder()
        ' User 2 (no password) is shown on row 1 and user 1 (masked) on row 2.
        Dim objTable = ReadPasswords(PasswordLevel.OWNER, "UsersPaswwords_2", "UsersPaswwords_1")
        objTable.UpdateStruct(Grid(objTable))
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))

        Assert.Equal(Bytes(1234, 1111, 0, 3333, 0, 5555, 0), m_objController.Tables(18))
    End Sub

    <Fact>
    Public Sub TheOwnerMayNotEnterAShortPasswordButAUserMay()
        Dim objOwner = ReadPasswords(PasswordLevel.OWNER)
        Dim dgOwner = Grid(objOwner)
        Dim objRejected = objOwner.CheckValidation("500", 1, 1, dgOwner.TheDataTable)
        Assert.Equal(CheckValidErrorCodes.Check_Valid_ERR_22_MinMax, objRejected.ErrorCode)
        Assert.Equal("****", objRejected.CheckValidationChanges.Rows(1)(1).ToString)

        Dim objCleared = objOwner.CheckValidation("0", 1, 1, dgOwner.TheDataTable)
        Assert.Equal(CheckValidErrorCodes.Check_Valid_OK, objCleared.ErrorCode)
        Assert.Equal("- - - - - - - - - -", objCleared.CheckValidationChanges.Rows(1)(1).ToString)

        Dim objUser = ReadPasswords(PasswordLevel.USER1)
        Dim objAccepted = objUser.CheckValidation("500", 0, 1, Grid(objUser).TheDataTable)
        Assert.Equal(CheckValidErrorCodes.Check_Valid_OK, objAccepted.ErrorCode)
        Assert.Equal(1, objUser.GetMinMaxValue(0, 1, Nothing, Nothing).MinValue)
        Assert.Equal(0, objOwner.GetMinMaxValue(0, 1, Nothing, Nothing).MinValue)
    End Sub
End Class
