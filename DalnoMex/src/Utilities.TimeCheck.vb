' Normalizes time text typed in several short forms into HH:MM:SS, and reads the local clock as a
' millisecond count or as a colon-separated string. The checker picks a layout from the input's
' length. It splits the text with Left, Mid and Right, checks each field's range and pads every
' field to two digits. An out-of-range field or an unknown length raises a flag, and the flag
' makes the caller's previous value win. A misplaced colon or a failed conversion instead jumps to
' one handler, which shows a message box and also restores the previous value. Both clock helpers
' read Now once, so all their fields come from the same instant.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Web.Script.Serialization
Imports log4net
Partial Public Class Utilities
    ''' <summary>
    ''' Both arguments are ByRef, so the caller's Value variable is overwritten with the returned
    ''' result: the normalized string, or OldValue when the input is rejected.
    ''' </summary>
    Public Shared Function Check_Time_HH_MM_SS(ByRef Value, ByRef OldValue)
        ' cont_b starts False and is set True by any out-of-range field. It is also reused to hold
        ' InStr results, where a nonzero colon position converts to True.
        Dim cont_b As Boolean
        Dim s As String
        Dim hour, minute, second
        s = "Value must be in range 00:00:00 ... 23:59:59"
        ' Late-bound comparisons such as Value > 59 throw when the text is not numeric, and this
        ' handler sends that to the message box path instead of raising an exception.
        On Error GoTo err_
        Select Case Len(Value)
            Case 1
                If Not Char.IsDigit(CStr(Value), 0) Then
                    GoTo err_
                End If
                ' A single digit becomes seconds, for example "7" gives "00:00:07".
                Value = "00:00:0" & Value
            ' Two characters are read as seconds, so "45" gives "00:00:45" and "75" is rejected.
            Case 2
                'check that no colon sign
                cont_b = InStr(Value, ":")
                'if cont colon
                If cont_b Then
                    GoTo err_
                End If
                'if the seconds > 59 -> err
                If Value > 59 Then
                    ' The format step below overwrites this assignment, but the raised flag still
                    ' makes the end of the function restore OldValue.
                    Value = OldValue
                    cont_b = True
                End If
                'after all else is well
                Value = "00:00:" & String.Format("{0:00}", Val(Value))
            Case 3
                cont_b = InStr(Value, ":")
                'if cont colon
                If cont_b Then
                    GoTo err_
                End If
                ' Three digits split as two then one, so "123" gives "00:12:03". The first pair
                ' may not exceed 59 and the last digit may not exceed 5.
                hour = Left(Value, 2)
                minute = Right(Value, 1)
                If hour > 59 Then
                    hour = OldValue
                    cont_b = True
                End If
                If minute > 5 Then
                    minute = OldValue
                    cont_b = True
                End If
                'after all else is well
                Value = "00:" & String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute))
            Case 4
                cont_b = InStr(Value, ":")
                'if cont colon
                If cont_b Then
                    GoTo err_
                End If
                ' Four digits split into halves, so "1234" gives "00:12:34".
                hour = Left(Value, 2)
                minute = Right(Value, 2)
                If hour > 59 Then
                    hour = OldValue
                    cont_b = True
                End If
                If minute > 59 Then
                    minute = OldValue
                    cont_b = True
                End If
                'after all else is well
                Value = "00:" & String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute))
            Case 5
                ' "12:34" gives "00:12:34". An overflowing field is set to "00" here, but the flag
                ' still discards the whole result.
                If InStr(Value, ":") And Mid(Value, 3, 1) = ":" Then
                    hour = Left(Value, 2)
                    minute = Right(Value, 2)
                    If hour > 59 Then
                        hour = "00"
                        cont_b = True
                    End If
                    If minute > 59 Then
                        minute = "00"
                        cont_b = True
                    End If
                    'after all else is well
                    Value = "00:" & String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute))
                Else
                    cont_b = InStr(Value, ":")
                    'if cont colon
                    If cont_b Then
                        GoTo err_
                    End If
                    ' Five digits with no colon are read as one, two and two digits, so "12345"
                    ' gives "01:23:45". The single leading digit cannot exceed 9, so the hour
                    ' needs no check.
                    hour = Left(Value, 1)
                    minute = Mid(Value, 2, 2)
                    second = Right(Value, 2)
                    'checks
                    If minute > 59 Then
                        minute = "00"
                        cont_b = True
                    End If
                    If second > 59 Then
                        second = "00"
                        cont_b = True
                    End If
                    'after all else is well
                    Value = String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute)) & ":" & String.Format("{0:00}", Val(second))
                End If

            Case 6
                cont_b = InStr(Value, ":")
                'if cont colon
                If cont_b Then
                    GoTo err_
                End If
                ' Six digits map straight to hours, minutes and seconds, so "123456" gives
                ' "12:34:56", while "240000" fails the hour limit of 23 and is rejected.
                hour = Left(Value, 2)
                minute = Mid(Value, 3, 2)
                second = Right(Value, 2)
                'checks
                If hour > 23 Then
                    hour = "00"
                    cont_b = True
                End If
                If minute > 59 Then
                    minute = "00"
                    cont_b = True
                End If
                If second > 59 Then
                    second = "00"
                    cont_b = True
                End If
                'after all else is well
                Value = String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute)) & ":" & String.Format("{0:00}", Val(second))
            Case 7
                If InStr(Value, ":") And Mid(Value, 2, 1) = ":" Then
                    ' "1:23:45" has its hour padded, giving "01:23:45".
                    hour = Left(Value, 1)
                    minute = Mid(Value, 3, 2)
                    second = Right(Value, 2)
                    'checks
                    If minute > 59 Then
                        minute = "00"
                        cont_b = True
                    End If
                    If second > 59 Then
                        second = "00"
                        cont_b = True
                    End If
                    'after all else is well
                    Value = String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute)) & ":" & String.Format("{0:00}", Val(second))
                Else
                    cont_b = InStr(Value, ":")
                    'if cont colon
                    If cont_b Then
                        GoTo err_
                    End If
                    hour = Left(Value, 1)
                    minute = Mid(Value, 2, 2)
                    second = Right(Value, 2)
                    'checks
                    If hour > 23 Then
                        hour = "00"
                        cont_b = True
                    End If
                    If minute > 59 Then
                        minute = "00"
                        cont_b = True
                    End If
                    If second > 59 Then
                        second = "00"
                        cont_b = True
                    End If
                    'after all else is well
                    Value = String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute)) & ":" & String.Format("{0:00}", Val(second))

                End If
            Case 8
                ' Only the full form such as "12:34:56" is parsed here. Eight characters with no
                ' colon set the flag and are rejected without a message.
                If InStr(Value, ":") And Mid(Value, 3, 1) = ":" And Mid(Value, 6, 1) = ":" Then
                    hour = Left(Value, 2)
                    minute = Mid(Value, 4, 2)
                    second = Right(Value, 2)
                    'checks
                    If hour > 23 Then
                        hour = "00"
                        cont_b = True
                    End If
                    If minute > 59 Then
                        minute = "00"
                        cont_b = True
                    End If
                    If second > 59 Then
                        second = "00"
                        cont_b = True
                    End If
                    'after all else is well
                    Value = String.Format("{0:00}", Val(hour)) & ":" & String.Format("{0:00}", Val(minute)) & ":" & String.Format("{0:00}", Val(second))
                Else
                    cont_b = InStr(Value, ":")
                    'if cont colon
                    If cont_b Then
                        GoTo err_
                    End If
                    cont_b = True
                End If
            ' Empty input, or input longer than eight characters, is rejected with no message.
            Case Else
                'unknown format so err
                cont_b = True

        End Select
        ' This one check is what makes every raised flag discard the parsed value.
        If cont_b = True Then
            Value = OldValue
        End If
        Return Value

        ' Every GoTo above and any runtime error land here. Unlike the flag path, this shows the
        ' range message before restoring OldValue.
        err_:
        Value = OldValue
        MsgBox(s)
        Return Value
    End Function
    ''' <summary>
    ''' Returns milliseconds since local midnight, from 0 to 86,399,999. For example, 01:02:03.004
    ''' gives 4 + 3000 + 120000 + 3600000 = 3723004. The count restarts at midnight, so a difference
    ''' taken across midnight comes out negative.
    ''' </summary>
    Public Shared Function curr_time_in_mili() As Long
        Dim output As Long
        Dim t As Date = Now
        output = t.Millisecond + (t.Second * 1000) + (t.Minute * 60000) + t.Hour * 60 * 60000
        Return output
    End Function
    ''' <summary>
    ''' The fields are not zero padded, so 09:05:03.007 appears as "9:5:3:7". The text therefore
    ''' does not sort by time and has no fixed width.
    ''' </summary>
    Public Shared Function curr_time_mili_resolution() As String
        Dim output As String
        Dim t As Date = Now
        output = t.Hour & ":" & t.Minute & ":" & t.Second & ":" & t.Millisecond

        Return output
    End Function

End Class
