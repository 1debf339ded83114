' Edits two Int16 values for command 31, a time of day and a duration, and only in Table_Version
' 1. CopyData converts the time first and then the duration. The grid shows the time as text
' through FromNumToTime in row 0 and the raw duration in row 1. UpdateStruct reverses both, using
' FromTimeToNum and an implicit conversion.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementAlarmTest
    Inherits cTable

    Private m_intTime As Int16
    Private m_intDuration As Int16

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 31
        m_strTableName = "Alarm Test"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_intTime, data_direction, 1, IsBigEndian)
        ElementConverter(conv_buf, m_intDuration, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table(0, 1) = FromNumToTime(m_intTime)
        dg_table(1, 1) = m_intDuration
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Both assignments convert implicitly to Int16, so a duration outside the Int16 range or
    ''' non-numeric text throws instead of clamping.
    ''' </summary>
    Private Sub UpdateStructVer1(dg_table As datagridTable)
        m_intTime = FromTimeToNum(dg_table(0, 1))
        m_intDuration = dg_table(1, 1)
    End Sub

End Class
