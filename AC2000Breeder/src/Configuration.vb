' Presents a controller configuration record (m_structConfig) as a two-column grid, with one value
' per row in column 1, and reads the edited grid back into the record. The layout depends on
' Table_Version. SetRowsAndColsNum sizes the grid, the UpdateDataGridVer methods fill it, and
' UpdateStruct picks the matching reader. Each open/close pair takes two adjacent rows, so the
' reader must walk the same row numbers the writer used.
Imports AC2000_Broiler
Public Class Configuration
    Inherits AC2000_Broiler.Configuration
    Public Sub New()
        MyBase.New()
        MyBase.m_strTableName = "Configuration"
        MyBase.enable_send_to = True
    End Sub

#Region "Overrided Methods"
    ''' <summary>
    ''' Set table number of rows and columns
    ''' </summary>
    ''' <remarks>All derived classes must implement this</remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' Version 2 uses rows 0 to 16. From version 3 the two analog output rows replace the
        ' single speed row, giving 18 rows, 0 to 17.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 17
        If MyBase.Table_Version >= 3 Then
            m_intTableTotalRows += 1
        End If
    End Sub
    Public Overrides Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
        ' Version 4 reuses the version 3 layout, with the row count taken from SetRowsAndColsNum.
        UpdateDataGridVer3(dg_table, m_intTableTotalRows)
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable, ByVal NumberOfRows As Integer)
        dg_table(0, 1, ) = m_structConfig.empty_house
        dg_table(1, 1, ) = m_structConfig.measure
        dg_table(2, 1, ) = m_structConfig.levels
        dg_table(3, 1, ) = m_structConfig.analog_out(0)
        dg_table(4, 1, ) = m_structConfig.analog_out(1)
        dg_table(5, 1, ) = m_structConfig.tunnel_level
        dg_table(6, 1, ) = m_structConfig.zones
        dg_table(7, 1, ) = m_structConfig.auto_reduction
        ' The five open/close pairs alternate from here: open(k) lands on row 8 + 2k and close(k)
        ' on row 9 + 2k, so pair 4 ends on row 17, the last row.
        dg_table(8, 1, ) = m_structConfig.open(0)
        dg_table(9, 1, ) = m_structConfig.close(0)
        dg_table(10, 1, ) = m_structConfig.open(1)
        dg_table(11, 1, ) = m_structConfig.close(1)
        dg_table(12, 1, ) = m_structConfig.open(2)
        dg_table(13, 1, ) = m_structConfig.close(2)
        dg_table(14, 1, ) = m_structConfig.open(3)
        dg_table(15, 1, ) = m_structConfig.close(3)
        dg_table(16, 1, ) = m_structConfig.open(4)
        dg_table(17, 1, ) = m_structConfig.close(4)
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' The version 2 layout has a single speed row at 3 instead of the two analog output rows, so
    ''' every following row is one lower than in version 3.
    ''' </summary>
    Public Overrides Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 1, ) = m_structConfig.empty_house
        dg_table(1, 1, ) = m_structConfig.measure
        dg_table(2, 1, ) = m_structConfig.levels
        dg_table(3, 1, ) = m_structConfig.speed
        dg_table(4, 1, ) = m_structConfig.tunnel_level
        dg_table(5, 1, ) = m_structConfig.zones
        dg_table(6, 1, ) = m_structConfig.auto_reduction
        dg_table(7, 1, ) = m_structConfig.open(0)
        dg_table(8, 1, ) = m_structConfig.close(0)
        dg_table(9, 1, ) = m_structConfig.open(1)
        dg_table(10, 1, ) = m_structConfig.close(1)
        dg_table(11, 1, ) = m_structConfig.open(2)
        dg_table(12, 1, ) = m_structConfig.close(2)
        dg_table(13, 1, ) = m_structConfig.open(3)
        dg_table(14, 1, ) = m_structConfig.close(3)
        dg_table(15, 1, ) = m_structConfig.open(4)
        dg_table(16, 1, ) = m_structConfig.close(4)
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Version 2 is read with the speed-row layout and versions 3 to 5 with the analog-output
        ' layout. Any other version leaves m_structConfig unchanged.
        If Table_Version = 2 Then
            UpdateStructVer2(dg_table)
        ElseIf Table_Version = 3 Or Table_Version = 4 Or Table_Version = 5 Then
            UpdateStructVer3(dg_table)
        End If
    End Sub

#End Region

#Region "Private sub"
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable)
        ' "Yes" stores 1 and "No" 0; otherwise the cell holds the byte itself.
        If dg_table(0, 1, ).ToString = "Yes" Then
            m_structConfig.empty_house = CByte("1")
        ElseIf dg_table(0, 1, ).ToString = "No" Then
            m_structConfig.empty_house = CByte("0")
        Else
            m_structConfig.empty_house = CByte(dg_table(0, 1, ))
        End If
        ' Each CByte throws if the cell is not a number or falls outside 0 to 255, and the fields
        ' assigned before it keep their new values.
        m_structConfig.measure = CByte(dg_table(1, 1, ))
        m_structConfig.levels = CByte(dg_table(2, 1, ))
        m_structConfig.speed = CByte(dg_table(3, 1, ))
        m_structConfig.tunnel_level = CByte(dg_table(4, 1, ))
        m_structConfig.zones = CByte(dg_table(5, 1, ))
        m_structConfig.auto_reduction = CByte(dg_table(6, 1, ))
        Dim i As Integer
        ' Open values start at row 7 and close values at row 8, each stepping by 2 over the other
        ' half of the pair. With five elements, open reads rows 7, 9, 11, 13 and 15 and close
        ' reads rows 8 to 16, matching UpdateDataGridVer2.
        Dim Z As Integer = 7
        For i = 0 To m_structConfig.open.Length - 1
            m_structConfig.open(i) = CShort(dg_table(Z, 1, ))
            Z = Z + 2
        Next
        Z = 8
        For i = 0 To m_structConfig.close.Length - 1
            m_structConfig.close(i) = CShort(dg_table(Z, 1, ))
            Z = Z + 2
        Next
    End Sub
#End Region

End Class
