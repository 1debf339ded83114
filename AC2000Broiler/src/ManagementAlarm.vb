' Sends an alarm reset choice as one byte for command 3, and only when Table_Version is 0; other
' versions leave the buffer, grid and field untouched. The grid cell holds a language key string,
' which UpdateStruct maps to the byte code that CopyData converts.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementAlarm
    Inherits cTable

    Public Structure AlarmReset
        Dim Alarm As Byte
    End Structure

    Public m_structAlarmReset As AlarmReset

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 3
        m_strTableName = "AC_Menu_2_7"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 0 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_structAlarmReset.Alarm, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 0 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' The cell always starts at LANG_KEY_YES_NO(0) and does not reflect the stored Alarm byte.
        dg_table(0, 1) = LANG_KEY_YES_NO(0)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 0 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Maps the cell text to a code: LANG_KEY_YES_NO(0) gives 0, "LangKey_SirenOnly" gives 1, and
    ''' any other text gives 2.
    ''' </summary>
    Private Sub UpdateStructVer1(dg_table As datagridTable)
        If (dg_table(0, 1) = LANG_KEY_YES_NO(0)) Then
            m_structAlarmReset.Alarm = 0
        ElseIf (dg_table(0, 1) = "LangKey_SirenOnly") Then
            m_structAlarmReset.Alarm = 1
        Else
            m_structAlarmReset.Alarm = 2
        End If
    End Sub

End Class
