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

    ''' <summary>
    ''' A variable fan on analog output 1, a floor heater and sync fan 1, listed under the names the
    ''' grid writer tests: their rows are read back by UpdateStruct, which tests the same outputs and
    ''' devices under its own names.
    ''' </summary>
    <Fact>
    Public Sub DeviceRowsAreReadBackUnderTheReadersNames()
        Dim objController As New ControllerMemory
        objController.Tables(26) = New Byte(599) {}
        Dim objSettings As New Settings
        objSettings.InitializeTable(objController.Preferences())
        objSettings.SmartType = SmartType.Controller_Smart_8C
        objSettings.Allow_Natural = YES_NO.No
        objSettings.VarFanBy = VAR_FAN_BY.Speed
        objSettings.SmartCurve = Smart_Curve.Three_Set_Points_No_KFactor
        objSettings.AnalogOutputsFunctions = New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.VAR_FAN_BY_SPEED, Analog_Outputs.NONE, Analog_Outputs.NONE})
        objSettings.Devices = New SortedList(Of SmartExtendedRelay, Short) From {{SmartExtendedRelay.FLOOR_HEAT, 1}, {SmartExtendedRelay.SYNC_FAN1, 1}}
        Assert.True(objSettings.ReadData(5))
        objSettings.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        dg.AddColumns(2)
        objSettings.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        ' Variable fan: six values and four min/max pairs; floor heat: three; sync fan: four.
        Assert.Equal(21, dg.TheDataTable.Rows.Count)

        dg(13, 1) = 5 ' variable fan, last max speed
        dg(16, 1) = 3 ' floor heat sensor
        dg(20, 1) = 9 ' sync fan 1 from day
        objSettings.UpdateStruct(dg)
        objSettings.CopyData(DataDirection.WriteToDevice)
        Assert.True(objSettings.TransmitData(5))

        Assert.Equal(New Byte() {3, 5, 9}, objController.Tables(26).Where(Function(b) b <> 0).OrderBy(Function(b) b).ToArray())
    End Sub

    ''' <summary>
    ''' A floor heater's rows, under the names the engine writes in column 0: an on value above its
    ''' maximum is refused and leaves the off value below it as it was, one within range pushes it;
    ''' a natural ventilation time is taken as typed.
    ''' </summary>
    <Fact>
    Public Sub ARefusedHeatOnValueMovesNoOtherRowAndNaturalTimesAreTaken()
        Dim objController As New ControllerMemory
        objController.Tables(26) = New Byte(599) {}
        Dim objSettings As New Settings
        objSettings.InitializeTable(objController.Preferences())
        objSettings.SmartType = SmartType.Controller_Smart_8C
        objSettings.AnalogOutputsFunctions = New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.NONE, Analog_Outputs.NONE, Analog_Outputs.NONE})
        objSettings.Devices = New SortedList(Of SmartExtendedRelay, Short) From {{SmartExtendedRelay.FLOOR_HEAT, 1}}
        Assert.True(objSettings.ReadData(5))
        objSettings.CopyData(DataDirection.ReadFromDevice)
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        dg.AddColumns(2)
        objSettings.SetRowsAndColsNum()
        objSettings.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        dg(0, 0) = "SetFloorHeatTempOn"
        dg(1, 0) = "SetFloorHeatTempOff"
        dg(2, 0) = "SetNaturalFromTime"

        Dim objOn = objSettings.CheckValidation("15", 0, 1, dg.TheDataTable)
        Assert.NotEqual(0, objOn.ErrorCode)
        Assert.Equal(dg.TheDataTable.Rows(1)(1), objOn.CheckValidationChanges.Rows(1)(1))
        ' An on value within range at or above the off value pushes the off value 0.2 above it.
        Assert.Equal(5.2, Val(objSettings.CheckValidation("5", 0, 1, dg.TheDataTable).CheckValidationChanges.Rows(1)(1)))
        Assert.Equal(0, objSettings.CheckValidation("06:00", 2, 1, dg.TheDataTable).ErrorCode)
    End Sub

End Class
