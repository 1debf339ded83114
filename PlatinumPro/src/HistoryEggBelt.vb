Imports DalnoMex

Public Class HistoryEggBelt
    Inherits cPlatinumProHistoryTable

    Private Structure EggBeltHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public EggBelt() As Int32
        ''' <summary>
        ''' ReDim takes the upper bound, so New(n) gives n + 1 elements; callers pass the belt count
        ''' minus one, so 4 belts give New(3) and indices 0 to 3.
        ''' </summary>
        Public Sub New(ByVal NofEggBelt As Integer)
            ReDim EggBelt(NofEggBelt)
        End Sub
    End Structure

    Private TOTAL_EGG_BELT As Integer

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strTableName = "Egg Belt"

        '   Scroll last row
        Me.select_last_row = True

        ' update the variables for the read command
        m_intTableCommandID = 276
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = 5
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The belt count is only known here, not in the constructor, so CopyData and
        ' AddReceivedRecordToDB depend on InitializeTable having run first.
        TOTAL_EGG_BELT = m_objDevicesGroupsManager.MaxDevicesInGroup("EggBelt", TypeOfIO.None)

        m_objHistoryRecord = New EggBeltHistoryRecordData(TOTAL_EGG_BELT - 1)
        ' The record size is measured with the array already sized for every belt, so it changes
        ' with the configured belt count.
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        '   Initialize Columns Names
        With m_strListDBTableColumnsNames
            For i As Int32 = 1 To TOTAL_EGG_BELT
                ' Belt columns are named "1" to N; AddReceivedRecordToDB finds them again with (i
                ' + 1).ToString.
                .Add(i)
            Next
        End With
        Me.CreateHistoryDBTable()

        ' update the variables for the read command
        m_intRecordSize = struct_size

        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_buffer_offset As Integer = 1

        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' creating a new instance of the structure
            m_objHistoryRecord = New EggBeltHistoryRecordData(TOTAL_EGG_BELT - 1)

            ' Copy HistoryEggBelt record growth day from the read Buffer (conv_buf) to HistoryEggBelt record (m_objHistoryRecord.GrowthDay) or vice versa
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_buffer_offset)

            ' Copy HistoryEggBelt record index from the read Buffer (conv_buf) to HistoryEggBelt record index (m_objHistoryRecord.RecordIndex) or vice versa
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_buffer_offset)

            ' One value per belt follows the index in each record, in belt order.
            For j As Integer = 0 To TOTAL_EGG_BELT - 1
                ' Copy HistoryEggBelt record Egg Belt from the read Buffer (conv_buf) to HistoryEggBelt record (m_objHistoryRecord.EggBelt)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.EggBelt(j), data_direction, int_buffer_offset)
            Next

            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' insert record into the queue
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            ' Clear current record
            Utilities.DisposeObject(m_objHistoryRecord)
        Next i

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        '------------  add table record  ------------

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For i As Integer = 0 To TOTAL_EGG_BELT - 1
            ' Run times are stored as numbers and turned into a time text only for display.
            m_objTableRecordToAdd((i + 1).ToString) = Utilities.FromNumToTime(m_objQueueRecord.EggBelt(i))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

End Class
