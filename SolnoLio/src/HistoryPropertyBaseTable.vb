''' <summary>
''' The property table of a history table: the controller's database signature, the table
''' signature and the controller's current record index, in that order, 4 bytes each.
''' GetSignature(DATABASE_SIGNATURE) and GetSignature(TABLE_SIGNATURE) read the first two.
''' </summary>
Public Class HistoryPropertyBaseTable
    Inherits cSignature

    Protected m_intCurrentControllerTableIndex As Int64

    Public Sub New()
        MyBase.New()
        m_intTotalTableDataSize = 12
    End Sub

    Public Overridable ReadOnly Property CurrentControllerTableIndex As Int64
        Get
            Return m_intCurrentControllerTableIndex
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intIndex As UInteger

        m_listStrSignature.Clear()
        m_listIntSignature.Clear()
        m_intIndex = 1
        Utilities.ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)
        Utilities.ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)
        Utilities.ElementConverterA(conv_buf, intIndex, data_direction, m_intIndex)
        m_intCurrentControllerTableIndex = intIndex
    End Sub

End Class
