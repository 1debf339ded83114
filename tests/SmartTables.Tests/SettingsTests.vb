Imports Smart_Tables

Public Class SettingsTests

    ''' <summary>
    ''' A house with natural ventilation allowed and no extended devices or analog outputs: the grid
    ''' holds the eleven natural ventilation rows, which UpdateStruct reads back in the same order.
    ''' </summary>
    <Fact>
    Public Sub SettingsGoToTheGridAndBackToTheController()
        Dim objController As New ControllerMemory
        objController.Tables(26) = New Byte(599) {}
        Dim objSettings As New Settings
        objSettings.InitializeTable(objController.Preferences())
        objSettings.SmartType = SmartType.Controller_Smart_8C
        objSettings.Allow_Natural = YES_NO.Yes
        objSettings.AnalogOutputsFunctions = New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.NONE, Analog_Outputs.NONE, Analog_Outputs.NONE})
        Assert.True(objSettings.ReadData(5))
        objSettings.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        dg.AddColumns(2)
        objSettings.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal(11, dg.TheDataTable.Rows.Count)
        Assert.All(dg.TheDataTable.Rows.Cast(Of DataRow), Sub(r) Assert.False(IsDBNull(r(1))))

        dg(0, 1) = 12 ' natural ventilation from day
        objSettings.UpdateStruct(dg)
        objSettings.CopyData(DataDirection.WriteToDevice)
        Assert.True(objSettings.TransmitData(5))

        Dim sent As Byte() = objController.Tables(26)
        Assert.Equal(1, sent.Count(Function(b) b <> 0))
        Assert.Equal(12, sent.Max())
    End Sub

End Class
