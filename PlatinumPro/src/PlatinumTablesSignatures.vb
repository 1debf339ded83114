' Holds a controller table's signature bytes, which CopyData reads one byte at a time from the
' conversion buffer into an array allocated by InitializeTable, so InitializeTable must run first.
Imports DalnoMex
Imports SolnoLio
Imports System.Xml.XPath
Imports System.Xml.XPath.XPathExpression
Imports System.Collections.Generic

Public Class PlatinumTablesSignatures
    Inherits TablesSignatures
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 267
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' ReDim takes an upper bound, so the array has m_intTotalTableDataSize + 1 slots, and
        ' CopyData clears and fills only the first m_intTotalTableDataSize of them.
        ReDim m_Signatures(m_intTotalTableDataSize)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim cntr As Integer = 1
        Array.Clear(m_Signatures, 0, m_intTotalTableDataSize)
        Dim signature As Byte
        While cntr <= m_intTotalTableDataSize
            ElementConverterA(conv_buf, signature, DataDirection.Receive, cntr)
            ' The counter starts at 1 while the array is zero-based, hence the offset.
            m_Signatures(cntr - 1) = signature
        End While
    End Sub

End Class
