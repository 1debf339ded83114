Public Class GridHelpersTests

    Private Shared Function Groups() As Dictionary(Of String, GroupDataForDisplay)
        Dim fans As New GroupDataForDisplay With {.GroupKeyName = "Fans", .GroupID = 2, .GroupMaxDevices = 2}
        fans.GroupAvialableNumbersForConnect.AddRange({1S, 2S})
        Dim heaters As New GroupDataForDisplay With {.GroupKeyName = "Heaters", .GroupID = 3, .GroupMaxDevices = 3}
        heaters.GroupAvialableNumbersForConnect.AddRange({1S, 2S, 3S})
        Return New Dictionary(Of String, GroupDataForDisplay) From {{"Fans", fans}, {"Heaters", heaters}}
    End Function

    <Fact>
    Public Sub ChannelsTakeTheNextFreeNumberOfTheirGroup_AndGiveItBack()
        Dim helper As New clsDeviceTablesUIHelper(Groups(), DeviceIOType.Relay, -1, 1, 4)
        Assert.Equal(1S, helper.AssignChannelAndGetNextDeviceNumber(1, "Fans", 0))
        Assert.Equal(2S, helper.AssignChannelAndGetNextDeviceNumber(2, "Fans", 1))
        ' The group is full now.
        Assert.Equal(-2S, helper.AssignChannelAndGetNextDeviceNumber(3, "Fans", 2))
        ' Choosing the same group again for one of its channels changes nothing.
        Assert.Equal(-1S, helper.AssignChannelAndGetNextDeviceNumber(2, "Fans", 1))
        ' Moving channel 2 to heaters frees fan number 2.
        Assert.Equal(1S, helper.AssignChannelAndGetNextDeviceNumber(2, "Heaters", 1))
        Assert.Equal(2S, helper.GetGroupNextAvailableDeviceNumber("Fans"))

        ' The device ID packs group, zero-based number and IO type.
        Dim id As New DeviceID With {.v = helper.SelectedDeviceIDByChannel(2)}
        Assert.Equal({3, 0, CInt(DeviceIOType.Relay)}, {CInt(id.GroupID), CInt(id.DeviceNumber), CInt(id.IOType)})
        Assert.Equal(id.v, id.DeviceID)
        Assert.Equal(New SortedSet(Of Short)({3S, 4S}), helper.GetUnAssignChannels())
        Assert.True(helper.UnAssignChannel(1))
        Assert.False(helper.UnAssignChannel(1))
        Assert.Equal(1S, helper.GetGroupNextAvailableDeviceNumber("Fans"))
        ' A freed number can be typed in for another channel of its group.
        Assert.Equal(2S, helper.AssignChannelAndGetNextDeviceNumber(1, "Heaters", 0))
        Assert.True(helper.UnAssignChannel(2))
        Assert.Equal(-1S, helper.ReplaceChannelDeviceNumber(1, "1"))
    End Sub

    <Fact>
    Public Sub DeviceGroupLists_AssignedBackToThemselves_KeepTheirGroups()
        Dim map As New DevicesGroup
        map.OutputDevicesGroupMap.Add(New DeviceGroupDefinition With {.GroupID = 2, .MaxDevicesForGroup = 4})
        map.InoutDevicesGroupMap.Add(New DeviceGroupDefinition With {.GroupID = 3, .MaxDevicesForGroup = 2})
        Dim outputs = map.OutputDevicesGroupMap
        outputs(0) = New DeviceGroupDefinition With {.GroupID = 2, .MaxDevicesForGroup = 5}
        map.OutputDevicesGroupMap = outputs
        map.InoutDevicesGroupMap = map.InoutDevicesGroupMap
        Assert.Equal({5, 2}, {CInt(map.OutputDevicesGroupMap.Single.MaxDevicesForGroup), CInt(map.InoutDevicesGroupMap.Single.MaxDevicesForGroup)})
    End Sub

    <Fact>
    Public Sub GridTableValuesAreFoundByKey()
        Dim dt As New DataTable
        dt.Columns.Add("key")
        dt.Columns.Add("value")
        dt.Rows.Add("Temp", "")
        dt.Rows.Add("O'Hara", "")
        Dim grid As New datagridTable
        grid.Initialize(dt)
        grid.AddData(21.5F, 0, 1)
        grid(1, 1) = "x"
        Assert.Equal("21.5", Utilities.GetValueFromGridByName(grid, "Temp"))
        Assert.Equal("x", Utilities.GetValueFromGridByName(grid, "O'Hara"))
        Assert.Equal("none", Utilities.GetValueFromGridByName(grid, "Missing", DefaultValue:="none"))
        Assert.Equal(1, Utilities.GetRowNumFromGridByName(grid, "O'Hara"))
    End Sub

    <Fact>
    Public Sub GridDisplay_FormatsLargeNumbersWhole_AndMakesItsCaption()
        Dim dt As New DataTable
        dt.Columns.Add("value")
        dt.Rows.Add("123456789")
        Dim grid As New System.Windows.Forms.DataGridView
        grid.Columns.Add("value", "value")
        grid.Rows.Add("123456789")
        Dim format As New datagridFormat
        format.Initialize(dt)
        Dim display As New datagridDisplay(grid, Nothing, format)
        display.CellFormat(0, 0) = "{0:0}"
        Assert.Equal("123456789", grid.Rows(0).Cells(0).Value)
        ' Without a caption label, Initialize makes one in the font asked for.
        display.Initialize("Arial", 12, System.Drawing.FontStyle.Bold)
        Assert.Equal(12.0F, display.TheCaption.Font.Size)
    End Sub
End Class
