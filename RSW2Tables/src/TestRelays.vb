' Mirrors nine relay bytes under command 46 and shows them as a single grid row, one relay per
' column. CopyData, the grid fill and UpdateStruct all act for table versions up to 2 and do
' nothing otherwise.
Imports SolnoLio
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class TestRelays
    Inherits cRSW2Table


    ''' <summary>
    ''' Sized from RELAYS_COUNT, so it holds nine bytes, indices 0 to 8; VB allows the constant to
    ''' be used before its declaration.
    ''' </summary>
    Private m_intArrayRelays(RELAYS_COUNT - 1) As Byte
    Private Const RELAYS_COUNT As Integer = 9

    Public Sub New()
        Me.m_intTableCommandID = 46
        _ShowColumnsHeader = True
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version <= 2 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' Bytes are copied in relay order 0 to 8, the same order in both directions.
        For i As Integer = 0 To RELAYS_COUNT - 1
            ElementConverter(conv_buf, Me.m_intArrayRelays(i), data_direction, 1, MyBase.IsBigEndian)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = RELAYS_COUNT  '9
        Me.m_intTableTotalRows = 1  '1 line
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        If MyBase.Table_Version <= 2 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Column 0 holds relay 0 rather than a row label, because SetRowsAndColsNum gives exactly nine
    ''' columns, one per relay.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim j As Integer = 0

        dg_table.AddData(Me.m_intArrayRelays(0), j, 0)
        dg_table.AddData(Me.m_intArrayRelays(1), j, 1)
        dg_table.AddData(Me.m_intArrayRelays(2), j, 2)
        dg_table.AddData(Me.m_intArrayRelays(3), j, 3)
        dg_table.AddData(Me.m_intArrayRelays(4), j, 4)
        dg_table.AddData(Me.m_intArrayRelays(5), j, 5)
        dg_table.AddData(Me.m_intArrayRelays(6), j, 6)
        dg_table.AddData(Me.m_intArrayRelays(7), j, 7)
        dg_table.AddData(Me.m_intArrayRelays(8), j, 8)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version <= 2 Then
            UpdateStructVer2(dg_table, dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridTable)

        For i = 0 To RELAYS_COUNT - 1
            ' Reads row 0, columns 0 to 8; CByte throws if a cell is outside 0..255.
            Me.m_intArrayRelays(i) = CByte(dg_table(0, i))
        Next

    End Sub
End Class
