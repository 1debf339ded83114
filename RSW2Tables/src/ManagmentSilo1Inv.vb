' Moves one Single silo inventory value between conv_buf and a one-cell grid under command 33.
' Each step acts only for Table_Version 1, so other versions leave the value untouched.
Imports SolnoLio
Imports DalnoMex

Public Class ManagmentSilo1Inv
    Inherits cRSW2Table

    Private silo1Inv As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 33
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        If Table_Version = 1 Then CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' The value starts at index 1 of conv_buf.
        Dim offset As Integer = 1

        ElementConverter(conv_buf, silo1Inv, data_direction, offset, IsBigEndian)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)

        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' Fix truncates toward zero, so 12.7 shows as 12 and -3.4 as -3, and received fractions
        ' are never displayed.
        dg_table.AddData(Fix(silo1Inv), 0, 1)

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then UpdateStructVer1(dg_table)
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        ' Reads back the cell at row 0, column 1, which UpdateDataGridVer1 fills.
        silo1Inv = dg_table.Item(0, 1, -1)

    End Sub

End Class
