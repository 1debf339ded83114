''' <summary>
''' Metadata laid out as the layout parser hands it on: CommandName, CommandID, LevelControl,
''' ScaleMode, FieldName, VisibleIndex and ScreenTamplate at their MDT_COLUMNS positions. Each row
''' gives CommandName, CommandID, LevelControl, VisibleIndex and FieldName; ScaleMode is 0.
''' </summary>
Public Module TableMetadata
    Public Function LaidOutMetadata(ParamArray rows As String()()) As DataTable
        Dim dt As New DataTable
        For i As Integer = 0 To MDT_COLUMNS.Filters
            Select Case i
                Case MDT_COLUMNS.COMMAND_NAME : dt.Columns.Add("CommandName")
                Case MDT_COLUMNS.COMMAND_ID : dt.Columns.Add("CommandID")
                Case MDT_COLUMNS.LEVEL_CONTROL : dt.Columns.Add("LevelControl")
                Case MDT_COLUMNS.SCALE_MODE : dt.Columns.Add("ScaleMode")
                Case MDT_COLUMNS.FIELD_NAME : dt.Columns.Add("FieldName")
                Case MDT_COLUMNS.VISIBLE_INDEX : dt.Columns.Add("VisibleIndex")
                Case Else : dt.Columns.Add("C" & i)
            End Select
        Next
        For Each row As String() In rows
            Dim dr As DataRow = dt.NewRow
            dr("CommandName") = row(0)
            dr("CommandID") = row(1)
            dr("LevelControl") = row(2)
            dr("ScaleMode") = "0"
            dr("VisibleIndex") = row(3)
            dr("FieldName") = row(4)
            dr(MDT_COLUMNS.ScreenTamplate) = MDT_ScreenTemplate.ST_MenuTable.ToString
            dt.Rows.Add(dr)
        Next
        Return dt
    End Function
End Module
