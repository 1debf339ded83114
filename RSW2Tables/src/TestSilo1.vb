' Two test tables, each holding two UInt16 values that are copied only for table version 1.
' TestSilo2 has no constructor of its own, so the base constructor gives it command 40 and
' TestSilo1's grid layout. It overrides the copy and grid methods to work on its own array instead
' of the base one.
Imports SolnoLio
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class TestSilo1
    Inherits cRSW2Table

    ''' <summary>
    ''' Both elements are copied in index order, but only element 0 reaches the grid.
    ''' </summary>
    Private m_testSilo1(1) As UInt16

    Public Sub New()
        Me.m_intTableCommandID = 40
        _ShowColumnsHeader = False
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ElementConverter(conv_buf, Me.m_testSilo1(0), data_direction, 1, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.m_testSilo1(1), data_direction, 1, MyBase.IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2   'col 0 row,col1
        Me.m_intTableTotalRows = 1  'one row
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.AddData(Me.m_testSilo1(0), 0, 1)
    End Sub

End Class

''' <summary>
''' The base helpers are private, so the overrides below call this class's own CopyDataVer1 and
''' UpdateDataGridVer1.
''' </summary>
Public Class TestSilo2
    Inherits TestSilo1

    Private m_testSilo2(1) As UInt16


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ElementConverter(conv_buf, Me.m_testSilo2(0), data_direction, 1, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.m_testSilo2(1), data_direction, 1, MyBase.IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2   'col 0 row,col1
        Me.m_intTableTotalRows = 1  'one row
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Shows element 1 of this array, while TestSilo1 shows element 0.
        dg_table.AddData(Me.m_testSilo2(1), 0, 1)
    End Sub

End Class
