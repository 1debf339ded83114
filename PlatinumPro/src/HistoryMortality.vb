' Unpacks blocks of mortality history records from a shared conversion buffer into a private
' structure, queues each one, and later turns each queued record into a row of the history data
' table. InitializeTable must run first, because it creates the table and sets the record size
' that the block layout depends on. CopyData then fills the queue for a whole block, and
' AddReceivedRecordToDB drains it one record per call. Percent values are received as whole
' hundredths and stored divided by 100.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryMortality
    Inherits cPlatinumProHistoryTable

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strTableName = "Mortality"
        select_last_row = True
        m_boolIsColumnOrderSetByMetadata = True
        ' GROWTHDAY is left out when the list organises its columns.
        m_strListOrganiseColumnsToIgnore.AddRange({"GROWTHDAY"})
        m_intTableCommandID = 88
    End Sub

    ''' <summary>
    ''' The declaration order of these fields is not the buffer order; CopyData's call sequence
    ''' alone decides the byte layout.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim MaleMortality As Integer
        Dim FemaleMortality As Integer
        Dim TotalMortality As Integer
        Dim MaleCulled As Integer
        Dim FemaleCulled As Integer
        Dim TotalCulled As Integer
        Dim MaleTotal As Integer
        Dim FemaleTotal As Integer
        Dim TotalTotal As Integer
        Dim MalePercent As Short
        Dim FemalePercent As Short
        Dim TotalPercent As Short
        Dim MaleUpdate As Integer
        Dim FemaleUpdate As Integer
        Dim TotalUpdate As Integer
    End Structure

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        CreateHistoryDBTable()
        m_objHistoryRecord = New MortalityHistoryRecordData()
        ' The extra 2 bytes match the 2 bytes CopyData skips after each record, so m_intRecordSize
        ' covers the whole record slot in the buffer.
        struct_size = sizeof(m_objHistoryRecord) + 2
        m_intRecordSize = struct_size
        DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim buffer_index As Integer = 1
        For index = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New MortalityHistoryRecordData()
            ElementConverterA(conv_buf, m_objHistoryRecord.MaleMortality, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FemaleMortality, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalMortality, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.MaleCulled, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FemaleCulled, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalCulled, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.MaleTotal, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FemaleTotal, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalTotal, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.MaleUpdate, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FemaleUpdate, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalUpdate, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.MalePercent, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.FemalePercent, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalPercent, data_direction, buffer_index)

            ' Skips the 2 trailing bytes of each record slot, the same 2 added to struct_size.
            buffer_index += 2

            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' A zero index aborts the rest of the block with an exception. Records enqueued
            ' earlier in this call stay in the queue.
            If m_intCurrentPCIndex = 0 Then
                Throw New Exception("Invalid Data Received From Controller: Record Index Turn To 0 (Zero) Inside the Buffer!!!")
            End If

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
        ' After the loop, m_intHistoryIndex holds the buffer position just past the last record
        ' read.
        m_intHistoryIndex = buffer_index
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Takes exactly one queued record per call, so this must be called once for each record
        ' CopyData enqueued.
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The index is read back from the new row through Val and added to the list of indexes
        ' added to the table.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        m_objTableRecordToAdd("MaleMortality") = m_objQueueRecord.MaleMortality
        m_objTableRecordToAdd("FemaleMortality") = m_objQueueRecord.FemaleMortality
        m_objTableRecordToAdd("TotalMortality") = m_objQueueRecord.TotalMortality
        m_objTableRecordToAdd("MaleCulled") = m_objQueueRecord.MaleCulled
        m_objTableRecordToAdd("FemaleCulled") = m_objQueueRecord.FemaleCulled
        m_objTableRecordToAdd("TotalCulled") = m_objQueueRecord.TotalCulled
        m_objTableRecordToAdd("MaleTotal") = m_objQueueRecord.MaleTotal
        m_objTableRecordToAdd("FemaleTotal") = m_objQueueRecord.FemaleTotal
        m_objTableRecordToAdd("TotalTotal") = m_objQueueRecord.TotalTotal
        ' For example, a stored 1250 becomes 12.5. The / operator yields a floating-point result,
        ' so the fraction is kept.
        m_objTableRecordToAdd("MalePercent") = m_objQueueRecord.MalePercent / 100
        m_objTableRecordToAdd("FemalePercent") = m_objQueueRecord.FemalePercent / 100
        m_objTableRecordToAdd("TotalPercent") = m_objQueueRecord.TotalPercent / 100
        m_objTableRecordToAdd("MaleUpdate") = m_objQueueRecord.MaleUpdate
        m_objTableRecordToAdd("FemaleUpdate") = m_objQueueRecord.FemaleUpdate
        m_objTableRecordToAdd("TotalUpdate") = m_objQueueRecord.TotalUpdate
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        ' A RecordIndex column is not counted among the table's columns, so the reported count is
        ' one less than the DataTable's own count.
        If m_dtObjTableDB.Columns.Contains("RecordIndex") Then
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
        Else
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
        End If
    End Sub
End Class
