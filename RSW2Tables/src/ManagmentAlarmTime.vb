' Holds four alarm time windows, each a From and To value kept as Int16, under command 12.
' CopyData moves them between the fields and conv_buf. ConvertDataFromStructureToDataTable fills a
' three-column grid with a row label and both times turned into text by FromNumToTime.
' UpdateStruct reads the edited cells back through FromTimeToNum. All three act only when
' Table_Version is 1. CheckValidation accepts From and To edits and records them in help_array.
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class ManagmentAlarmTime
    Inherits cRSW2Table

    ''' <summary>
    ''' One alarm window; both ends are stored in the numeric form FromTimeToNum returns and are
    ''' shown through FromNumToTime.
    ''' </summary>
    Public Structure AlarmTime_Struct
        Public FromTime As Int16
        Public ToTime As Int16
    End Structure

    Private Const ALARM_LINE As Integer = 4

    ''' <summary>
    ''' Holds exactly four entries, indices 0 to 3. The grid loops use m_intTableTotalRows, so they
    ''' depend on SetRowsAndColsNum having set it to ALARM_LINE.
    ''' </summary>
    Private m_structAlarmTime(ALARM_LINE - 1) As AlarmTime_Struct


    Public Sub New()
        Me.m_intTableCommandID = 12
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer

        For i = 0 To ALARM_LINE - 1
            ElementConverter(MyBase.conv_buf, Me.m_structAlarmTime(i).FromTime, data_direction, 1, MyBase.IsBigEndian)
            ElementConverter(MyBase.conv_buf, Me.m_structAlarmTime(i).ToTime, data_direction, 1, MyBase.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        Me.m_intTableTotalColumns = 3   'col0=row number, col1 From col2 to
        Me.m_intTableTotalRows = ALARM_LINE  '4 rows

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' Column 0 gets a text key per row, such as RSW2_AlarmTime_Row2 for row 2; columns 1 and 2
        ' get the times. UpdateHelpArray then stores the shown values as the last accepted ones.
        dg_table.AddData("RSW2_AlarmTime_Row" & 0, 0, 0)
        dg_table.AddData("RSW2_AlarmTime_Row" & 1, 1, 0)
        dg_table.AddData("RSW2_AlarmTime_Row" & 2, 2, 0)
        dg_table.AddData("RSW2_AlarmTime_Row" & 3, 3, 0)

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(FromNumToTime(Me.m_structAlarmTime(i).FromTime), i, 1)
            dg_table.AddData(FromNumToTime(Me.m_structAlarmTime(i).ToTime), i, 2)
        Next

        MyBase.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        ' Every cell in columns 1 and 2 must hold text that FromTimeToNum accepts; column 0 is
        ' never read back.
        For i = 0 To m_intTableTotalRows - 1
            Me.m_structAlarmTime(i).FromTime = FromTimeToNum(dg_table(i, 1))
            Me.m_structAlarmTime(i).ToTime = FromTimeToNum(dg_table(i, 2))
        Next

    End Sub


    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_limit As Object = 0
        Dim max_limit As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID         'Valid value
        m_objCheckValidationResult.ErrorMsg = ""

        ' From and To edits are written into the copy and help_array and returned as valid. The
        ' range check below is reached only for other columns, where both limits stay 0.
        Select Case col_num
            Case 1, 2 'From ,To
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
        End Select

        If CheckMinMaxValue(value, min_limit, max_limit) = False Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OUT_OF_RANGE 'Out of range
            m_objCheckValidationResult.ErrorMsg = MyBase.SetLanguageKey("Rsw2_Msg0", New List(Of String) From {min_limit.ToString, "...", max_limit.ToString})
            'Set Error data here, in this stage we will use help array to set old value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult

    End Function

End Class
