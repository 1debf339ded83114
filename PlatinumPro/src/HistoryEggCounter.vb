Imports DalnoMex

Public Class HistoryEggCounter
    Inherits cPlatinumProHistoryTable

    Private Structure EggCountHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public EggCounter() As UInt32

        Public Sub New(ByVal NofEggCounter As Integer)
            ' ReDim takes the upper bound, so New(TOTAL_EGG_COUNTER - 1) gives one element per
            ' counter.
            ReDim EggCounter(NofEggCounter)
        End Sub
    End Structure

    Private TOTAL_EGG_COUNTER As Integer

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strTableName = "Egg Counter"
        ' scroll to last row
        Me.select_last_row = True
        ' update the variables for the read command
        m_intTableCommandID = 279
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        TOTAL_EGG_COUNTER = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.None)

        ' The record size is measured with the array sized for every counter, so it follows the
        ' configured counter count.
        m_objHistoryRecord = New EggCountHistoryRecordData(TOTAL_EGG_COUNTER - 1)
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        'Initialize column names
        With m_strListDBTableColumnsNames
            ' This count must equal TOTAL_EGG_COUNTER; a different value gives columns that
            ' AddReceivedRecordToDB never fills, or writes to missing ones.
            For i As Int32 = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.None)
                .Add(i)
            Next
        End With
        Me.CreateHistoryDBTable()

        ' GrowthDay and the counters are shown and RecordIndex is not, as in SetRowsAndColsNum.
        m_intTableTotalColumns = m_strListDBTableColumnsNames.Count - 1

        m_intRecordSize = struct_size
        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_buffer_offset As Integer = 1
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' creating a new instance of the structure
            m_objHistoryRecord = New EggCountHistoryRecordData(TOTAL_EGG_COUNTER - 1)
            ' Copy History record growth day and index from the read Buffer (conv_buf) to history record (m_objHistoryRecord) or vice versa
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_buffer_offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_buffer_offset)

            ' The loop bound is queried again instead of using TOTAL_EGG_COUNTER, so it must
            ' return the same value or EggCounter(j) goes past the array.
            For j As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.None) - 1
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.EggCounter(j), data_direction, int_buffer_offset)
            Next

            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' insert record into the queue
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            ' clear current record
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        '------------  add table record  ------------
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For i As Integer = 0 To TOTAL_EGG_COUNTER - 1
            ' Counter column for counter i is named i + 1; the raw count is stored without
            ' conversion.
            m_objTableRecordToAdd((i + 1).ToString) = m_objQueueRecord.EggCounter(i)
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

End Class
