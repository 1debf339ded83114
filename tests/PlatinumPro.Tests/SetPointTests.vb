Public Class SetPointTests

    <Fact>
    Public Sub TheTimerSettingsAreReadAndWrittenRecordByRecord()
        Dim objController As New ControllerMemory
        ' Five Off/On records; record 0 is sent along but not shown.
        Dim records As Short() = {0, 0, 10, 20, 11, 21, 12, 22, 13, 23}
        objController.Tables(244) = records.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        Dim objTable As New TimerSettings
        objTable.TableSize = 0
        objTable.InitializeTable(Preferences(objController, "TimerSettings", 244, 20))
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal(New String() {"1 20 10", "2 21 11", "3 22 12", "4 23 13"},
                     Enumerable.Range(0, 4).Select(Function(r) String.Join(" ", dg(r, 0), dg(r, 1), dg(r, 2))).ToArray())

        dg(2, 1) = "30"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        records(7) = 30
        Assert.Equal(records.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray(), objController.Tables(244))
    End Sub
End Class

Public Class InstallationTests

    ''' <summary>
    ''' House dimensions: the three lengths are shown as read (metric) and the fourth row is the
    ''' trapezoid's area worked out from them; the edited height goes back, the area row not.
    ''' </summary>
    <Fact>
    Public Sub TheHouseAreaFollowsItsDimensions()
        Dim objController As New ControllerMemory
        objController.Tables(67) = {100.0F, 80.0F, 12.0F, 0.0F}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        Dim objTable As New HouseDimensions
        objTable.InitializeTable(Preferences(objController, "HouseDimensions", 67, 16))
        objTable.TableSize = 16
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal(1080.0, CDbl(dg(3, 1)))

        dg(2, 1) = "10"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Assert.Equal(10.0F, BitConverter.ToSingle(objController.Tables(67), 8))
        Assert.Equal(0.0F, BitConverter.ToSingle(objController.Tables(67), 12))
    End Sub
End Class
