Imports DalnoMex

Public Class HistoryEggRoom
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' The field order here matches the order CopyData reads them from conv_buf, and sizeof of this
    ''' structure becomes the record size, so adding or reordering fields changes how every record
    ''' is read.
    ''' </summary>
    Private Structure EggRoomHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public TemperateAverage As Short
        Public TemperateMinimum As Short
        Public TemperateMaximum As Short
        Public HumidityAverage As Short
        Public HumidityMinimum As Short
        Public HumidityMaximum As Short
    End Structure

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New EggRoomHistoryRecordData
        ' The record size is measured on an empty instance, so it depends only on the field types
        ' declared above.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_strTableName = "Egg Room"

        '   Initialize Columns Names
        With m_strListDBTableColumnsNames
            ' These names must match the column keys written in AddReceivedRecordToDB; the display
            ' order is minimum, average, maximum, unlike the order on the wire.
            .AddRange(New String() {"TemperateMinimum", "TemperateAverage", "TemperateMaximum", "HumidityMinimum", "HumidityAverage", "HumidityMaximum"})
        End With
        Me.CreateHistoryDBTable()

        '   Scroll last row
        Me.select_last_row = True

        ' update the variables for the read command
        m_intRecordSize = struct_size
        m_intTableCommandID = 271
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_buffer_offset As Integer = 1

        ' The offset is declared outside the loop and never reset, so the records of a block are
        ' read back to back from conv_buf.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' creating a new instance of the structure
            m_objHistoryRecord = New EggRoomHistoryRecordData

            ' Copy HistoryEggRoom record growth day from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.GrowthDay) or vice versa
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record index from the read Buffer (conv_buf) to HistoryEggRoom record index (m_objHistoryRecord.RecordIndex) or vice versa
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record average temperature from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.TemperateAverage)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TemperateAverage, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record minimum temperature from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.TemperateMinimum)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TemperateMinimum, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record maximum temperature from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.TemperateMaximum)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TemperateMaximum, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record average humidity from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.HumidityAverage)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.HumidityAverage, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record minimum humidity from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.HumidityMinimum)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.HumidityMinimum, data_direction, int_buffer_offset)

            ' Copy HistoryEggRoom record maximum humidity from the read Buffer (conv_buf) to HistoryEggRoom record (m_objHistoryRecord.HumidityMaximum)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.HumidityMaximum, data_direction, int_buffer_offset)

            ' A zero index aborts the whole block with an exception, but records already enqueued
            ' from this block stay in the queue.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' validate record index
            If m_intCurrentPCIndex = 0 Then _
                Throw New Exception("Incorrect record index received from controller")

            ' insert record into the queue
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            ' Clear current record
            Utilities.DisposeObject(m_objHistoryRecord)
        Next i

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim str As String = ""
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        ' A minimum temperature of 9000 marks a record with no reading; only the minimum is
        ' tested, and all three temperature cells then show N/A.
        If m_objQueueRecord.TemperateMinimum = 9000 Then str = Utilities.LANG_KEY_NA

        '------------  add table record  ------------
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        ' Temperatures arrive in hundredths, so 2350 is shown as 23.5. IIf evaluates both
        ' branches, so the conversion runs even when the cell shows N/A.
        m_objTableRecordToAdd("TemperateMinimum") = IIf(str <> "", str, MyBase.TempToViewFormatted(m_objQueueRecord.TemperateMinimum / 100, False))
        m_objTableRecordToAdd("TemperateAverage") = IIf(str <> "", str, MyBase.TempToViewFormatted(m_objQueueRecord.TemperateAverage / 100, False))
        m_objTableRecordToAdd("TemperateMaximum") = IIf(str <> "", str, MyBase.TempToViewFormatted(m_objQueueRecord.TemperateMaximum / 100, False))

        ' The marker is cleared so that a missing temperature does not also blank the humidity
        ' cells.
        str = ""
        ' A minimum humidity of 1000 marks a missing reading. Values are in tenths, so 655 is
        ' shown as 65.5.
        If m_objQueueRecord.HumidityMinimum = 1000 Then str = Utilities.LANG_KEY_NA
        m_objTableRecordToAdd("HumidityMinimum") = IIf(str <> "", str, m_objQueueRecord.HumidityMinimum / 10)
        m_objTableRecordToAdd("HumidityAverage") = IIf(str <> "", str, m_objQueueRecord.HumidityAverage / 10)
        m_objTableRecordToAdd("HumidityMaximum") = IIf(str <> "", str, m_objQueueRecord.HumidityMaximum / 10)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

End Class
