' Builds a last-24 table from controller history. CopyData unpacks each buffered record into a
' structure and queues it, and AddReceivedRecordToDB dequeues them one by one into formatted rows.
' Row times are not read from the buffer; they come from an internal clock that steps one hour per
' row. Water readings are scaled by a pulse value that LoadRelatedTableData takes from the first
' related object, so that call must come before rows are added.
Imports DalnoMex

Public Class NewLast24
    Inherits HistoryBaseClass
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New Last24Data
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        ' GrowthDay is taken out of the inherited column list, so this table has no such column.
        m_strListDBTableColumnsNames.Remove("GrowthDay")

        Utilities.DisposeObject(m_objHistoryRecord)

        m_strListDBTableColumnsNames.AddRange(New String() {"Time", "Temperature", "Humidity", "Water", "Feed"})
        m_intTableCommandID = 63
        m_strTableName = "Last 24"
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        ' The controller buffer holds 24 records of the structure size.
        m_intControllersHistoryBufferSizeInBytes = 24 * m_intRecordSize
    End Sub
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(value As Long)
            ' The assigned value is ignored; setting the index always restarts reading at position
            ' 0.
            m_intCurrentPCIndex = 0
        End Set
    End Property

#Region "Fields"
    Private m_intWaterPulse As Single
    ''' <summary>
    ''' Starts at midnight, so the first GetTime call yields 01:00.
    ''' </summary>
    Private m_objTime As System.DateTime = CDate("00:00")
    Private Structure Last24Data
        Public Temperature As Single
        Public Humidity As Single
        Public Water As Short
        Public Feed As Single
        Public Ammonia As Int32
    End Structure
    Private m_intCounter As Integer = 1
#End Region
    Private Function GetTime() As DateTime
        ' Adds one hour and keeps only the time of day, so after 23:00 the next value wraps to
        ' 00:00.
        m_objTime = CDate(Format(DateAdd(DateInterval.Hour, 1, m_objTime), "HH:mm"))
        Return m_objTime
    End Function
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("RecordIndex") = Utilities.increase(m_intCounter)
        ' String.Format returns the time text unchanged here, since that text holds no
        ' placeholders.
        Dim strTime As String = String.Format(CStr(GetTime()), "HH:mm")
        ' When the hour has one digit, as in "1:00:00", the fifth character is a colon, so only
        ' "1:00" is kept; "10:00:00" keeps "10:00".
        If CStr(strTime.Substring(0, 5).Last) = ":" Then
            m_objTableRecordToAdd("Time") = strTime.Substring(0, 4)
        Else
            m_objTableRecordToAdd("Time") = strTime.Substring(0, 5)
        End If
        m_objTableRecordToAdd("Temperature") = String.Format("{0:0.0}", TempToView(CType(m_objQueueRecord.Temperature, Single), False))
        m_objTableRecordToAdd("Humidity") = String.Format("{0:0}", m_objQueueRecord.Humidity)
        ' Water is a count scaled by m_intWaterPulse. If LoadRelatedTableData has not run, the
        ' factor is 0 and every Water value shows 0.
        m_objTableRecordToAdd("Water") = String.Format("{0:0}", m_objQueueRecord.Water * m_intWaterPulse)
        m_objTableRecordToAdd("Feed") = String.Format("{0:0}", m_objQueueRecord.Feed)
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim buf_index As Integer = 1
        For j As Integer = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New Last24Data
            ' Fields are converted in the structure's order and all share buf_index, which starts
            ' at 1 for each block.
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Temperature, data_direction, buf_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Humidity, data_direction, buf_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Water, data_direction, buf_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, buf_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Ammonia, data_direction, buf_index, IsBigEndian)

            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)

        Next
    End Sub
    Public Overrides Sub LoadRelatedTableData()
        m_intWaterPulse = CSng(_RelatedObjects(0).WaterPulse)
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The property table is attached only after the base initialization has run.
        m_objPropertyTable = CType(CreateObjectReference("HistoryLast24PropertyTable", False, True), SolnoLio.HistoryPropertyBaseTable)

    End Sub
End Class
