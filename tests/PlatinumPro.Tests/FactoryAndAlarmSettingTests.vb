Public Class TableFactoryTests

    <Fact>
    Public Sub AMenuKeyGivesItsTableByControllerTypeAndMemoryVersion()
        TestFolders.Init()
        Dim objFactory As New PlatinumProTableFactory(DalnoMex.ControllerType.cBroiler2006, 24)
        Assert.IsType(Of StaticPressure_Precision)(objFactory.CreateTable("control", "Static Pressure"))
        Assert.IsType(Of AlarmSettingNew)(objFactory.CreateTable("Management", "Alarm Setting"))
        Assert.IsType(Of FeedInventoryNew)(objFactory.CreateTable("MANAGEMENT", "Feed Inventory"))
        Assert.IsType(Of Sys_NewFeedInventory)(objFactory.CreateTable("set point", "FeedInventory"))
        Assert.IsType(Of VentAndCurtainLevelsBro)(objFactory.CreateTable("device", "Vent And Curtain Levels"))
        ' An unknown screen, or one whose case differs from the registered name, gives nothing.
        Assert.Null(objFactory.CreateTable("control", "static pressure"))

        Assert.IsType(Of Sys_FeedInventory)(New PlatinumProTableFactory(DalnoMex.ControllerType.cBroiler2006, 3).CreateTable("set point", "FeedInventory"))
        Assert.IsType(Of VentAndCurtainLevelsLayers)(New PlatinumProTableFactory(DalnoMex.ControllerType.cLayer202V2, 24).CreateTable("device", "Vent And Curtain Levels"))
    End Sub
End Class

Public Class AlarmSettingNewTests

    Private Shared Function Record(intType As Integer, sngValue As Single, shtTitle As Short, shtIsDisplay As Short) As Byte()
        Return BitConverter.GetBytes(intType).Concat(BitConverter.GetBytes(0)).Concat(BitConverter.GetBytes(sngValue)) _
            .Concat(BitConverter.GetBytes(shtTitle)).Concat(BitConverter.GetBytes(shtIsDisplay)).ToArray()
    End Function

    ''' <summary>
    ''' Memory version 18 (version 5 records, not layers): a weight item, a header that takes no
    ''' grid row, a plain item and a hidden item that takes no row; the edited plain item goes back.
    ''' </summary>
    <Fact>
    Public Sub TheShownItemsGoToTheGridAndTheEditedValueIsSentBack()
        Dim objController As New ControllerMemory
        Dim data As Byte() = Record(EnumAlarmSettingTableVer5.CO2Setpoint, 12, 0, 1).Concat(Record(0, 0, 1, 1)) _
            .Concat(Record(EnumAlarmSettingTableVer5.GLOBAL_DELAY, 7, 0, 1)).Concat(Record(EnumAlarmSettingTableVer5.ALARM_REMINDER, 5, 0, 0)).ToArray()
        objController.Tables(59) = data
        Dim objTable As New AlarmSettingNew
        objTable.MemoryVersion = 18
        objTable.InitializeTable(Preferences(objController, "AlarmSetting", 59, data.Length))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("12", dg(0, 1).ToString)
        Assert.Equal("7", dg(1, 1).ToString)

        dg(1, 1) = "9"
        objTable.UpdateStruct(dg)
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(5))
        Dim sent As Byte() = objController.Tables(59)
        Assert.Equal(data.Length, sent.Length)
        Assert.Equal(12.0F, BitConverter.ToSingle(sent, 8))
        Assert.Equal(9.0F, BitConverter.ToSingle(sent, 40))
    End Sub

    ''' <summary>
    ''' Memory version 11 (version 2 records): a quantity shows with one decimal, and a cell that does
    ''' not convert on save aborts the send.
    ''' </summary>
    <Fact>
    Public Sub AQuantityShowsOneDecimalAndAnUnreadableCellAbortsTheSend()
        Dim objController As New ControllerMemory
        Dim data As Byte() = Record(EnumAlarmSetting.MAX_QTY_SETPOINT, 12.34, 0, 1).Concat(Record(EnumAlarmSetting.GLOBAL_DELAY, 7, 0, 1)).ToArray()
        objController.Tables(59) = data
        Dim objTable As New AlarmSettingNew
        objTable.MemoryVersion = 11
        objTable.InitializeTable(Preferences(objController, "AlarmSetting", 59, data.Length))
        objTable.TableSize = data.Length
        Assert.True(objTable.ReadData(5))
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Assert.Equal("12.3", dg(0, 1).ToString)

        dg(1, 1) = "x"
        Dim blnAbort As Boolean
        objTable.UpdateStruct(dg, blnAbort)
        Assert.True(blnAbort)
    End Sub
End Class
