' Decodes blocks of feed-and-water history records from conv_buf, queues them, and turns each
' queued record into a row of the history data table. InitializeTable has to run first: it adds
' the Feed, Water and W/F columns, sizes the record and creates the table. CopyData then fills
' m_objRecordsQueue. Each AddReceivedRecordToDB call moves one record into m_dtObjTableDB, and
' SetRowsAndColsNum reads that table's row count.
Imports SolnoLio
Imports DalnoMex

Public Class HistoryFeedWaterNewBro
    Inherits cRSWHistoryTable

    Protected m_intOffset As Integer

    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Feed And Water"
        select_last_row = True
        m_intTableCommandID = 62
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strListDBTableColumnsNames.AddRange({"Feed",
                                               "Water",
                                               "W/F"})

        IsHistoryTable = True

        ' This temporary instance is used only to measure struct_size, which becomes
        ' m_intRecordSize once the history table exists.
        m_objHistoryRecord = New FeedWater_Struct
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        DisposeObject(m_objHistoryRecord)

        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        m_objPropertyTable = CreateObjectReference(GetType(HistoryFeedWaterIndexesNewBro).Name, False, True)

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim offset As Short = 1
        Try

            ' Each pass decodes one record. All records share one offset variable, so the order of
            ' the six calls below fixes each field's position in the block.
            For i As Short = 0 To m_intNofRecordsInBlock - 1

                m_objHistoryRecord = New FeedWater_Struct

                ElementConverter(conv_buf, m_objHistoryRecord.Ddate, data_direction, offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Water, data_direction, offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, offset, IsBigEndian)
                ElementConverter(conv_buf, m_objHistoryRecord.Water_Feed, data_direction, offset, IsBigEndian)

                ' Tracks the next expected record index. If the current index equals this record's
                ' index, it moves one past it (5 and 5 give 6). Otherwise it jumps to the record's
                ' index (5 and 9 give 9).
                m_intCurrentPCIndex = If((m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex), m_objHistoryRecord.RecordIndex + 1, m_objHistoryRecord.RecordIndex)

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)

            Next

        Catch ex As Exception
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Each call moves exactly one record from the queue into a new row, so the queue must hold a
    ''' record when this runs.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        With m_objTableRecordToAdd

            .Item("RecordIndex") = m_objQueueRecord.RecordIndex
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
            .Item("GrowthDay") = m_objQueueRecord.GrowthDay
            .Item("Feed") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Feed))
            .Item("Water") = String.Format("{0:0}", m_objQueueRecord.Water)
            ' Water_Feed arrives scaled by 100, so a raw 245 shows as "2.45". Feed passes through
            ' WeightToViewNoFormat while Water is shown raw, and both are rounded to whole
            ' numbers.
            .Item("W/F") = String.Format("{0:0.00}", m_objQueueRecord.Water_Feed / 100)

        End With
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub

#Region " Structures "

    ''' <summary>
    ''' Six 16-bit fields, of which only GrowthDay is signed.
    ''' </summary>
    Public Structure FeedWater_Struct
        Dim Ddate As UInt16
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim Water As UInt16
        Dim Feed As UInt16
        Dim Water_Feed As UInt16
    End Structure

#End Region

End Class
