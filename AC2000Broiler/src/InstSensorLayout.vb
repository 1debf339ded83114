' Holds the sensor layout table, command ID 22, as a byte array sized by table version: 19 entries
' for version 1 and 20 for version 2. CopyData moves every entry through conv_buf. The grid shows
' only some entries, 14 rows in version 1 and 16 in version 2, mapped in three runs that skip
' array positions 9 to 11 and 15. Those skipped entries are never edited from the grid and keep
' whatever CopyData last read.
Imports DalnoMex.Utilities

Public Class InstSensorLayout
    Inherits SolnoLio.cAC2000Table

    Private Sensors() As Byte
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 22

        Me.m_strTableName = "Sensors layout"
        MyBase.enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Versions other than 1 and 2 allocate nothing here.
        Select Case Me.Table_Version
            Case 1
                ReDim Me.Sensors(18)
            Case 2
                ReDim Me.Sensors(19)
        End Select


    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim count As Integer = 1
        ' Entries are handed over in index order, with count starting at buffer position 1.
        For i As Integer = 0 To Me.Sensors.Length - 1
            ElementConverter(conv_buf, Me.Sensors(i), data_direction, count, MyBase.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2

        Select Case Me.Table_Version
            Case 1
                Me.m_intTableTotalRows = 14
            Case 2
                Me.m_intTableTotalRows = 16
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLang As DalnoMex.Lang)
        Select Case Me.Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub



    ''' <summary>
    ''' Rows 0-8 map to entries 0-8, rows 9-11 to entries 12-14, and rows 12-13 to entries 16-17;
    ''' row 10, for instance, shows Sensors(13).
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To 8
            dg_table(i, 1) = Me.Sensors(i).ToString()
        Next

        For i As Integer = 9 To 11
            dg_table(i, 1) = Me.Sensors(i + 3).ToString()
        Next

        For i As Integer = 12 To 13
            dg_table(i, 1) = Me.Sensors(i + 4).ToString()
        Next

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To 8
            dg_table(i, 1) = Me.Sensors(i).ToString()
        Next

        For i As Integer = 9 To 11
            dg_table(i, 1) = Me.Sensors(i + 3).ToString()
        Next

        ' Version 2 adds rows 14 and 15, which show entries 18 and 19.
        For i As Integer = 12 To 15
            dg_table(i, 1) = Me.Sensors(i + 4).ToString()
        Next

        MyBase.UpdateHelpArray(dg_table)
    End Sub


    'Copy data to structure
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 1
                UpdateStructVer1(dg_table)

            Case 2
                UpdateStructVer2(dg_table)

        End Select

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To 8
            ' The value goes through CShort and then an implicit narrowing into a Byte, so a grid
            ' value outside 0 to 255 throws an overflow instead of wrapping.
            Sensors(i) = CShort(dg_table(i, 1))
        Next

        For i As Integer = 9 To 11
            Sensors(i + 3) = CShort(dg_table(i, 1))
        Next

        For i As Integer = 12 To 13
            Sensors(i + 4) = CShort(dg_table(i, 1))
        Next


    End Sub


    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To 8
            ' Uses the same row-to-entry mapping as the grid display, so a value edited in row 10
            ' goes back into Sensors(13).
            Sensors(i) = CShort(dg_table(i, 1))
        Next

        For i As Integer = 9 To 11
            Sensors(i + 3) = CShort(dg_table(i, 1))
        Next

        For i As Integer = 12 To 15
            Sensors(i + 4) = CShort(dg_table(i, 1))
        Next


    End Sub

End Class
