' Serves as the property table for daily history without exchanging any bytes with the device. Its
' index is the growth day, clamped to 0, and a subclass fixes the index at 24.
Imports DalnoMex
Imports SolnoLio
Imports System
Imports System.Collections.Generic

Public Class DailyHistoryPropertyTable
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'If this is in the first day of growth
        If m_intGrowthDay < 0 Then m_intGrowthDay = 0
        m_intCurrentControllerTableIndex = m_intGrowthDay
    End Sub

    ''' <summary>
    ''' All three ReadData overloads report success without reading, and CopyData does nothing, so
    ''' the table's values come only from InitializeTable.
    ''' </summary>
    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean
        Return True
    End Function
    Public Overrides Function ReadData(Primary As Byte, bytes_to_read As UInt16, offset As UInt16) As Boolean
        Return True
    End Function
    Public Overrides Function ReadData(ByRef buffer() As Byte, Primary As Byte, TableCommand As Int16, TableSize As UInt16, Offset As UInt16, TableVersion As TableVersion) As Boolean
        Return True
    End Function
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
    End Sub

End Class

Public Class HistoryLast24PropertyTable
    Inherits DailyHistoryPropertyTable
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns 24 regardless of the growth-day index set in InitializeTable.
    ''' </summary>
    Public Overrides ReadOnly Property CurrentControllerTableIndex As Int64
        Get
            Return 24
        End Get
    End Property
End Class
