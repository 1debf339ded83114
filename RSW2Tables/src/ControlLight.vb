' Moves a ten-line schedule of start and end times between conv_buf, a structure array and a
' three-column grid, using the same version 1 pattern as the feed time table. CopyData fills or
' drains the buffer, ConvertDataFromStructureToDataTable fills the grid, and UpdateStruct reads
' the grid back into the array.
Imports DalnoMex
Public Class ControlLight
    Inherits SolnoLio.cRSW2Table

    Structure Light_Struct
        Dim FromTime As Short
        Dim ToTime As Short
    End Structure

    Const LIGHT_LINE As Integer = 10
    Dim m_structLight(LIGHT_LINE - 1) As Light_Struct


    Sub New()
        MyBase.New()
        m_intTableCommandID = &H39 '&H39 read light command.
        Me.enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)


        ' Only version 1 is handled; for other versions the call does nothing.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If


    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' Each line adds two Short values through the shared index, which starts at 1, so the
        ' buffer carries twenty time values in line order.
        Dim index As Integer = 1
        For i As Integer = 0 To LIGHT_LINE - 1
            ElementConverter(conv_buf, m_structLight(i).FromTime, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structLight(i).ToTime, data_direction, index, Me.IsBigEndian)
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the one-based line number written by UpdateDataGridVer1; columns 1 and 2
        ' hold the start and end times.
        Me.m_intTableTotalColumns = 3
        Me.m_intTableTotalRows = LIGHT_LINE
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub


    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structLight(i).FromTime), i, 1)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_structLight(i).ToTime), i, 2)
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
            ' Grid text becomes numbers again through FromTimeToNum, matching FromNumToTime in
            ' UpdateDataGridVer1; column 0 is never read.
            m_structLight(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1))
            m_structLight(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2))
        Next
    End Sub

End Class
