Imports Velvono.Interfaces

''' <summary>
''' The set point and alarm setting tables through the engine by their menus (BC_3010_MenuList.json),
''' grid rows and command sizes, on the controller stand-in of Farm.vb.
''' </summary>
Public Class SetPointEngineTests
    Implements IClassFixture(Of Farm)

    Private ReadOnly m_farm As Farm

    Public Sub New(farm As Farm)
        m_farm = farm
    End Sub

    Private Function Read(menu As Integer) As DataTable
        Return m_farm.Read(menu).Tables("Data")
    End Function

    Private Shared Function Rows(table As DataTable, columns As Integer) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", Enumerable.Range(0, columns).Select(Function(c) r(c).ToString))).ToArray()
    End Function

    Private Shared Function Shorts(ParamArray values() As Short) As Byte()
        Return values.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    <Fact>
    Public Sub TheTimerSettingsShowOnBeforeOffAndSaveTheEditedRecord()
        ' Five Off/On records; record 0 is sent along but not shown.
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "244.bin"), Shorts(0, 0, 10, 20, 11, 21, 12, 22, 13, 23))
        Dim data As DataTable = Read(244)
        Assert.Equal({"1 20 10", "2 21 11", "3 22 12", "4 23 13"}, Rows(data, 3))

        data.Rows(2)(1) = "30"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(244, data.DataSet))
        Assert.Equal(Shorts(0, 0, 10, 20, 11, 21, 12, 30, 13, 23), m_farm.Table(244))
        Assert.Equal("3 30 12", Rows(Read(244), 3)(2))
    End Sub

    Private Shared Function AlarmRecord(type As EnumAlarmSetting, value As Single, title As modConsts.DEVICE_TITLE, display As Short) As Byte()
        Return BitConverter.GetBytes(CInt(type)).Concat(BitConverter.GetBytes(0)).Concat(BitConverter.GetBytes(value)) _
            .Concat(Shorts(CShort(title), display)).ToArray()
    End Function

    <Fact>
    Public Sub TheAlarmSettingShowsTheDisplayedItemsAndSavesTheEditedOne()
        ' Memory version 11 (16-byte records): a header that takes no row, the global delay, a hidden
        ' reminder that takes no row but goes back in place, and the low temperature limit; the
        ' advanced alarm mode (114) off.
        Dim records = Function(delay As Single) AlarmRecord(EnumAlarmSetting.HEADEAR_SENSOR_ALARM, 0, modConsts.DEVICE_TITLE.HEADER, 1) _
            .Concat(AlarmRecord(EnumAlarmSetting.GLOBAL_DELAY, delay, modConsts.DEVICE_TITLE.TYPE, 1)) _
            .Concat(AlarmRecord(EnumAlarmSetting.ALARM_REMINDER, 5, modConsts.DEVICE_TITLE.TYPE, 0)) _
            .Concat(AlarmRecord(EnumAlarmSetting.SENS_LOW_TEMP_LIMIT, 3, modConsts.DEVICE_TITLE.TYPE, 1)).ToArray()
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "114.bin"), New Byte(0) {})
        File.WriteAllBytes(Path.Combine(m_farm.Unit, "59.bin"), records(7))
        Dim data As DataTable = Read(59)
        Assert.Equal({"7", "3"}, data.Rows.Cast(Of DataRow).Take(2).Select(Function(r) r(1).ToString).ToArray())
        ' The site checks an edited cell on its copy of the table, whose first column names each
        ' row's field: a number goes into the changes, and what is not a number gives way to the
        ' last number taken.
        Dim site As DataSet = data.DataSet.Copy()
        site.Tables("Data").Rows(0)(0) = "Alarmset_GlobalAlarmDelay"
        Dim check = Function(value As String) m_farm.Engine.CheckValidition(New CheckValidationCallArguments("test", 1, 59, value, 0, 1, site, 1)).CheckValidationChanges.Rows(0)(1).ToString
        Assert.Equal("9", check("9"))
        Assert.Equal("9", check("x"))
        ' The first overflow day raises the last one, two rows down, only when it is later.
        site.Tables("Data").Rows(0)(0) = "Alarmset_Advanced_FirstDayCurveForOverflow"
        site.Tables("Data").Rows(2)(1) = "25"
        Assert.Equal("25", m_farm.Engine.CheckValidition(New CheckValidationCallArguments("test", 1, 59, "9", 0, 1, site, 1)).CheckValidationChanges.Rows(2)(1).ToString)

        data.Rows(0)(1) = "9"
        Assert.Equal(eRNBLResult.API_SUCCESS, m_farm.Save(59, data.DataSet))
        Assert.Equal(records(9), m_farm.Table(59))
        Assert.Equal("9", Read(59).Rows(0)(1).ToString)
    End Sub
End Class
