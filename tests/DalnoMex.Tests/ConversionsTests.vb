Public Class ConversionsTests

    <Fact>
    Public Sub UnitConversions_ForDisplay()
        Assert.Equal("100.0", Utilities.TempToView(TempUnits.F, TempUnits.C, 212))
        Assert.Equal("212.0", Utilities.TempToView(TempUnits.C, TempUnits.F, 100))
        ' Marker values are shown, not converted; a Celsius zero stays 0 unless asked for 32.
        Assert.Equal({"- - -", "N/A", "0.0", "32.0"}, {Utilities.TempToView(TempUnits.C, TempUnits.F, 10000), Utilities.TempToView(TempUnits.F, TempUnits.C, 10100),
                                                       Utilities.TempToView(TempUnits.C, TempUnits.F, 0), Utilities.TempToView(TempUnits.C, TempUnits.F, 0, True)})
        Assert.Equal("22.03", Utilities.WeightToView(WeightUnits.KG, WeightUnits.LB, 10))
        Assert.Equal("10", Utilities.WeightToView(WeightUnits.KG, WeightUnits.KG, 10.4, True))
        Assert.Equal(1000.0F, Utilities.CapacityToView(CapcityUnits.M3H, CapcityUnits.CFM, 1699), 2)
        ' A pressure already in the wanted unit is shown as it is.
        Assert.Equal(2.5F, Utilities.PsiToView(LengthUnits.METERIC, LengthUnits.METERIC, 2.5F))
        Assert.Equal("22.4", Utilities.WindSpeedView(SpeedUnits.KM_H, SpeedUnits.MILE_H, 36))
        Assert.Equal("1968", Utilities.WindSpeedView(SpeedUnits.METER_SEC, SpeedUnits.FEET_MIN, 10))
    End Sub

    <Fact>
    Public Sub TimeTextAndNumbers_ConvertBothWays()
        Assert.Equal("01:15", Utilities.FromNumToTime(75S))
        Assert.Equal("25:00", Utilities.FromNumToTime(CObj(1500)))
        Assert.Equal(90L, Utilities.FromTimeToNum("01:30"))
        Assert.Equal(90.5F, Utilities.FromTimeHHMMSS_ToNum("01:30:30"))
        Assert.Equal("01:30:30", Utilities.FromNumToTime_sec(90.5F))
        ' Seconds-based clock text used by the irrigation and platinum tables.
        Assert.Equal({"01:02", "01:02:05", "62:05", "120:00"}, {Utilities.FromSecondsToHHMM(3725), Utilities.FromSecondsToHHMMSS(3725), Utilities.FromSecondsToMM99SS59(3725), Utilities.FromSecondsToHH99MM59(432000)})
        Assert.Equal({3720, 3725, 45045}, {Utilities.FromTimeHHMMToNum("01:02"), Utilities.FromTimeMMSSToNum("62:05"), Utilities.FromTimeHHMMSS_ToNumNew(Utilities.FromNumToTimesecNew(45045))})
        ' Eight typed digits are no time, so the old value comes back.
        Dim typed As Object = "12345678", old As Object = "01:00:00"
        Assert.Equal("01:00:00", Utilities.Check_Time_HH_MM_SS(typed, old))
        ' A one-digit hour is padded to two digits.
        typed = "12345"
        Assert.Equal("01:23:45", Utilities.Check_Time_HH_MM_SS(typed, old))
    End Sub

    <Fact>
    Public Sub PackedDates_ConvertBothWays_AndBadDosDatesGiveTheFallback()
        Assert.Equal(New Date(2024, 3, 15), Utilities.FromIntToDate(12399S))
        Assert.Equal(12399S, Utilities.Convert_Date_To_Unsign(New Date(2024, 3, 15)))
        Assert.Equal(New Date(2024, 3, 15), Utilities.FromIntToDate_DosFormat(CUShort(22639)))
        Assert.Equal(22639S, Utilities.Convert_Date_To_DOS(New Date(2024, 3, 15)))
        Assert.Equal(1900, Utilities.FromIntToDate_DosFormat(CUShort(22528)).ToLocalTime.Year)
        ' 31 April 2024 is no date either.
        Assert.Equal(1900, Utilities.FromIntToDate_DosFormat(CUShort((44 << 9) + (4 << 5) + 31)).ToLocalTime.Year)
        Assert.Equal({CShort(-56), CShort(0)}, {Utilities.UnSign_to_Sign_Byte(200), Utilities.UnSign_to_Sign_Byte(0)})
        Assert.Equal({200, 65535}, {Utilities.Sign_to_Unsign_Byte(-56S), Utilities.Sign_to_Unsign_Int(-1S)})
        Assert.Equal(32768, Utilities.Sign_to_Unsign_Int(Short.MinValue))
    End Sub

    <Fact>
    Public Sub RowCounters_ReturnTheOldValueAndStepTheVariable()
        Dim row As Integer = 4
        Dim col As Short = 7
        Dim first As Integer = row.increase
        Dim colFirst As Short = col.increase
        Dim shared16 As Short = 1
        Assert.Equal({4, 5, 7, 8}, {first, row, CInt(colFirst), CInt(col)})
        Assert.Equal(5, Utilities.GetIncrementValue(row))
        Assert.Equal(6, row)
        Assert.Equal(1S, Utilities.increase(shared16))
        Assert.Equal(0S, Utilities.decrease(shared16, 1S) - 2S)
        Assert.Equal(1S, shared16)
    End Sub
End Class
