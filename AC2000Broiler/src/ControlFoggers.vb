' Holds a five-row fogger settings table and moves it between a controller byte buffer and an
' editable grid. CopyData converts each row's fields through ElementConverter in a fixed order in
' either direction. ConvertDataFromStructureToDataTable fills the grid from the structures, and
' UpdateStruct writes grid edits back. All three dispatch on Table_Version and do nothing unless
' it is 1 or 2. The on/off values are kept in tenths inside the structures and shown in whole
' units in the grid.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class ControlFoggers
    Inherits cAC2000Table
#Region "structures"

    ''' <summary>
    ''' One grid row: a start and end time pair, a temperature threshold, a humidity limit and an
    ''' on/off pair. Both arrays stay Nothing until initialize runs.
    ''' </summary>
    Public Structure Fooger
        Dim time() As Int16
        Dim from_temp As Single
        Dim till_humid As Int16
        Dim on_off() As Int16

        Sub initialize()
            ' ReDim with bound 1 gives two elements, indexes 0 and 1, which the copy and grid
            ' methods address directly.
            ReDim time(1)
            ReDim on_off(1)
        End Sub

    End Structure

#End Region

#Region "Properties And Members"
    ''' <summary>
    ''' Bound 4 means five elements, matching the five rows set in SetRowsAndColsNum.
    ''' </summary>
    Dim m_structFooger(4) As Fooger
#End Region

#Region "Constructor"

    Sub New()
        m_intTableCommandID = 38
        ' Every element must be initialized here, before any copy or grid call indexes its time or
        ' on_off array.
        For indexX As Integer = 0 To m_structFooger.Length - 1
            m_structFooger(indexX).initialize()
        Next

        m_strTableName = "Foggers"

        enable_send_to = True
    End Sub
#End Region

#Region "main functions"
#Region "copy data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If (Table_Version = 1 Or Table_Version = 2) Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Field data starts at byte 1 of conv_buf. The same offset variable is passed to every
        ' conversion in row and field order, so this call sequence defines the buffer layout.
        Dim byteOffsetFromStartOfBuff As Integer = 1
        For indexY As Integer = 0 To m_structFooger.Length - 1
            ElementConverter(conv_buf, m_structFooger(indexY).time(0), data_direction, byteOffsetFromStartOfBuff, IsBigEndian)
            ElementConverter(conv_buf, m_structFooger(indexY).time(1), data_direction, byteOffsetFromStartOfBuff, IsBigEndian)
            ElementConverter(conv_buf, m_structFooger(indexY).from_temp, data_direction, byteOffsetFromStartOfBuff, IsBigEndian)
            ElementConverter(conv_buf, m_structFooger(indexY).till_humid, data_direction, byteOffsetFromStartOfBuff, IsBigEndian)
            ElementConverter(conv_buf, m_structFooger(indexY).on_off(0), data_direction, byteOffsetFromStartOfBuff, IsBigEndian)
            ElementConverter(conv_buf, m_structFooger(indexY).on_off(1), data_direction, byteOffsetFromStartOfBuff, IsBigEndian)

        Next
    End Sub
#End Region

#Region "datagrid functions"
    Public Overrides Sub SetRowsAndColsNum()
        'columns are made of the struct
        m_intTableTotalColumns = 6
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)

        If (Table_Version = 1 Or Table_Version = 2) Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        For row As Integer = 0 To m_intTableTotalRows - 1
            ' Times pass through FromNumToTime here, and UpdateStructVer1 turns them back with
            ' FromTimeToNum.
            dg_table(row, 0) = FromNumToTime(m_structFooger(row).time(0))
            dg_table(row, 1) = FromNumToTime(m_structFooger(row).time(1))
            dg_table(row, 2) = m_structFooger(row).from_temp
            If Table_Version = 2 Then
                dg_table(row, 2) = m_structFooger(row).from_temp
            End If

            dg_table(row, 3) = m_structFooger(row).till_humid
            ' Structure values are in tenths, so a stored 25 shows as 2.5.
            dg_table(row, 4) = m_structFooger(row).on_off(0) / 10
            dg_table(row, 5) = m_structFooger(row).on_off(1) / 10
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = 1 Or Table_Version = 2) Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        For index As Integer = 0 To m_intTableTotalRows - 1
            m_structFooger(index).time(0) = FromTimeToNum(dg_table(index, 0))
            m_structFooger(index).time(1) = FromTimeToNum(dg_table(index, 1))
            m_structFooger(index).from_temp = dg_table(index, 2)
            If Table_Version = 2 Then
                m_structFooger(index).from_temp = dg_table(index, 2)
            End If

            m_structFooger(index).till_humid = dg_table(index, 3)
            ' Val parses the cell text, so entering 2.5 stores 25, reversing the division in
            ' UpdateDataGridVer1.
            m_structFooger(index).on_off(0) = Val(dg_table(index, 4)) * 10
            m_structFooger(index).on_off(1) = Val(dg_table(index, 5)) * 10
        Next
    End Sub
#End Region
#End Region

End Class
