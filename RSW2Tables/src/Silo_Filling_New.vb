' Decodes silo filling history records from a received byte block and adds them as rows to a
' history table. CopyData walks conv_buf, reads each record's fields into a FeedFilling_Struct and
' enqueues it. AddReceivedRecordToDB then dequeues one record per call and turns it into a row of
' date, filled weight and inventory. InitializeTable must run first, since it fixes the column
' list, the record size and the DB table. The Bro variants keep a GrowthDay column that the plain
' ones drop, and the Silo2 classes change only the name, command ID and property table.
Imports DalnoMex
Imports SolnoLio

Public Class HistorySiloFillingNew
    Inherits cRSWHistoryTable

    ''' <summary>
    ''' m_intOffset is not used by the methods shown here; CopyData keeps its own local offset.
    ''' </summary>
    Protected m_intOffset As Integer

    Public Sub New()

        _ShowColumnsHeader = True
        m_strTableName = "Silo1 Filling"

        select_last_row = True
        ' Silo1 uses command ID 26 and the Silo2 subclass overrides it to 27, so this value picks
        ' which silo's history the table holds.
        m_intTableCommandID = 26

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' GrowthDay comes from the base column list; List.Remove just returns False if the name is
        ' absent, so no error arises when the base omits it.
        m_strListDBTableColumnsNames.Remove("GrowthDay")
        m_strListDBTableColumnsNames.AddRange(New String() {"SiloFilling_FillingSiloDate",
                                                                "SiloFilling_Filled", "SiloFilling_Inventory"})

        m_objHistoryRecord = New FeedFilling_Struct()

        ' The record size is taken from an instance of the struct, whose fields add up to 12 bytes
        ' (4 for Clock plus four 2-byte UShorts).
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

        ' This runs after the column list above has been adjusted.
        CreateHistoryDBTable()

        m_intRecordSize = struct_size

        IsHistoryTable = True
        ' The property table is created by type name; the Silo2 subclass replaces it after this
        ' base call returns.
        m_objPropertyTable = CType(CreateObjectReference(GetType(HistorySilo1FillingIndexesNew).Name, False, True), HistoryPropertyBaseTable)

    End Sub
    ''' <summary>
    ''' Each call consumes exactly one queued record, so the queue must hold one per call or Dequeue
    ''' throws InvalidOperationException.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The index is read back from the row and passed through Val, so the added-indexes list
        ' stores it as a number.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        m_objTableRecordToAdd("SiloFilling_FillingSiloDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DateAndTime)
        ' The "{0:0}" format rounds the converted weight to a whole number with no decimals.
        m_objTableRecordToAdd("SiloFilling_Filled") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Feed))
        m_objTableRecordToAdd("SiloFilling_Inventory") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Inventory))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The offset is declared once and never reset inside the loop, so each record's fields are
        ' read on from where the previous record's fields ended in conv_buf.
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim offset As Int16 = 1I
        Dim i As Int16

        Try


            ' For a block of 3 records, offset starts at 1 and, if each field advances it by its
            ' byte size, moves 12 bytes per record.
            For i = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New FeedFilling_Struct()

                ' The fields are read in this order: Clock, RecordIndex, GrowthDay, Feed, Inventory.
                ' GrowthDay is read only to keep the offset aligned; it is never shown in the columns.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Inventory, data_direction, offset, MyBase.IsBigEndian)

                ' If the current index equals the record's, it moves one past it; otherwise it
                ' jumps to the record's index. For example, current 5 with record 5 gives 6, while
                ' current 5 with record 9 gives 9.
                m_intCurrentPCIndex = If(m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex, m_objHistoryRecord.RecordIndex + 1, m_objHistoryRecord.RecordIndex)

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)

                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch e As Exception

            ' The record is released before the exception is rethrown; a bare Throw keeps the
            ' original stack trace for the caller.
            Utilities.DisposeObject(m_objHistoryRecord)


            Throw

        End Try

    End Sub
    Public Overrides Sub SetRowsAndColsNum()


        ' The count is three, matching the three names added in InitializeTable once GrowthDay has
        ' been removed.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count


    End Sub

    ''' <summary>
    ''' The field order and types set how many bytes CopyData reads for each field and in what
    ''' sequence, so changing either shifts every later field.
    ''' </summary>
    Protected Structure FeedFilling_Struct 'FeedFillingHists_struct
        Dim Clock As UInt32
        Dim RecordIndex As UShort
        Dim GrowthDay As UShort
        Dim Feed As UShort
        Dim Inventory As UShort
    End Structure

