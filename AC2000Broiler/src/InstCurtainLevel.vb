' Holds a 20 by 5 grid of byte curtain levels for the table with command ID 20 and moves it
' between the grid and the conversion buffer conv_buf. The indexer reads and writes single cells,
' and CopyData works only for table version 2: it walks the grid row by row and hands each cell to
' ElementConverter in the requested direction.
Imports DalnoMex.Utilities

Public Class InstCurtainLevel
    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' The first index, 0 to 19, picks the row and the second, 0 to 4, the column; any index
    ''' outside these ranges throws.
    ''' </summary>
    Private p_Curt(19, 4) As Byte 'layer staged curtain control curtain levels
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 20

        MyBase.enable_send_to = True
    End Sub

    Default Public Property Curt(x As Short, y As Short) As Byte
        Get
            Return p_Curt(x, y)
        End Get
        Set(value As Byte)
            p_Curt(x, y) = value
        End Set
    End Property

    Public ReadOnly Property TableVersion As Integer
        Get
            Return Me.Table_Version
        End Get
    End Property

    Public ReadOnly Property Buff As Byte()
        Get
            Return Me.conv_buf
        End Get
    End Property
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' Any table version other than 2 leaves both the grid and the buffer untouched.
        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(data_direction As DalnoMex.DataDirection)
        Dim count As Integer = 1
        Dim j As Integer = 19
        If conv_buf Is Nothing Then
            ' ReDim with upper bound TableSize allocates TableSize + 1 bytes.
            ReDim conv_buf(Me.TableSize)
        End If

        ' Cells are handed over in row order, (0,0) through (0,4) then (1,0), 100 in all, with
        ' count starting at buffer position 1.
        For i As Integer = 0 To 19
            ElementConverter(conv_buf, Me.p_Curt(i, 0), data_direction, count, MyBase.IsBigEndian)
            ElementConverter(conv_buf, Me.p_Curt(i, 1), data_direction, count, MyBase.IsBigEndian)
            ElementConverter(conv_buf, Me.p_Curt(i, 2), data_direction, count, MyBase.IsBigEndian)
            ElementConverter(conv_buf, Me.p_Curt(i, 3), data_direction, count, MyBase.IsBigEndian)
            ElementConverter(conv_buf, Me.p_Curt(i, 4), data_direction, count, MyBase.IsBigEndian)


            j -= 1
        Next
    End Sub
End Class
