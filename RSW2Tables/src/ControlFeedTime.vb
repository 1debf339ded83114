' Moves a ten-line feed schedule between a byte buffer, a structure array and an editable grid.
' CopyData copies each line's start time, end time, on value and off value to or from conv_buf.
' ConvertDataFromStructureToDataTable shows the array as a five-column grid, and UpdateStruct
' reads the edited grid back into the array. CheckValidation checks single cell edits and uses
' help_array to put back the previous value when an edit is rejected. Every path acts only when
' Table_Version is 1.
Imports DalnoMex
Public Class ControlFeedTime
    Inherits SolnoLio.cRSW2Table

    Structure FeedTime_Struct
        Dim FromTime As Short
        Dim ToTime As Short
        Dim OnTime As Byte
        Dim OffTime As Byte
    End Structure

    ''' <summary>
    ''' Number of schedule lines; it sizes the array, the buffer loop and the grid row count.
    ''' </summary>
    Const FEED_TIME_LINE As Integer = 10
    Dim m_structFeedTime(FEED_TIME_LINE - 1) As FeedTime_Struct


    Sub New()
        MyBase.New()
        m_intTableCommandID = 56
        Me.enable_send_to = True

    End Sub

    ''' <summary>
    ''' For any Table_Version other than 1 the call leaves both the buffer and the array untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' One index variable goes to all forty conversion calls, so the field order in this loop
        ' sets the buffer layout, and it starts at 1 rather than 0. Each line holds two Short
        ' values and then two Byte values.
        Dim index As Integer = 1
        For i As Integer = 0 To FEED_TIME_LINE - 1
            ElementConverter(conv_buf, m_structFeedTime(i).FromTime, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structFeedTime(i).ToTime, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structFeedTime(i).OnTime, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structFeedTime(i).OffTime, data_direction, index, Me.IsBigEndian)
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 5
        Me.m_intTableTotalRows = FEED_TIME_LINE
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            ' Column 0 shows a one-based line number, so array entry 0 appears as 1;
            ' UpdateStructVer1 never reads this column back.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structFeedTime(i).FromTime), i, 1)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structFeedTime(i).ToTime), i, 2)
            dg_table.AddData(m_structFeedTime(i).OnTime, i, 3)
            dg_table.AddData(m_structFeedTime(i).OffTime, i, 4)
        Next
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Times pass through FromTimeToNum, the reverse of the FromNumToTime used when filling
            ' the grid; columns 3 and 4 go straight into the Byte fields.
            m_structFeedTime(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1))
            m_structFeedTime(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2))
            m_structFeedTime(i).OnTime = dg_table(i, 3)
            m_structFeedTime(i).OffTime = dg_table(i, 4)
        Next

    End Sub
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult

        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        If (Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR) Then
            Return m_objCheckValidationResult
        End If

        ' Columns 1 and 2 skip the range test and are accepted as typed once the default check
        ' passes. Column 3 allows 0 to 99 and column 4 the full Byte range of 0 to 255. Any other
        ' column keeps both bounds at 0.
        Select Case col_num
            Case 1, 2
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
            Case 3
                MinValue = 0
                MaxValue = 99
            Case 4
                MinValue = 0
                MaxValue = Byte.MaxValue
        End Select

        ' Example: typing 120 in column 3 fails the 0 to 99 test, sets ERROR_OUT_OF_RANGE with a
        ' message built from 0 and 99, and puts the help_array value back into the cell. Typing 50
        ' is stored in both the change copy and help_array.
        If (Not Utilities.CheckMinMaxValue(value, MinValue, MaxValue)) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ERROR_OUT_OF_RANGE
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)(New String() {MinValue.ToString, "...", MaxValue.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult

    End Function

End Class
