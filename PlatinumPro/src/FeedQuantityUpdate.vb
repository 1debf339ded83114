' Builds an outgoing-only table of per-silo feed quantities as singles, written into the
' conversion buffer starting at offset 1.
Imports DalnoMex
Imports SolnoLio
Public Class FeedQuantityUpdate : Inherits cEmptyTable

    Private m_intArrayFeedQuantityUpdate() As Single

    Public Sub New()
        m_intTableCommandID = &H80
        ' Two slots until SetNumberOfSilos resizes the array.
        ReDim m_intArrayFeedQuantityUpdate(CUInt(2 - 1))
    End Sub

    Default Public Property Quantity(ByVal index As Integer) As Single
        Get
            Return m_intArrayFeedQuantityUpdate(index)
        End Get
        Set(ByVal value As Single)
            m_intArrayFeedQuantityUpdate(index) = value
        End Set
    End Property

    Public WriteOnly Property SetNumberOfSilos() As Integer
        Set(value As Integer)
            ' ReDim without Preserve clears every quantity, so set the silo count before filling
            ' values; a count of 4 gives indexes 0 to 3.
            ReDim m_intArrayFeedQuantityUpdate(value - 1)
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim offset As Integer

        ' Nothing is read back from the buffer; only MemoryToBuffer packs data.
        If data_direction = DataDirection.BufferToMemory Then
            Return
        End If

        offset = 1

        For i = 0 To CInt(m_intArrayFeedQuantityUpdate.Length - 1)
            ElementConverterA(conv_buf, m_intArrayFeedQuantityUpdate(i), data_direction, offset)
        Next
    End Sub
End Class
