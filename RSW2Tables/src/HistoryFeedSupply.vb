' Converts blocks of feed supply history records between a byte buffer and a displayed table.
' InitializeTable replaces the inherited GrowthDay column with six date, supply and inventory
' columns and sizes one record from FeedSupply_Struct. CopyData decodes every record of a block
' into a new struct and queues it. AddReceivedRecordToDB later dequeues one struct per call,
' formats it and appends it as a row, so decoding must come before rows are added.
Imports SolnoLio, DalnoMex

Public Class HistoryFeedSupply
    Inherits cHistoryTable

    Protected m_intOffset As Integer

    Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New FeedSupply_Struct
        select_last_row = True
        m_intTableCommandID = 34
        m_strTableName = "HistoryFeedSupply"
        IsHistoryTable = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strListDBTableColumnsNames.Remove("GrowthDay")
        m_strListDBTableColumnsNames.AddRange(New String() {"Date1", "Supply1", "Inv1", "Date2", "Supply2", "Inv2"})
        'to add size initialization before calling to CreatehistoryDBtable

        struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        CreateHistoryDBTable()
        'to add size initialization after calling to CreatehistoryDBtable, when the m_intRecordSize isn't pre-set (=0)
        m_intRecordSize = struct_size
        ' The struct built in the constructor is only used here to measure the record size;
        ' CopyData creates a fresh struct for each record.
        DisposeObject(m_objHistoryRecord)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' index starts at 0, is shared by every ElementConverter call and is never reset inside
        ' the loop, so each record is read from where the previous record's calls left it.
        Dim index As Int16
        Try
            For record_num As Int16 = 0 To m_intNofRecordsInBlock - 1
                'Set a new object for each element in the array
                m_objHistoryRecord = New FeedSupply_Struct
                With m_objHistoryRecord
                    ' The call order fixes the buffer layout: date, index, the two quantities,
                    ' then the two inventories. Reordering these calls changes which buffer bytes
                    ' land in which field.
                    ElementConverter(conv_buf, .Ddate,
                                     data_direction, index, IsBigEndian)
                    ElementConverter(conv_buf, .RecordIndex,
                                     data_direction, index, IsBigEndian)
                    ElementConverter(conv_buf, .Qty1,
                                     data_direction, index, IsBigEndian)
                    ElementConverter(conv_buf, .Qty2,
                                     data_direction, index, IsBigEndian)
                    ElementConverter(conv_buf, .Inventory1,
                                     data_direction, index, IsBigEndian)
                    ElementConverter(conv_buf, .Inventory2,
                                     data_direction, index, IsBigEndian)
                    ' Overwritten on every pass, so after the loop it holds the RecordIndex of the
                    ' block's last record.
                    m_intCurrentPCIndex = CLng(.RecordIndex)
                    m_objRecordsQueue.Enqueue(m_objHistoryRecord)

                End With
                DisposeObject(m_objHistoryRecord)

            Next record_num
        Catch ex As Exception
            ' Releases the partly filled record and rethrows with the original stack, while
            ' records already queued stay in the queue.
            DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 5
        ' The row count follows the rows actually stored, so it grows by one with each
        ' AddReceivedRecordToDB call.
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)

        ' The extra parentheses make VB pass dg_table as a value, so UpdateHelpArray cannot
        ' reassign the caller's variable even if its parameter is ByRef.
        UpdateHelpArray((dg_table))
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' Val reads the stored index back as a number, so the list of added indexes holds numbers
        ' rather than row text.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        m_objTableRecordToAdd("Date1") = (FromIntToDate_DosFormat(m_objQueueRecord.Ddate)).ToShortDateString()
        ' The "0" custom format shows a numeric weight as a whole number, so 12.6 is displayed as
        ' 13.
        m_objTableRecordToAdd("Supply1") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Qty1))
        m_objTableRecordToAdd("Inv1") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Inventory1))

        ' Date2 is filled from the same Ddate as Date1, so both date columns always show the same
        ' day.
        m_objTableRecordToAdd("Date2") = (FromIntToDate_DosFormat(m_objQueueRecord.Ddate)).ToShortDateString()
        m_objTableRecordToAdd("Supply2") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Qty2))
        m_objTableRecordToAdd("Inv2") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Inventory2))


        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Holds six 16-bit fields in the same order in which CopyData reads them.
    ''' </summary>
    Structure FeedSupply_Struct
        Public Ddate As UInt16
        Public RecordIndex As UInt16
        Public Qty1 As Int16
        Public Qty2 As Int16
        Public Inventory1 As Int16
        Public Inventory2 As Int16
    End Structure
End Class
