''' <summary>
''' A history table of one value a day (the breeder's mortality, eggs and
''' hatches). A record holds the day's value and the running total from the first day read;
''' Item(GrowthDay) hands out the day's record as last read.
''' </summary>
Public MustInherit Class DailyDataHistoryClass
    Inherits HistoryBaseClass

    Public Structure DailyData
        Public GrowthDay As Integer
        Public Data As Integer
        Public DatAccumulate As Integer
    End Structure

    Protected m_intAccumulate As Integer
    Protected m_LastDayData As DailyData
    Protected m_dicDailyData As New Dictionary(Of Integer, DailyData)

    ''' <summary>The running total of all the days read.</summary>
    Public ReadOnly Property SumData As Integer
        Get
            Return m_intAccumulate
        End Get
    End Property

    ''' <summary>
    ''' The record of the growth day: one kept by a related table, else the last one read when it
    ''' is that day's, else an empty record of that day.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal GrowthDay As Integer) As DailyData
        Get
            If m_dicDailyData.ContainsKey(GrowthDay) Then Return m_dicDailyData(GrowthDay)
            If m_LastDayData.GrowthDay = GrowthDay Then Return m_LastDayData
            Return New DailyData With {.GrowthDay = GrowthDay}
        End Get
    End Property
End Class

''' <summary>
''' A daily history that is read beside another one (male mortality beside
''' female, hatches beside eggs) and fills its second pair of columns: one Int16 a day, kept by
''' growth day and not saved to a database of its own.
''' </summary>
Public Class DailyDataHistoryRelaytedClass
    Inherits DailyDataHistoryClass

    Public Sub New()
        MyBase.New()
        m_intRecordSize = 2
        m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim data_index As Integer = 1
        Dim TempData As Int16
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            Utilities.ElementConverter(conv_buf, TempData, data_direction, data_index, IsBigEndian)
            m_intCurrentPCIndex += m_intRecordSize
            m_intAccumulate += TempData
            m_LastDayData.GrowthDay = CInt(m_intCurrentPCIndex \ m_intRecordSize)
            m_LastDayData.Data = TempData
            m_LastDayData.DatAccumulate = m_intAccumulate
            m_dicDailyData(m_LastDayData.GrowthDay) = m_LastDayData
            m_intTotalNofRecordsToComplete -= 1
        Next
    End Sub
End Class
