' Holds the two scales' weight pointers, read with table command &H4E, and exposes them by index.
' Last_100_Weights uses them to decide whether to read readings and how many to show.
Imports DalnoMex
Imports SolnoLio

Public Class WeightPointer
    Inherits cAC2000Table
    Private weight_pointer_array(1) As Integer


    Sub New()
        MyBase.New()
        m_intTableCommandID = &H4ES

    End Sub

    ''' <summary>
    ''' An index outside 0..1 is swallowed: Get returns 0 and Set is ignored.
    ''' </summary>
    Default Public Property Item(i As Integer) As Integer
        Get
            Dim value As Integer
            Try
                value = weight_pointer_array(i)
            Catch ex As Exception
            End Try
            Return value
        End Get
        Set(value As Integer)
            Try
                weight_pointer_array(i) = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim j As Integer
        Dim buf_ptr As Integer

        buf_ptr = 1

        Try
            ' Converts both integers in order, scale 1 then scale 2, starting at buffer index 1.
            ' Only version 1 is handled.
            For j = 0 To weight_pointer_array.Length - 1
                ElementConverter(conv_buf, weight_pointer_array(j), data_direction, buf_ptr, IsBigEndian)
            Next

        Catch ex As Exception

        End Try
    End Sub

End Class
