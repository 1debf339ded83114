' Decodes blocks of feed-supply history records from a raw buffer and turns each record into one
' row of a history data table. CopyData walks conv_buf one record at a time, keeps track of the
' next expected record index and queues each decoded record. AddReceivedRecordToDB then dequeues
' one record per call and writes its date and converted quantities into a new row. InitializeTable
' prepares the column names and the record size, and it calls CreateHistoryDBTable. The two
' classes differ only in that HistoryFeedSupplyNewBro also decodes and shows a growth day, which
' gives it six columns instead of five.
Imports System.Data.OleDb

Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class HistoryFeedSupplyNew
    Inherits cRSWHistoryTable

    Protected m_intOffset As Integer

    ''' <summary>
    ''' Holds seven 16-bit fields, which CopyData fills in the order it calls ElementConverter
    ''' rather than in declaration order. In this class GrowthDay is never read from the buffer, so
    ''' it stays 0.
    ''' </summary>
    Structure FeedSupply_Struct
        Dim Ddate As UInt16
        Dim GrowthDay As Int16
        Dim RecordIndex As Int16
        Dim Qty1 As Int16
        Dim Qty2 As Int16
        Dim Inventory1 As Int16
        Dim Inventory2 As Int16
    End Structure

    Public Sub New()
        ' This class uses the same table name and command ID 34 as HistoryFeedSupplyNewBro, so the
        ' two can only be told apart by their GrowthDay handling.
        _ShowColumnsHeader = True
        m_strTableName = "Feed Supply"
        select_last_row = True
        m_intTableCommandID = 34
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' GrowthDay is dropped because this class never reads or writes it. The five names added
        ' here are the exact string keys that AddReceivedRecordToDB writes to, so the names in
        ' both places must match.
        Me.m_strListDBTableColumnsNames.Remove("GrowthDay")
        Me.m_strListDBTableColumnsNames.AddRange({"FeedSupply_FeedSupplyDate",
                "FeedSupply_Supply1",
                "FeedSupply_Inventory1",
                "FeedSupply_Supply2",
                "FeedSupply_Inventory2"})

        Me.m_objHistoryRecord = New FeedSupply_Struct

        ' The record size is measured from the struct itself, so adding or removing a struct field
        ' changes m_intRecordSize. The measuring instance is disposed at once, because CopyData
        ' builds a fresh one for each record.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord)
        Utilities.DisposeObject(Me.m_objHistoryRecord)
        Me.CreateHistoryDBTable()

        m_intRecordSize = struct_size
        Me.IsHistoryTable = True

        ' Links the related index table by the type name of HistoryFeedIndexesNew.
        Me.m_objPropertyTable = CreateObjectReference(GetType(HistoryFeedIndexesNew).Name, False, True)
    End Sub


    ''' <summary>
    ''' Converts m_intNofRecordsInBlock consecutive records in the direction given by
    ''' data_direction. The ElementConverter calls share in_buffer_offset, so their order is the
    ''' byte layout of a record, and reordering them moves values into the wrong fields.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim in_buffer_offset As Short

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        in_buffer_offset = 1

        Try
            For intblock As Integer = 0 To (Me.m_intNofRecordsInBlock - 1) 'multiply by how many records there are
                Me.m_objHistoryRecord = New FeedSupply_Struct

                ElementConverter(conv_buf, Me.m_objHistoryRecord.Ddate, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Qty1, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Qty2, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Inventory1, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Inventory2, data_direction, in_buffer_offset, Me.IsBigEndian)

                ' The expected index advances past a record whose index matches it and otherwise
                ' jumps to that record's index. For example, a current value of 5 and a record
                ' index of 5 give 6, while 5 and 9 give 9.
                Me.m_intCurrentPCIndex = If(Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex, Me.m_objHistoryRecord.RecordIndex + 1, Me.m_objHistoryRecord.RecordIndex)
                ' Records are queued for AddReceivedRecordToDB, which consumes them oldest first.
                Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)

                Utilities.DisposeObject(Me.m_objHistoryRecord)
            Next

        Catch ex As Exception
            ' If any conversion fails, the partly filled record is disposed and the exception is
            ' rethrown with its original stack trace. Records already queued from the same block
            ' stay in the queue.
            DisposeObject(Me.m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The five columns are the date plus the two supply and two inventory values. The row
        ' count is read from the data table, so it is only current after rows have been added.
        Me.m_intTableTotalColumns = 5

        Me.m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Each call consumes exactly one record queued by CopyData and adds exactly one row.
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue

        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow 'Cleaning record current String
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex 'Because this value is supposed to be geater that what is in the table

        ' Val turns the cell just stored back into a number before it is recorded as an added
        ' index.
        Me.m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' ToShortDateString uses the current culture, so the stored date text depends on machine
        ' settings.
        Me.m_objTableRecordToAdd("FeedSupply_FeedSupplyDate") = FromIntToDate_DosFormat(Me.m_objQueueRecord.Ddate).ToShortDateString 'this will create date items from int value returned from colony
        ' The "{0:0}" format drops decimals by rounding the converted weight, so 12.6 becomes
        ' "13". Each of the four quantities goes through the same conversion and format.
        Me.m_objTableRecordToAdd("FeedSupply_Supply1") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Qty1)))
        Me.m_objTableRecordToAdd("FeedSupply_Inventory1") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Inventory1)))
        Me.m_objTableRecordToAdd("FeedSupply_Supply2") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Qty2)))
        Me.m_objTableRecordToAdd("FeedSupply_Inventory2") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Inventory2)))
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)

        ' The record and the row are disposed only after the row has been added to the table.
        DisposeObject(Me.m_objQueueRecord)
        DisposeObject(Me.m_objTableRecordToAdd)
    End Sub


End Class

''' <summary>
''' Same flow as HistoryFeedSupplyNew, except that GrowthDay is decoded and stored as a sixth
''' column.
''' </summary>
Public Class HistoryFeedSupplyNewBro
    Inherits cRSWHistoryTable

    Protected m_intOffset As Integer

    ''' <summary>
    ''' Here the read order in CopyData matches the declaration order, and GrowthDay is the second
    ''' field.
    ''' </summary>
    Structure FeedSupply_Struct
        Dim Ddate As UInt16
        Dim GrowthDay As Int16
        Dim RecordIndex As Int16
        Dim Qty1 As Int16
        Dim Qty2 As Int16
        Dim Inventory1 As Int16
        Dim Inventory2 As Int16
    End Structure

    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Feed Supply"
        select_last_row = True
        m_intTableCommandID = 34
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' GrowthDay is kept in the column list because AddReceivedRecordToDB writes to it.
        Me.m_strListDBTableColumnsNames.AddRange({"FeedSupply_FeedSupplyDate",
                                                  "FeedSupply_Supply1",
                                                  "FeedSupply_Inventory1",
                                                  "FeedSupply_Supply2",
                                                  "FeedSupply_Inventory2"})

        Me.m_objHistoryRecord = New FeedSupply_Struct

        ' The measured size includes GrowthDay, which this class does read.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord)
        Utilities.DisposeObject(Me.m_objHistoryRecord)
        Me.CreateHistoryDBTable()

        m_intRecordSize = struct_size
        Me.IsHistoryTable = True

        Me.m_objPropertyTable = CreateObjectReference(GetType(HistoryFeedIndexesNew).Name, False, True)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim in_buffer_offset As Short

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        in_buffer_offset = 1

        Try
            For intblock As Integer = 0 To (Me.m_intNofRecordsInBlock - 1) 'multiply by how many records there are
                Me.m_objHistoryRecord = New FeedSupply_Struct

                ElementConverter(conv_buf, Me.m_objHistoryRecord.Ddate, data_direction, in_buffer_offset, Me.IsBigEndian)
                ' Reading GrowthDay between the date and RecordIndex shifts every later field
                ' compared with the layout in HistoryFeedSupplyNew.
                ElementConverter(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Qty1, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Qty2, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Inventory1, data_direction, in_buffer_offset, Me.IsBigEndian)
                ElementConverter(conv_buf, Me.m_objHistoryRecord.Inventory2, data_direction, in_buffer_offset, Me.IsBigEndian)

                ' The same next-index rule applies: a matching index advances by one, and any
                ' other index is taken as it is.
                Me.m_intCurrentPCIndex = If(Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex, Me.m_objHistoryRecord.RecordIndex + 1, Me.m_objHistoryRecord.RecordIndex)
                Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)

                Utilities.DisposeObject(Me.m_objHistoryRecord)
            Next

        Catch ex As Exception
            ' The partial record is disposed and the exception is rethrown unchanged, while
            ' earlier records of the block stay queued.
            DisposeObject(Me.m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The count is the five columns of HistoryFeedSupplyNew plus GrowthDay.
        Me.m_intTableTotalColumns = 6

        Me.m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue

        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow 'Cleaning record current String
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex 'Because this value is supposed to be geater that what is in the table

        Me.m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' GrowthDay is stored as its raw value, with none of the weight conversion or formatting
        ' the quantities get.
        Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.GrowthDay
        Me.m_objTableRecordToAdd("FeedSupply_FeedSupplyDate") = FromIntToDate_DosFormat(Me.m_objQueueRecord.Ddate).ToShortDateString 'this will create date items from int value returned from colony
        ' "{0:0}" rounds the converted weight to a whole number, so 12.6 is stored as "13".
        Me.m_objTableRecordToAdd("FeedSupply_Supply1") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Qty1)))
        Me.m_objTableRecordToAdd("FeedSupply_Inventory1") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Inventory1)))
        Me.m_objTableRecordToAdd("FeedSupply_Supply2") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Qty2)))
        Me.m_objTableRecordToAdd("FeedSupply_Inventory2") = String.Format("{0:0}", WeightToViewNoFormat((Me.m_objQueueRecord.Inventory2)))
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)

        DisposeObject(Me.m_objQueueRecord)
        DisposeObject(Me.m_objTableRecordToAdd)
    End Sub

End Class
