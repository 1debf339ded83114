' Holds four single-byte feed settings that are received once and exposes them as read-only
' properties. CopyData moves these bytes between conv_buf and a private struct. InitializeTable
' only forwards to the base class, and the constructor sets command 53.
Imports SolnoLio, DalnoMex

Public Class ReciveOnce
    Inherits cRSW2Table
    Private m_structReceiveOnce As ReciveOnce_Struct
    Sub New()
        m_intTableCommandID = 53
    End Sub

#Region "Propreties"
    ''' <summary>
    ''' Each property returns its struct field unchanged. All four stay 0 until CopyData has filled
    ''' them.
    ''' </summary>
    Public ReadOnly Property Type As Byte
        Get
            Return m_structReceiveOnce.Type
        End Get
    End Property
    Public ReadOnly Property FeedCycle As Byte
        Get
            Return m_structReceiveOnce.feed_cycle
        End Get
    End Property
    Public ReadOnly Property FeedQuantity As Byte
        Get
            Return m_structReceiveOnce.feed_by_quantity
        End Get
    End Property
    Public ReadOnly Property Unit As Byte
        Get
            Return m_structReceiveOnce.Unit
        End Get
    End Property
#End Region

    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim index As Integer
        ' Copying starts at offset 1, so byte 0 of conv_buf is skipped. The fields are taken in
        ' buffer order, Unit first, which differs from the order in which the properties are
        ' listed.
        index = 1
        ElementConverter(conv_buf, Me.m_structReceiveOnce.Unit, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.m_structReceiveOnce.Type, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.m_structReceiveOnce.feed_by_quantity, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.m_structReceiveOnce.feed_cycle, data_direction, index, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Its four bytes line up one-to-one with the four ElementConverter calls in CopyData.
    ''' </summary>
    Structure ReciveOnce_Struct
        Public Unit As Byte
        Public Type As Byte
        Public feed_by_quantity As Byte
        Public feed_cycle As Byte
    End Structure
End Class
