' Decodes sensor history blocks that hold temperature, humidity and CO2 statistics per growth day,
' and loads them into a history table. SensorsHistoryData defines the record layout, registers the
' nine value columns, creates the table and sizes the controller buffer. Its CopyData converts
' each record of a block and puts it on the queue. SensorsHistory binds this to the "Sensors"
' table and supplies AddReceivedRecordToDB, which takes one queued record per call and writes it
' as a row, with LANG_KEY_NA for unavailable readings.
Imports DalnoMex

Public Class SensorsHistoryData
    Inherits HistoryBaseClass

    ''' <summary>
    ''' Holds one record per growth day. The fields are declared average-first, but CopyData
    ''' converts them minimum, average, maximum, so CopyData sets the block order, not this
    ''' declaration.
    ''' </summary>
    Protected Structure SensorHistoryRecordData
        Public GrowthDay As Short
        Public TempAverageValue As Short
        Public TempMinimumValue As Short
        Public TempMaximumValue As Short
        Public HumAverageValue As Short
        Public HumMinimumValue As Short
        Public HumMaximumValue As Short
        Public CO2AverageValue As Short
        Public CO2MinimumValue As Short
        Public CO2MaximumValue As Short
    End Structure

    Public Sub New(ByVal TableName As String)
        _ShowColumnsHeader = True

        ' A temporary instance is created only to measure the record with Utilities.sizeof, and
        ' that size becomes both struct_size and m_intRecordSize.
        m_objHistoryRecord = New SensorHistoryRecordData

        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

        ' The value column names are filled in before CreateHistoryDBTable runs. They match the
        ' names that AddReceivedRecordToDB in SensorsHistory writes to.
        m_strListDBTableColumnsNames.AddRange({"Temp_MinimumValue",
                                              "Temp_AverageValue",
                                              "Temp_MaximumValue",
                                              "Hum_MinimumValue",
                                              "Hum_AverageValue",
                                              "Hum_MaximumValue",
                                              "CO2_MinimumValue",
                                              "CO2_AverageValue",
                                              "CO2_MaximumValue"})

        m_strTableName = TableName

        CreateHistoryDBTable()

        select_last_row = True

        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' This is computed after the base initialization and leaves room for 299 records, for
        ' example 5,980 bytes with 20-byte records.
        m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
    End Sub

    ''' <summary>
    ''' Nothing happens at this level; SensorsHistory overrides this to turn queued records into
    ''' rows.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim bytes_length As Integer = 1

        ' Fields are converted straight into the record in block order: the growth day first, then
        ' minimum, average and maximum for temperature, humidity and CO2.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.TempMinimumValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.TempAverageValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.TempMaximumValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.HumMinimumValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.HumAverageValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.HumMaximumValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.CO2MinimumValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.CO2AverageValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, m_objHistoryRecord.CO2MaximumValue, data_direction, bytes_length, MyBase.IsBigEndian)

            ' Each pass moves the position by one record size and lowers the remaining count, so
            ' both stay in step with the records queued.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub
End Class

Public Class SensorsHistory
    Inherits SensorsHistoryData

    Public Sub New()
        MyBase.New("Sensors")

        ' This is set after MyBase.New, so the table name, columns and record size from the base
        ' constructor are already in place.
        m_intTableCommandID = 58
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        Dim strTempNA As String = ""
        Dim strHumidityNA As String = ""
        Dim strCO2NA As String = ""
        ' A minimum of exactly 10000 marks that sensor's readings as not available. Each of the
        ' three sensors is checked on its own.
        If (m_objQueueRecord.TempMinimumValue = 10000) = True Then
            strTempNA = Utilities.LANG_KEY_NA
        End If
        If (m_objQueueRecord.HumMinimumValue = 10000) = True Then
            strHumidityNA = Utilities.LANG_KEY_NA
        End If
        If (m_objQueueRecord.CO2MinimumValue = 10000) = True Then
            strCO2NA = Utilities.LANG_KEY_NA
        End If

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' The record's position is the growth day times the record size, for example day 3 × 20 =
        ' 60.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Temperatures are divided by 100 before TempToView, so 2350 becomes 23.5. Because IIf
        ' evaluates both branches, TempToView still runs when the N/A text is the value stored.
        m_objTableRecordToAdd("Temp_AverageValue") = IIf(strTempNA <> "", strTempNA, MyBase.TempToView(m_objQueueRecord.TempAverageValue / 100, False))
        m_objTableRecordToAdd("Temp_MinimumValue") = IIf(strTempNA <> "", strTempNA, MyBase.TempToView(m_objQueueRecord.TempMinimumValue / 100, False))
        m_objTableRecordToAdd("Temp_MaximumValue") = IIf(strTempNA <> "", strTempNA, MyBase.TempToView(m_objQueueRecord.TempMaximumValue / 100, False))
        ' Humidity and CO2 are stored as the raw Short values, with no scaling.
        m_objTableRecordToAdd("Hum_AverageValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumAverageValue)
        m_objTableRecordToAdd("Hum_MinimumValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumMinimumValue)
        m_objTableRecordToAdd("Hum_MaximumValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumMaximumValue)
        m_objTableRecordToAdd("CO2_AverageValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2AverageValue)
        m_objTableRecordToAdd("CO2_MinimumValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2MinimumValue)
        m_objTableRecordToAdd("CO2_MaximumValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2MaximumValue)

        ' The row is added only after every column is set, so every added row holds a value or N/A
        ' text in all nine value columns.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

End Class
