' Holds one 16-bit heater active time per growth day and moves those values to or from the shared
' conversion buffer. InitializeTable must run first, because it sizes the array from
' m_intGrowthDay after the base initialization. CopyData then walks that same count, two bytes per
' day.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryHeatersBaseClass
    Inherits SolnoLio.cEmptyTable
    ''' <summary>
    ''' Time of heater activation in seconds - compressed to short [16] from UINT32
    ''' </summary>
    Private m_arrayIntHeaterActiveTime() As Int16
    ''' <summary>
    ''' Index runs from 0 to m_intGrowthDay - 1, and being the default property it lets callers
    ''' write table(i).
    ''' </summary>
    Default Public ReadOnly Property HeaterActiveTime(ByVal Index As Integer) As Int16
        Get
            Return m_arrayIntHeaterActiveTime(Index)
        End Get
    End Property
    Public ReadOnly Property NumberOfRowData() As Int16
        Get
            Return m_arrayIntHeaterActiveTime.Length
        End Get
    End Property

#Region "Class Methods"

    Public Sub New()
        ' Each day's entry is one Int16, so a record takes 2 bytes.
        struct_size = 2
        m_intRecordSize = struct_size
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Heater active time per day
        ReDim m_arrayIntHeaterActiveTime(0 To m_intGrowthDay - 1)

    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        Dim arr_loc As Integer = 1, i As Integer
        For i = 0 To m_intGrowthDay - 1
            ElementConverter(conv_buf, m_arrayIntHeaterActiveTime(i), data_direction, arr_loc, IsBigEndian)
        Next


    End Sub
#End Region


End Class
