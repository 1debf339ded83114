' Sends a single flock reset value under command 50 and shows it as one editable cell. CopyData
' moves the UInt16 field only for table version 1. The grid always shows 0 in row 0, column 1, and
' UpdateStruct reads that cell back into the field as a byte.
Imports SolnoLio
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class ManagmentNewFlock
    Inherits cRSW2Table

    Private flockReset As UInt16 'There is no flock reset field in rsw2 (just kep it here for support any old programming)

    Public Sub New()
        m_intTableCommandID = 50
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The field is still copied in both directions, so its slot keeps its place in conv_buf.
        ElementConverter(conv_buf, Me.flockReset, data_direction, 1, MyBase.IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2 'col 0=row,col 1
        Me.m_intTableTotalRows = 1  'one row
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.AddData(0, 0, 1)
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridTable)
        ' CByte limits the cell to 0..255; a larger or non-numeric value throws.
        Me.flockReset = CByte(dg_display(0, 1))
    End Sub


End Class
