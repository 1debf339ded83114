' Keeps module-level text pieces for the AutoCollect.Log file in the logs folder. init must run
' once before the pieces are used: it builds an eight-tab line prefix, pipe-separated header lines
' for the farm table and the error table, and sizes col_width to one entry per farm column.
' add_spaces produces the padding needed to bring a value up to a given width.
Imports DalnoMex
Imports DalnoMex.Utilities

Module modAutoCollect
    Dim Header_ident As String 'to identify the Auto Collect log from the regular log file.
    Dim log_file As String = modConsts.LogsFolder & "AutoCollect.Log"
    Dim table_header() As String = New String() {"          Farm Name          ", "          Farm Phone            ", _
                                       "        Controller Type        ", " Number Of Controllers ", " Include Excel File ", _
                                       " Include Text File ", " Seperator ", " Collect Directory"}
    Dim table_header_line As String
    ''' <summary>
    ''' A line of equals signs ending in a line break, used as a separator under the table header.
    ''' </summary>
    Dim table_header_sep As String = "=======================================================================================================================================================================================" & vbCrLf
    Dim col_width() As Integer
    ''' <summary>
    ''' Eight entries, the same count as table_header.
    ''' </summary>
    Dim col_names() As String = New String() {"Farm_Name", "Farm_Phone", "Controller_Type", "primery", "Save_To_Excel", "Save_To_Ascii", "Separator", "Collect_Dir"}
    Dim Error_table_Col_headers() As String = New String() {"Error Number", "        House        ", "        Table        "}
    Dim Error_table_header_line As String
    ''' <summary>
    ''' Every piece is appended with &amp;=, so calling init a second time doubles each header
    ''' string.
    ''' </summary>
    Public Sub init()
        For i As Short = 0 To 7
            Header_ident &= ControlChars.Tab
        Next i
        For i As Short = 0 To table_header.Length - 1
            table_header_line &= "|" & table_header(i)
        Next
        table_header_line &= vbCrLf
        For i As Short = 0 To Error_table_Col_headers.Length - 1
            Error_table_header_line &= "|" & Error_table_Col_headers(i)
        Next
        Error_table_header_line &= vbCrLf
        ' col_width is sized to one slot per farm column, eight in all, with every slot zero.
        ReDim col_width(table_header.Length - 1)
    End Sub

    Public Sub LogAutoCollect(ByVal log_string As String, ByVal ParamArray extra_data() As Object)
    End Sub
    ''' <summary>
    ''' Returns total_length - str_len spaces, so (5, 12) gives seven; when str_len is at least
    ''' total_length the loop does not run and the result is empty.
    ''' </summary>
    Private Function add_spaces(ByVal str_len As Short, ByVal total_length As Short) As String
        Dim ret_space As String = String.Empty
        For m As Short = 1 To total_length - str_len
            ret_space &= " "
        Next
        Return ret_space
    End Function

    Private Sub log_farm_list_data(ByVal dt As DataTable)

    End Sub

    Private Sub log_collect_error(ByVal dt As DataTable)

    End Sub

End Module
