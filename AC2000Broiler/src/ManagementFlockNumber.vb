' Holds the flock number byte for command 25, the same ID that ManagementFlock uses. CopyData, the
' grid and UpdateStruct act only when Table_Version is 1, with the number in column 1 of the only
' row. ManagementFlock reads the number through Flock and writes it through SetFlockNumber.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementFlockNumber
    Inherits cAC2000Table


    Public Structure FlockNumber
        Dim Flock As Byte
    End Structure

    Public m_structFlock As FlockNumber

    ReadOnly Property Flock() As Byte
        Get
            Return m_structFlock.Flock
        End Get
    End Property

    Public Sub New()
        m_intTableCommandID = 25
        m_strTableName = "AC_Menu_2_5"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_structFlock.Flock, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table(0, 1) = m_structFlock.Flock
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(dg_table As datagridTable)
        ' Implicit conversion to Byte, so a cell value outside 0 to 255 throws.
        m_structFlock.Flock = dg_table(0, 1)
    End Sub

    ''' <summary>
    ''' Unlike UpdateStruct, this has no version check, so it sets the field in any Table_Version.
    ''' CopyData still converts the field only in version 1.
    ''' </summary>
    Public Sub SetFlockNumber(NewFlockNumber As Byte)
        m_structFlock.Flock = NewFlockNumber
    End Sub
End Class