End Class

''' <summary>
''' This is the same as the Silo1 class except that GrowthDay stays in the column list and is
''' written to each row.
''' </summary>
Public Class HistorySiloFillingNewBro
    Inherits cRSWHistoryTable

    Protected m_intOffset As Integer

    Public Sub New()

        _ShowColumnsHeader = True
        m_strTableName = "Silo1 Filling"

        select_last_row = True
        m_intTableCommandID = 26

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        m_strListDBTableColumnsNames.AddRange(New String() {"SiloFilling_FillingSiloDate",
                                                                "SiloFilling_Filled", "SiloFilling_Inventory"})

        m_objHistoryRecord = New FeedFilling_Struct()

        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

        CreateHistoryDBTable()

        m_intRecordSize = struct_size

        IsHistoryTable = True
        m_objPropertyTable = CType(CreateObjectReference(GetType(HistorySilo1FillingIndexesNew).Name, False, True), HistoryPropertyBaseTable)

    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' This relies on a GrowthDay column from the base column list, which this class does not
        ' remove.
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay

        m_objTableRecordToAdd("SiloFilling_FillingSiloDate") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Clock, Date_Part.DateAndTime)
        m_objTableRecordToAdd("SiloFilling_Filled") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Feed))
        m_objTableRecordToAdd("SiloFilling_Inventory") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Inventory))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim offset As Int16 = 1I
        Dim i As Int16

        Try


            ' Offset is not reset between records here either, so a record's fields follow
            ' straight after the previous record's Inventory.
            For i = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New FeedFilling_Struct()

                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Clock, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, offset, MyBase.IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Inventory, data_direction, offset, MyBase.IsBigEndian)

                m_intCurrentPCIndex = If(m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex, m_objHistoryRecord.RecordIndex + 1, m_objHistoryRecord.RecordIndex)

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)

                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch e As Exception

            Utilities.DisposeObject(m_objHistoryRecord)


            Throw

        End Try

    End Sub
    Public Overrides Sub SetRowsAndColsNum()


        ' Four columns: the three added names plus the retained GrowthDay.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count


    End Sub

    Protected Structure FeedFilling_Struct 'FeedFillingHists_struct
        Dim Clock As UInt32
        Dim RecordIndex As UShort
        Dim GrowthDay As UShort
        Dim Feed As UShort
        Dim Inventory As UShort
    End Structure

End Class

''' <summary>
''' Everything else is inherited; only the table name, command ID 27 and the property table differ.
''' </summary>
Public Class HistorySilo2FillingNew
    Inherits HistorySiloFillingNew

    Public Sub New()
        MyBase.New()

        m_strTableName = "Silo2 Filling"

        m_intTableCommandID = 27

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' This overwrites the Silo1 property table that the base InitializeTable just set, so the
        ' order of the two calls matters.
        m_objPropertyTable = CType(CreateObjectReference(GetType(HistorySilo2FillingIndexesNew).Name, False, True), HistoryPropertyBaseTable)

    End Sub

End Class
''' <summary>
''' This is the Silo2 counterpart of the Bro class, so it keeps the GrowthDay column and differs
''' only in name, command ID and property table.
''' </summary>
Public Class HistorySilo2FillingNewBro
    Inherits HistorySiloFillingNewBro

    Public Sub New()
        MyBase.New()

        m_strTableName = "Silo2 Filling"

        m_intTableCommandID = 27

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' As in the non-Bro Silo2 class, this assignment must come after the base call or the
        ' Silo1 property table would remain.
        m_objPropertyTable = CType(CreateObjectReference(GetType(HistorySilo2FillingIndexesNew).Name, False, True), HistoryPropertyBaseTable)

    End Sub

End Class
