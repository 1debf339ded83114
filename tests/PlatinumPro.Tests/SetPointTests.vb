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
