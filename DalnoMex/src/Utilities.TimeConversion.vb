' Reads a record's public fields by reflection to build DataTable columns and to hand back one
' field value per call. It also looks values up by key in two-column tables, narrows lists of
' version table names by a two-character version field, and builds error rows. The rest converts
' between minutes, seconds, packed DOS date-time numbers and clock or date text.
' AddColumnsFromRecordMembersToDataTable lays columns out in field order, and
' GetNextValueFromRecord walks the same fields, keeping its place only in the caller's ByRef
' LastReturnedFields string and NextIndexToReturn counter. The seconds converters in the last
' region all route through SecondsToClockText and ClockTextToSeconds.
Imports System.Reflection
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization
Imports log4net.Core

Partial Public Class Utilities

    ''' <summary>
    ''' Each call returns the next value not yet recorded in LastReturnedFields, a comma-separated
    ''' list of tokens: a primitive field's token is its name, and an array element's token is the
    ''' array name plus the counter value before the step. For example, with NextIndexToReturn at -1
    ''' and a three-element array Arr, successive calls return Arr(0), Arr(1) and Arr(2), adding
    ''' "Arr-1,", "Arr0," and "Arr1,", after which the counter is back at -1.
    ''' </summary>
    Public Shared Function GetNextValueFromRecord(objRecord As Object, ByRef LastReturnedFields As String, ByRef NextIndexToReturn As Integer, ByRef valName As String) As Object
        Dim objRet As Object = Nothing
        Dim AddToLast As String = ""

        For Each member As MemberInfo In objRecord.GetType.GetFields
            ' valName is overwritten on every pass, so on return it names the field whose value
            ' came back, or the last field when Nothing is returned.
            valName = member.Name
            If (CType(member, FieldInfo).FieldType.IsPrimitive()) Then
                AddToLast = member.Name & ","
                objRet = CType(member, FieldInfo).GetValue(objRecord)
            ElseIf CType(member, FieldInfo).FieldType.IsArray Then

                ' Wrapping both sides in commas keeps a token from matching the tail of a longer
                ' one, so "Day0," does not match inside "GrowthDay0,".
                If Not ("," & LastReturnedFields).Contains("," & member.Name & NextIndexToReturn.ToString & ",") Then
                    Dim arr
                    arr = CType(member, FieldInfo).GetValue(objRecord)
                    ' The counter is stepped before the read, so it always holds the index of the
                    ' element just returned and the stop test is one short of the length.
                    If NextIndexToReturn < arr.length - 1 Then
                        NextIndexToReturn += 1
                        objRet = arr(NextIndexToReturn)
                        ' The recorded token carries the index before the step, matching the check
                        ' above on the next call.
                        AddToLast = member.Name & (NextIndexToReturn - 1).ToString & ","
                        If NextIndexToReturn + 1 = arr.length Then
                            ' One counter serves all arrays; resetting it after the last element
                            ' lets the next array start from its element 0.
                            NextIndexToReturn = -1
                        End If
                    End If
                End If
            End If
            ' An empty AddToLast always matches the leading comma, so a first field that is
            ' neither primitive nor array is passed over; otherwise AddToLast and objRet carry
            ' over from the field before.
            If Not ("," & LastReturnedFields).Contains("," & AddToLast) Then
                LastReturnedFields &= AddToLast
                Return objRet
            End If
        Next
        ' Reached once every field's token is already in the list.
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds columns in the same field order the record is walked in, recursing into arrays of
    ''' structures so that each nested field gets its own prefixed column.
    ''' </summary>
    Public Shared Sub AddColumnsFromRecordMembersToDataTable(objRecord As Object, ByRef EmptyDataTable As DataTable, Optional NestedTypeName As String = "")
        Dim newColumnName As String = ""
        Dim newCol As DataColumn
        For Each member As MemberInfo In objRecord.GetType.GetFields
            If (CType(member, FieldInfo).FieldType.IsPrimitive()) Then
                newColumnName = If(NestedTypeName <> "", NestedTypeName & "_", "") & member.Name

                ' The exact-name tests see the prefixed name, so a nested "Temp_1_RecordIndex"
                ' becomes a String column, while any name containing "day" in any case keeps the
                ' field's own type.
                If newColumnName <> "GrowthDay" And newColumnName <> "RecordIndex" And newColumnName.ToLower() <> "day" And newColumnName.ToLower.Contains("day") = False Then
                    newCol = New DataColumn(newColumnName, Type.GetType("System.String"))
                Else
                    newCol = New DataColumn(newColumnName, CType(member, FieldInfo).FieldType)
                End If
                ' Adding a column name that already exists in the table throws, so two fields that
                ' produce the same prefixed name stop the build.
                EmptyDataTable.Columns.Add(newCol)
            ElseIf CType(member, FieldInfo).FieldType.IsArray Then
                Dim arr
                arr = CType(member, FieldInfo).GetValue(objRecord)
                Dim arr_start As Object

                ' The first element decides the layout, so the array needs at least one element.
                ' Structure elements are expanded into their own fields with a 1-based prefix,
                ' e.g. "Temp_1_Max"; other elements, numbers too, get one String column each, e.g.
                ' "Names_3".
                arr_start = arr(0)
                ' Enums, Decimal, DateTime and other non-primitive value types take this branch
                ' and are expanded by their public fields.
                If arr_start.GetType.IsValueType AndAlso Not arr_start.GetType.IsPrimitive Then
                    For i As Integer = 0 To arr.length - 1
                        newColumnName = member.Name & "_" & (i + 1).ToString
                        ' The prefix here is only the array's name and index; an outer
                        ' NestedTypeName is not carried into it.
                        AddColumnsFromRecordMembersToDataTable(arr(i), EmptyDataTable, newColumnName)
                    Next
                Else
                    For i As Integer = 0 To arr.length - 1
                        ' Arrays of primitives or reference types keep the outer prefix, e.g.
                        ' "Temp_1_Names_2" inside a nested record.
                        newColumnName = If(NestedTypeName <> "", NestedTypeName & "_", "") & member.Name & "_" & (i + 1).ToString
                        newCol = New DataColumn(newColumnName, Type.GetType("System.String"))
                        EmptyDataTable.Columns.Add(newCol)
                    Next
                End If
            End If
        Next
        ' objRecord is passed by value, so this clears only the local copy, not the caller's
        ' reference.
        objRecord = Nothing
    End Sub

    ''' <summary>
    ''' Looks up rows whose "key" column equals param_name and returns column 1 of the match chosen
    ''' by param_index, or DefaultValue when nothing matches.
    ''' </summary>
    Public Shared Function GetValueFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0, Optional DefaultValue As Object = Nothing) As Object
        Dim obj_return As Object = Nothing
        ' Doubling single quotes keeps a name such as "O'Brien" a literal in the filter
        ' expression; a Nothing name is looked up as an empty key.
        Dim rows = dg_table.TheDataTable.Select(String.Format("key = '{0}'", If(param_name, "").Replace("'", "''")))
        If rows.Length = 0 Then
            obj_return = DefaultValue
        Else
            ' A param_index at or beyond the number of matches throws rather than returning
            ' DefaultValue.
            obj_return = rows(param_index)(1)
        End If
        Return obj_return
    End Function

    ''' <summary>
    ''' Same lookup as the datagridTable overload, run directly on a DataTable that has a "key"
    ''' column and the value in column 1.
    ''' </summary>
    Public Shared Function GetValueFromGridByName(dt_table As DataTable, param_name As String, Optional param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0, Optional DefaultValue As Object = Nothing) As Object
        Dim obj_return As Object = Nothing
        Dim rows = dt_table.Select(String.Format("key = '{0}'", If(param_name, "").Replace("'", "''")))
        If rows.Length = 0 Then
            obj_return = DefaultValue
        Else
            obj_return = rows(param_index)(1)
        End If
        Return obj_return
    End Function

    ''' <summary>
    ''' Returns the position in the table's Rows of the first row whose key matches, as an Integer
    ''' inside Object, or DefaultValue when none does.
    ''' </summary>
    Public Shared Function GetRowNumFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0, Optional DefaultValue As Object = Nothing) As Object
        Dim obj_return As Object = Nothing
        Dim rows() = dg_table.TheDataTable.Select(String.Format("key = '{0}'", If(param_name, "").Replace("'", "''")))
        If rows.Length = 0 Then
            obj_return = DefaultValue
        Else
            obj_return = dg_table.TheDataTable.Rows.IndexOf(rows(0))
        End If
        Return obj_return
    End Function

    ''' <remarks>The list will return just the values which matches the version part's value given</remarks>
    Public Shared Function GetLastVersionPart(version_part As VersionPart, version_part_value As Short, ByRef controller_exist_versions_tables As List(Of String), Optional get_last As Boolean = False) As Short
        ' part_index is where the two-character field for version_part starts in each name; Val
        ' reads it as a number, and a non-numeric field reads as 0.
        Dim tbl_name As String
        Dim new_tables As List(Of String) = New List(Of String)
        Dim res As Short = version_part_value
        Dim part_index As Short = VersionPartIndex(version_part)

        ' With get_last the list needs at least one name; its last name gives the result and
        ' becomes the only name left.
        If get_last Then
            tbl_name = controller_exist_versions_tables(controller_exist_versions_tables.Count - 1)
            res = CType(Val(tbl_name.Substring(part_index, 2)), Short)
            new_tables.Add(controller_exist_versions_tables(controller_exist_versions_tables.Count - 1))
            controller_exist_versions_tables = new_tables
            Return res
        End If

        ' A single name is never filtered: its field is returned whatever value was asked for, or
        ' 0 when the name is too short to reach the field.
        If controller_exist_versions_tables.Count = 1 Then
            If part_index >= controller_exist_versions_tables(0).Length Then
                Return 0
            Else
                res = CType(Val(controller_exist_versions_tables(0).Substring(part_index, 2)), Short)
                Return res
            End If
        End If

        For Each tbl_name In controller_exist_versions_tables
            If part_index >= tbl_name.Length Then
                ' Names too short to hold the field are kept whatever value is asked for.
                new_tables.Add(tbl_name)
            Else
                If Val(tbl_name.Substring(part_index, 2)) = version_part_value Then
                    new_tables.Add(tbl_name)
                End If
            End If
        Next

        ' The caller's list is replaced only when something was kept, so a failed pass leaves it
        ' whole for the retry below.
        If new_tables.Count > 0 Then controller_exist_versions_tables = new_tables

        If new_tables.Count = 0 Then
            If version_part_value > 0 Then
                ' Steps down until a value is found, e.g. with fields 03 and 05 and a request for
                ' 04, the retry with 3 keeps the "03" name and returns 3; if nothing matches down
                ' to 0, 0 is returned and the list is unchanged.
                res = GetLastVersionPart(version_part, CType(version_part_value - 1, Short), controller_exist_versions_tables, False)
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Makes TargetLongestA the larger list by swapping the two when B has more items; ties keep
    ''' the order. CommonList ends up as the same list object as the longer one, so items added to
    ''' it also appear in TargetLongestA. E.g. A={1,2}, B={2,3,4} leaves A and CommonList as
    ''' {2,3,4,1} and B as {1,2}.
    ''' </summary>
    Public Shared Sub SetTheLongestList(ByRef TargetLongestA As List(Of Object), ByRef TargetShortedB As List(Of Object), ByRef CommonList As List(Of Object))

        If CommonList Is Nothing Then CommonList = New List(Of Object)
        Dim longest = TargetLongestA
        Dim shortest = TargetShortedB
        If shortest.Count > longest.Count Then
            longest = shortest
            shortest = TargetLongestA
            TargetLongestA = longest
            TargetShortedB = shortest
        End If
        CommonList = longest
        For i As Integer = 0 To shortest.Count - 1
            ' Contains checks the list as it grows, so a value repeated in the shorter list is
            ' added once.
            If Not longest.Contains(shortest(i)) Then CommonList.Add(shortest(i))
        Next
    End Sub
    ''' <summary>
    ''' Row layout: column 0 the code, 1 the current time as culture text, 2 the description; with a
    ''' nonzero code and a language collection, columns 2 to 5 hold English and current-language
    ''' text for the code name and for the code name plus "MSG". The language branch needs at least
    ''' six columns.
    ''' </summary>
    Public Shared Sub AddRowToErrorTable(ByRef ErrorTable As DataTable, ErrorCode As RNBL_ERRORS_CODES, Lang As LanguageCollection, Optional GeneralErrorDesvription As String = "")
        Dim row As DataRow

        row = ErrorTable.NewRow()
        row(0) = ErrorCode
        row(2) = GeneralErrorDesvription
        row(1) = Now.ToString
        If ErrorCode <> 0 Then
            If Lang IsNot Nothing Then
                ' The lookup key is the enum member's name, so the language collection needs
                ' entries under those names.
                row(2) = Lang(ErrorCode.ToString, DalnoMex.Lang.ENGLISH)
                row(3) = Lang(ErrorCode.ToString)
                row(4) = Lang(ErrorCode.ToString & "MSG", DalnoMex.Lang.ENGLISH)
                row(5) = Lang(ErrorCode.ToString & "MSG")
            End If
        End If
        ErrorTable.Rows.Add(row)
        Utilities.DisposeObject(row)

    End Sub

    ''' <summary>
    ''' Checks the object's runtime type, not T, for a public method of that name; a name with
    ''' several public overloads makes GetMethod throw instead of returning True.
    ''' </summary>
    Public Shared Function HasMethod(Of T)(oObject As T, MethodName As String) As Boolean
        If oObject Is Nothing OrElse String.IsNullOrEmpty(MethodName) Then
            Return False
        End If
        Return oObject.[GetType]().GetMethod(MethodName) IsNot Nothing
    End Function

    Public Shared Function GetGegionalDateFormat() As String
        ' The pattern comes from the current thread's culture.
        Dim dateTimeFormatsInfo As System.Globalization.DateTimeFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo
        ' Any pattern that contains "m/d" once lowered, such as "M/d/yyyy", counts as month-first;
        ' all others, including "yyyy-MM-dd", fall to day-first.
        If dateTimeFormatsInfo.ShortDatePattern.ToLower.Contains("m/d") Then
            Return "MM/dd/yyyy"
        End If
        Return "dd/MM/yyyy"
    End Function
    ''' <summary>
    ''' Minutes to "HH:MM": 125 gives "02:05", and hours are not wrapped, so 6000 gives "100:00".
    ''' Str puts a leading space before positive numbers, hence the Trim calls.
    ''' </summary>
    Public Shared Function FromNumToTime(Time) As Object
        Dim hours As Integer
        Dim minutes As Integer
        Dim hour As String
        Dim minute As String

        hours = Time \ 60
        ' Fix drops any fraction, so 125.9 still gives 5 minutes.
        minutes = Fix(Time) Mod 60
        If hours < 10 Then
            hour = "0" & Trim(Str(hours))
        Else
            hour = Str(hours)
        End If

        If minutes < 10 Then
            minute = "0" & Trim(Str(minutes))
        Else
            minute = Str(minutes)
        End If

        If True Then
            Return Trim(hour) & ":" & Trim(minute)
        End If
    End Function


    ''' <summary>
    ''' Same conversion for a Short count of minutes, returned as String.
    ''' </summary>
    Public Shared Function FromNumToTime(Time As Short) As String
        Dim hours As Integer
        Dim minutes As Integer
        Dim hour As String
        Dim minute As String

        hours = Time \ 60
        minutes = Fix(Time) Mod 60
        If hours < 10 Then
            hour = "0" & Trim(Str(hours))
        Else
            hour = Str(hours)
        End If

        If minutes < 10 Then
            minute = "0" & Trim(Str(minutes))
        Else
            minute = Str(minutes)
        End If

        If True Then
            Return Trim(hour) & ":" & Trim(minute)
        End If
    End Function

    ''' <summary>
    ''' Unpacks a DOS date-time number: bits 0-4 seconds halved, 5-10 minutes, 11-15 hours, 16-20
    ''' day, 21-24 month, 25-31 years after 1980. Zero is treated as no value and gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function FromDosTimeFormatToTime(Time As Long, part_to_show As Date_Part) As Object
        Dim Dim_Second, Dim_Minute, Dim_Hour, Dim_Day As Short
        Dim Dim_Month, Dim_Year As Object

        If Time = 0 Then Return ""

        ' The stored seconds field counts two-second steps, so it is doubled back.
        Dim_Second = CType((Time And 31) << 1, Short)
        Dim_Minute = CType((Time >> 5 And 63), Short)
        Dim_Hour = CType(Time >> 11 And 31, Short)
        Dim_Day = CType(Time >> 16 And 31, Short)
        Dim_Month = (Time >> 21) And 15
        Dim_Year = ((Time >> 25) And 127) + 1980

        ' For Date_Part values above 1, a month outside 1-12 or a day outside 1-31 gives an empty
        ' string; the year is never below 1980 here.
        If part_to_show > 1 Then
            If Dim_Year <= 0 Then Return ""
            If Dim_Month >= 13 Or Dim_Month <= 0 Then Return ""
            If Dim_Day > 31 Or Dim_Day <= 0 Then Return ""
        End If

        Dim second As String
        Dim Minute As String
        Dim Hour As String
        Dim Day As String
        Dim Month As String
        ' Each pad string is "0" only for a one-digit value and stays Nothing otherwise, which
        ' concatenates as nothing: hour 9 gives "09", hour 14 gives "14".
        If Dim_Second.ToString.Length = 1 Then
            second = "0"
        End If
        If Dim_Minute.ToString.Length = 1 Then
            Minute = "0"
        End If
        If Dim_Hour.ToString.Length = 1 Then
            Hour = "0"
        End If

        If Dim_Day.ToString.Length = 1 Then
            Day = "0"
        End If
        If Dim_Month.ToString.Length = 1 Then
            Month = "0"
        End If
        Dim retVal As String = ""
        Select Case part_to_show
            Case Date_Part.All
                retVal = CType(Dim_Day, String) & "\" & Dim_Month & "\" & Dim_Year & " " & Dim_Hour & ":" & Dim_Minute & ":" & Dim_Second
            Case Date_Part.Date_only
                ' Only the 1-31 range is checked above, so a day the month lacks makes the
                ' DateTime constructor throw; the date is then turned into text in the current
                ' culture.
                Dim tmp_date As New DateTime(Dim_Year, Dim_Month, Dim_Day)
                retVal = tmp_date
            Case Date_Part.Day_Only
                retVal = Dim_Day
            Case Date_Part.Day_Time
                retVal = CType(Dim_Day, String) & " " & Hour & Dim_Hour & ":" & Minute & Dim_Minute & ":" & second & Dim_Second
            Case Date_Part.Day_Time_Without_Seconds
                retVal = CType(Dim_Day, String) & " " & Hour & Dim_Hour & ":" & Minute & Dim_Minute
            Case Date_Part.Time_Only
                retVal = Hour & Dim_Hour & ":" & Minute & Dim_Minute & ":" & second & Dim_Second
            Case Date_Part.Time_Without_Seconds
                retVal = Hour & Dim_Hour & ":" & Minute & Dim_Minute
            Case Date_Part.Year
                retVal = Dim_Year
            Case Date_Part.Year_Month
                retVal = Dim_Month & "\" & Dim_Year
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' Same bit layout, but returns only "HH:mm" with no zero test, so 0 gives "00:00"; 29642 holds
    ''' hour 14 and minute 30 and gives "14:30".
    ''' </summary>
    Public Shared Function FromDosTimeFormatToTime(Time As Long) As Object
        Dim Dim_Second, Dim_Minute, Dim_Hour, Dim_Day As Short
        Dim Dim_Month, Dim_Year As Object

        Dim_Second = CType(Time And 31, Short)
        Dim_Minute = CType(Time >> 5 And 63, Short)
        Dim_Hour = CType(Time >> 11 And 31, Short)
        Dim_Day = CType(Time >> 16 And 31, Short)
        Dim_Month = (Time >> 21) And 15
        Dim_Year = ((Time >> 25) And 127) + 1980

        Dim Minute As String
        If Dim_Minute.ToString.Length = 1 Then
            Minute = "0"
        End If
        Dim Hour As String
        If Dim_Hour.ToString.Length = 1 Then
            Hour = "0"
        End If
        Dim Day As String
        If Dim_Day.ToString.Length = 1 Then
            Day = "0"
        End If
        Dim Month As String
        If Dim_Month.ToString.Length = 1 Then
            Month = "0"
        End If

        Dim retVal As String = ""
        retVal = Hour & Dim_Hour & ":" & Minute & Dim_Minute
        Return retVal
    End Function
    ''' <summary>
    ''' Fractional minutes to "HH:mm:ss": 90.75 gives hours 1, minutes 30 and seconds CInt(5445) Mod
    ''' 60 = 45, so "01:30:45". Any exception gives "00:00:00".
    ''' </summary>
    Public Shared Function FromNumToTime_sec(ByRef Time As Single) As String
        Dim hours As Integer
        Dim minutes As Integer
        Dim seconds As Integer
        Dim clockTime As String
        Try
            hours = (Fix(Time) \ 60)
            minutes = (Time Mod 60)
            ' Assigning a fractional Single to an Integer rounds, so half a minute or more is
            ' taken off first to keep the minutes from rounding up: 30.75 becomes 30.25, which
            ' stores 30.
            If (Time - Fix(Time)) >= 0.5 Then
                minutes = (Time - 0.5) Mod 60
            End If
            If minutes = 60 Then
                minutes = 0
            End If
            seconds = CInt(Time * 60) Mod 60
            clockTime = Trim(String.Format("{0:00}", hours)) & ":" & Trim(String.Format("{0:00}", minutes)) & ":" & Trim(String.Format("{0:00}", seconds))

        Catch ex As Exception
            clockTime = "00:00:00"
        End Try
        Return clockTime

    End Function

    ' Time is in HH:mm:ss format

    Public Shared Function FromTimeHHMMSS_ToNum(ByRef Time As String) As Single
        ' Fixed positions: characters 1-2 are hours, 4-5 minutes and the last two seconds, added
        ' as a fraction of a minute; "01:30:45" gives 90.75, the reverse of FromNumToTime_sec.
        If Val(Microsoft.VisualBasic.Right(Time, 2)) > 0 Then
            Return Val(Microsoft.VisualBasic.Left(Time, 2)) * 60 + Val(Mid(Time, 4, 2)) + CDbl(Val(Microsoft.VisualBasic.Right(Time, 2)) / 60)
        End If
        Return Val(Microsoft.VisualBasic.Left(Time, 2)) * 60 + Val(Mid(Time, 4, 2))
    End Function
    Public Shared Function FromTimeToNum(Time As String) As Long
        ' Reads only the first two and last two characters, so "02:05" gives 125 minutes.
        Return Val(Microsoft.VisualBasic.Left(Time, 2)) * 60 + Val(Microsoft.VisualBasic.Right(Time, 2))
    End Function
    ''' <summary>
    ''' Nothing or empty text gives 0, and a time_part with no case here also returns the Byte
    ''' default 0.
    ''' </summary>
    Public Shared Function ParseTimeString(time As String, time_part As Time_Part) As Byte
        If time Is Nothing Then
            Return 0
        ElseIf time = "" Then
            Return 0
        End If
        Select Case time_part
            Case DalnoMex.Time_Part.Hour
                Return FromTimeToHour(time)
            Case DalnoMex.Time_Part.Minute
                Return FromTimeToMinute(time)
            Case DalnoMex.Time_Part.Seconds
                Return FromTimeToSeconds(time)
        End Select
    End Function
    Public Shared Function FromTimeToHour(Time As String) As Byte
        ' The conversion throws when a field is not a whole number from 0 to 255.
        Return CType(Time.Split(CType(":", [Char]))(0), Byte)
    End Function
    Public Shared Function FromTimeToMinute(Time As String) As Byte
        Return CType(Time.Split(CType(":", [Char]))(1), Byte)
    End Function

    ''' <summary>
    ''' Text with two fields, such as "12:30", gives 0 seconds.
    ''' </summary>
    Public Shared Function FromTimeToSeconds(Time As String) As Byte
        Dim retVal As Byte

        If Time.Split(CType(":", [Char])).Length = 3 Then
            retVal = CType(Time.Split(CType(":", [Char]))(2), Byte)
        Else

        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Fields are read month first, then day, then year; empty input and a part with no case give
    ''' 0.
    ''' </summary>
    Public Shared Function ParseDateString(date_str As String, date_part As Date_Part) As Byte
        If date_str Is Nothing Then
            Return 0
        ElseIf date_str = "" Then
            Return 0
        End If
        Select Case date_part
            Case DalnoMex.Date_Part.Day
                Return FromDateToDay(date_str)
            Case DalnoMex.Date_Part.Month
                Return FromDateToMonth(date_str)
            Case DalnoMex.Date_Part.Year
                Return FromDateToYear(date_str)
        End Select
    End Function
    Public Shared Function FromDateToMonth(_Date As String) As Byte
        Return CType(_Date.Split(CType("/", [Char]))(0), Byte)
    End Function
    Public Shared Function FromDateToDay(_Date As String) As Byte
        Return CType(_Date.Split(CType("/", [Char]))(1), Byte)
    End Function
    Public Shared Function FromDateToYear(_Date As String) As Byte
        ' Only the last two digits of the third field are kept, so a four-digit year becomes a
        ' value from 0 to 99.
        Return CByte(Microsoft.VisualBasic.Right(_Date.Split(CType("/", [Char]))(2), 2))
    End Function
    ''' <summary>
    ''' Normalises typed time text to "HH:mm", or sets Value, which is ByRef so the caller's
    ''' variable changes too, back to OldValue when the text is negative, non-numeric, out of range
    ''' or raises an error. The first colon is removed before the length is judged, so "12:45" is
    ''' handled as "1245" and comes back as "12:45".
    ''' </summary>
    Public Shared Function Check_Time(ByRef Value As Object, ByRef OldValue As Object, Optional str_Renamed As String = "Value must be in range 00:00 ... 23:59") As Object
        Dim error_occured As Boolean
        Dim b As Object
        Dim bb As Object
        Dim s2 As String
        Dim LengthOfValue As Object
        On Error GoTo err_
        If Microsoft.VisualBasic.Left(CStr(Value), 1) = "-" Then
            Value = OldValue
            Return Value
        End If

        Dim pos_ As Integer
        pos_ = InStr(CStr(Value), ":")
        If pos_ > 0 Then
            s2 = Mid(CStr(Value), 1, pos_ - 1)
            s2 = s2 & Mid(CStr(Value), pos_ + 1)
            Value = s2
        End If
        If Not IsNumeric(Value) And Value <> ":" Then
            Value = OldValue
            Return Value
        End If

        LengthOfValue = Len(Value)
        Select Case LengthOfValue
            Case 1
                ' A single digit is taken as minutes: "7" gives "00:07".
                Value = "00:" & String.Format("{0:00}", Convert.ToInt32(Value))
            Case 2
                If Value > 59 Then
                    Value = OldValue
                    error_occured = True
                End If
                Value = "00:" & String.Format("{0:00}", Convert.ToInt32(Value))
            Case 3
                ' Three digits split as two for hours and one for minutes: "123" gives "12:03",
                ' and a last digit above 5 restores OldValue.
                b = Microsoft.VisualBasic.Left(CStr(Value), 2)
                bb = Microsoft.VisualBasic.Right(CStr(Value), 1)
                If b > 23 Then
                    b = OldValue
                    error_occured = True
                End If
                If bb > 5 Then
                    bb = OldValue
                    error_occured = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(b)) & ":" & String.Format("{0:00}", Convert.ToInt32(bb))
            Case 4
                If Mid(CStr(Value), 3, 1) = ":" Then
                    b = Microsoft.VisualBasic.Left(CStr(Value), 2)
                    bb = Microsoft.VisualBasic.Right(CStr(Value), 1)
                Else
                    ' "0930" splits into "09" and "30" and gives "09:30"; "2460" fails both checks
                    ' and restores OldValue.
                    b = Microsoft.VisualBasic.Left(CStr(Value), 2)
                    bb = Microsoft.VisualBasic.Right(CStr(Value), 2)
                End If
                If b > 23 Then
                    b = "00"
                    error_occured = True
                End If
                If bb > 59 Then
                    bb = "00"
                    error_occured = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(b)) & ":" & String.Format("{0:00}", Convert.ToInt32(bb))
            Case 5

                If Mid(CStr(Value), 3, 1) = ":" Then
                    b = Microsoft.VisualBasic.Left(CStr(Value), 2)
                    bb = Microsoft.VisualBasic.Right(CStr(Value), 2)
                Else
                    ' A five-character value reaches here only if a colon was left after the first
                    ' was removed; without one at position 3 it restores OldValue.
                    Value = OldValue
                    Return Value
                End If
                If b > 23 Then
                    b = "00"
                    error_occured = True
                End If
                If bb > 59 Then
                    bb = "00"
                    error_occured = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(b)) & ":" & String.Format("{0:00}", Convert.ToInt32(bb))
            Case Else
                error_occured = True
        End Select

        If error_occured Then
            Value = OldValue
        End If
        Return Value

' Any runtime error above, such as a failed conversion, jumps here and restores OldValue.
err_:
        Value = OldValue
        Return Value
    End Function


#Region "Seconds and clock text"
    ''' <summary>
    ''' Returns the old value and increments the caller's row counter, as increase does for Short.
    ''' </summary>
    Public Shared Function GetIncrementValue(ByRef value As Integer) As Integer
        ' Post-increment: a counter at 4 returns 4 and is left at 5.
        GetIncrementValue = value
        value += 1
    End Function

    ''' <summary>
    ''' Seconds to clock text with two-digit fields; hours are not wrapped at 24. With ShowSeconds
    ''' 3725 gives "01:02:05", without it "01:02". With HoursPart False the minutes are not
    ''' wrapped either, so 3725 gives "62:05".
    ''' </summary>
    Private Shared Function SecondsToClockText(ByVal Seconds As Object, ByVal HoursPart As Boolean, ByVal ShowSeconds As Boolean) As String
        ' Val reads the leading number of the text, so non-numeric input counts as 0, and CLng
        ' rounds fractional seconds half to even, so 59.5 becomes 60.
        Dim total As Long = CLng(Val(Seconds))
        If Not HoursPart Then
            Return String.Format("{0:00}:{1:00}", total \ 60, total Mod 60)
        End If
        If ShowSeconds Then
            Return String.Format("{0:00}:{1:00}:{2:00}", total \ 3600, (total \ 60) Mod 60, total Mod 60)
        End If
        Return String.Format("{0:00}:{1:00}", total \ 3600, (total \ 60) Mod 60)
    End Function

    ''' <summary>
    ''' Clock text back to seconds. The fields are read from the right: the last is the smallest
    ''' unit given by LastFieldSeconds, so "01:02" with 60 gives 3720 and with 1 gives 62.
    ''' </summary>
    Private Shared Function ClockTextToSeconds(ByVal Time As Object, ByVal LastFieldSeconds As Integer) As Integer
        ' Each field goes through Val, so empty or non-numeric fields count as 0; extra leading
        ' fields keep scaling by 60, and a lone field is the smallest unit, so "90" with 60 gives
        ' 5400.
        Dim parts() As String = CStr(Time).Trim.Split(":"c)
        Dim result As Integer = 0
        Dim unit As Integer = LastFieldSeconds
        For i As Integer = parts.Length - 1 To 0 Step -1
            result += CInt(Val(parts(i))) * unit
            unit *= 60
        Next
        Return result
    End Function

    Public Shared Function FromSecondsToHHMM(ByVal Seconds As Object) As Object
        ' Same output as FromSecondsToHH99MM59; FromTimeHHMMToNum reverses it.
        Return SecondsToClockText(Seconds, True, False)
    End Function

    Public Shared Function FromSecondsToHHMMSS(ByVal Seconds As Object) As String
        Return SecondsToClockText(Seconds, True, True)
    End Function

    Public Shared Function FromSecondsToHH99MM59(ByVal Seconds As Object) As String
        Return SecondsToClockText(Seconds, True, False)
    End Function

    Public Shared Function FromSecondsToHH99MM59SS(ByVal Seconds As Object) As String
        Return SecondsToClockText(Seconds, True, True)
    End Function

    Public Shared Function FromSecondsToMMSS(ByVal Seconds As Object) As String
        ' Same output as FromSecondsToMM99SS59; FromTimeMMSSToNum reverses it, e.g. "62:05" back
        ' to 3725.
        Return SecondsToClockText(Seconds, False, True)
    End Function

    Public Shared Function FromSecondsToMM99SS59(ByVal Seconds As Object) As String
        Return SecondsToClockText(Seconds, False, True)
    End Function

    ''' <summary>
    ''' Seconds to "HH:mm:ss", e.g. 45045 gives "12:30:45".
    ''' </summary>
    Public Shared Function FromNumToTimesecNew(ByVal Seconds As Object) As String
        Return SecondsToClockText(Seconds, True, True)
    End Function

    Public Shared Function FromTimeHHMMToNum(ByVal Time As Object) As Integer
        ' The last field counts as minutes, so seconds dropped by FromSecondsToHHMM stay lost:
        ' 3725 to "01:02" and back gives 3720.
        Return ClockTextToSeconds(Time, 60)
    End Function

    Public Shared Function FromHH99MM59ToSeconds(ByVal Time As Object) As Integer
        Return ClockTextToSeconds(Time, 60)
    End Function

    Public Shared Function FromTimeMMSSToNum(ByVal Time As Object) As Integer
        Return ClockTextToSeconds(Time, 1)
    End Function

    ''' <summary>
    ''' "HH:mm:ss" to seconds, e.g. "12:30:45" gives 45045.
    ''' </summary>
    Public Shared Function FromTimeHHMMSS_ToNumNew(ByVal Time As Object) As Integer
        Return ClockTextToSeconds(Time, 1)
    End Function

    ''' <summary>
    ''' A packed date number (the FromIntToDate layout) as a Date, for history value converters.
    ''' </summary>
    Public Shared Function FromNumToDate(ByVal Num As Object) As Object
        ' CShort throws for a number outside the Short range or text that is not numeric.
        Return FromIntToDate(CShort(Num))
    End Function

    ''' <summary>
    ''' Converter that leaves the value as it is.
    ''' </summary>
    Public Shared Function Same_Val_Delegate_Conversion(ByVal Value As Object) As Object
        Return Value
    End Function
#End Region

End Class
