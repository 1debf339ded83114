''' <summary>
''' Mirrors Visual Basic's DateDiff and returns dateTwo minus dateOne in whole units, so a later
''' dateTwo gives a positive count. Hour, minute, second, day and week intervals measure the elapsed
''' span and truncate it toward zero. Month, quarter and year intervals compare only calendar
''' fields. Any interval value outside the enum returns 0.
''' </summary>
Public Module Simulate

    Public Function DateDiff(ByVal intervalType As DateInterval, ByVal dateOne As Date, ByVal dateTwo As Date) As Long
        Select Case intervalType
            Case DateInterval.Day, DateInterval.DayOfYear
                ' Truncation rather than rounding: 1.9 days gives 1 and -1.9 days gives -1. Day
                ' and DayOfYear share this count.
                Return CLng(Math.Truncate((dateTwo - dateOne).TotalDays))
            Case DateInterval.Hour
                Return CLng(Math.Truncate((dateTwo - dateOne).TotalHours))
            Case DateInterval.Minute
                Return CLng(Math.Truncate((dateTwo - dateOne).TotalMinutes))
            Case DateInterval.Month
                ' Only year and month fields count, so from the last day of one month to the first
                ' day of the next is 1, and days within the same month give 0.
                Return (dateTwo.Year - dateOne.Year) * 12 + (dateTwo.Month - dateOne.Month)
            Case DateInterval.Quarter
                ' Math.Ceiling of month divided by 3 maps months 1-3 to quarter 1 and 4-6 to 2;
                ' for example, May gives 5 / 3 = 1.67, which becomes 2.
                Dim quarterOne As Long = CLng(Math.Ceiling(dateOne.Month / 3))
                Dim quarterTwo As Long = CLng(Math.Ceiling(dateTwo.Month / 3))
                Return 4 * (dateTwo.Year - dateOne.Year) + quarterTwo - quarterOne
            Case DateInterval.Second
                Return CLng(Math.Truncate((dateTwo - dateOne).TotalSeconds))
            Case DateInterval.Weekday
                ' Weekday yields whole elapsed weeks: 13 days gives 1.
                Return CLng(Math.Truncate((dateTwo - dateOne).TotalDays / 7))
            Case DateInterval.WeekOfYear
                Dim weekStartOne As Date = dateOne
                Dim weekStartTwo As Date = dateTwo
                ' Both dates are walked back to the current culture's first day of the week, so
                ' WeekOfYear counts week boundaries crossed rather than elapsed days.
                Do While weekStartTwo.DayOfWeek <> System.Globalization.DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek
                    weekStartTwo = weekStartTwo.AddDays(-1)
                Loop
                Do While weekStartOne.DayOfWeek <> System.Globalization.DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek
                    weekStartOne = weekStartOne.AddDays(-1)
                Loop
                Return CLng(Math.Truncate((weekStartTwo - weekStartOne).TotalDays / 7))
            Case DateInterval.Year
                Return dateTwo.Year - dateOne.Year
            Case Else
                Return 0
        End Select
    End Function

    Public Enum DateInterval As Integer
        Day = 0
        DayOfYear = 1
        Hour = 2
        Minute = 3
        Month = 4
        Quarter = 5
        Second = 6
        Weekday = 7
        WeekOfYear = 8
        Year = 9
    End Enum

End Module
