' Defines the feed-and-water history table: one class only sets the feed-water history type as its
' command ID, the other decodes fixed-layout records from the shared conversion buffer into rows.
' InitializeTable must run first; it adjusts the column list by unit type, sizes the record from
' FeedWater_Struct and creates the table. CopyData then converts each record in the block into a
' struct and enqueues it, and each AddReceivedRecordToDB call dequeues one struct and adds one
' formatted row.
Imports SolnoLio
Imports DalnoMex

Public Class HistoryFeedWaterIndexesNew
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        MyBase.new()
        m_intTableCommandID = GeneralData.e_History_type.FeedWater
    End Sub

End Class

Public Class HistoryFeedWaterNew
    Inherits cRSWHistoryTable
    Protected m_intOffset As Integer

    ''' <summary>
    ''' Six 16-bit fields; their declared order matches the conversion order in CopyData.
    ''' </summary>
    Structure FeedWater_Struct
        ''' <summary>Date and time of record</summary>
        Dim Ddate As UInt16
        ''' <summary>Day of growth</summary>
        Dim GrowthDay As Int16
        ''' <summary>Record index</summary>
        Dim RecordIndex As UInt16
        ''' <summary>Water</summary>
        Dim Water As UInt16
        ''' <summary>Feed</summary>
        Dim Feed As UInt16
        ''' <summary>Water/Feeding</summary>
        Dim Water_Feed As UInt16
    End Structure
    Public Sub New()
        MyBase.New()
        MyBase._ShowColumnsHeader = True
        MyBase.m_strTableName = "Feed And Water"
        MyBase.select_last_row = True
        MyBase.m_intTableCommandID = 62
    End Sub
    ''' <summary>
    ''' Function/Sub Name     :    InitializeTable
    ''' Abstract                 Update database types and record
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Y1500 units keep GrowthDay; other units drop it, and List.Remove does nothing if the
        ' name is absent.
        If m_enumRSW2Type = RSW2_TYPES.Y1500 Then
            'change for 1500 November 2016
            MyBase.m_strListDBTableColumnsNames.AddRange(New String() {"Feed", "Water", "W/F"})
        Else
            MyBase.m_strListDBTableColumnsNames.Remove("GrowthDay")
            MyBase.m_strListDBTableColumnsNames.AddRange(New String() {"Feed", "Water", "W/F"})
        End If
        MyBase.m_objHistoryRecord = New FeedWater_Struct()
        ' The record size is taken from a new empty struct, so it depends only on the field types.
        MyBase.struct_size = Utilities.sizeof(MyBase.m_objHistoryRecord)
        Utilities.DisposeObject(MyBase.m_objHistoryRecord)
        Me.CreateHistoryDBTable()
        MyBase.m_intRecordSize = MyBase.struct_size
    End Sub
    ''' <summary>
    ''' Function/Sub Name     :    CopyData
    ''' Abstract                 Copy from RSW record to struct record
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks> </remarks>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim k As Int16 = 1
        Try
            ' With zero records the range is 0 To -1 and nothing is queued; a count above
            ' Int16.MaxValue makes CShort throw, which the Catch rethrows.
            For i As Int16 = 0 To CShort(m_intNofRecordsInBlock - 1)
                m_objHistoryRecord = New FeedWater_Struct
                ' Every field is converted with the same running index k, so these calls must stay
                ' in struct field order.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Ddate, data_direction, k, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, k, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, k, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Water, data_direction, k, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, k, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Water_Feed, data_direction, k, IsBigEndian)
                ' After the loop this holds the RecordIndex of the last record in the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Function/Sub Name     :    SetRowsAndColsNum
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        If m_enumRSW2Type = RSW2_TYPES.Y1500 Then  '1500 new
            ' Y1500 shows GrowthDay, Feed, Water and W/F (3 + 1 = 4); other units show 2 + 1 = 3.
            Me.m_intTableTotalColumns = 3 + 1
        Else
            Me.m_intTableTotalColumns = 2 + 1
        End If
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub
    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)
        MyBase.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Function/Sub Name     :    AddReceivedRecordToDB
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub AddReceivedRecordToDB()
        Me.m_objQueueRecord = CType(m_objRecordsQueue.Dequeue, FeedWater_Struct)
        Me.m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
        'update the m_intListAddedIndexes expected by the adjusting method in cRSWHistoryTable
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))
        If m_enumRSW2Type = RSW2_TYPES.Y1500 Then  '1500 new
            ' Writing GrowthDay for other units would fail because InitializeTable removed that
            ' column.
            Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.GrowthDay
        End If
        ' Only Feed passes through WeightToViewNoFormat; Water is shown as received, with no
        ' decimal places.
        Me.m_objTableRecordToAdd("Feed") = String.Format("{0:0}", WeightToViewNoFormat(Me.m_objQueueRecord.Feed)) 'kg
        Me.m_objTableRecordToAdd("Water") = String.Format("{0:0}", Me.m_objQueueRecord.Water) 'kg
        ' The raw ratio is scaled by 100 and division gives a Double, so 250 becomes 2.5 and is
        ' shown as "2.50".
        Me.m_objTableRecordToAdd("W/F") = String.Format("{0:0.00}", Me.m_objQueueRecord.Water_Feed / 100)
        m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        Utilities.DisposeObject(Me.m_objQueueRecord)
        Utilities.DisposeObject(Me.m_objTableRecordToAdd)
    End Sub
End Class
