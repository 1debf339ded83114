' Parses per-growth-day sensor history received from a controller into rows of a DataTable, for
' temperature, humidity, and combined humidity and CO2. Each constructor sets a table command ID
' and, for the two humidity classes, a record size in bytes. CopyData, where overridden, unpacks a
' block from conv_buf into record objects and enqueues them. AddReceivedRecordToDB then dequeues
' one record per call, turns a no-data sentinel into LANG_KEY_NA, and adds one row. The queue, the
' current PC index and the remaining-record counter are shared through the base classes.
Imports DalnoMex

Public Class NewVerHistoryTemperature_Ver8_13 : Inherits SensorHistory_Ver8_13
    Public Sub New()
        MyBase.New("Temperature")
        m_intTableCommandID = 58
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Handles exactly one queued record per call, so records must already have been enqueued
        ' by CopyData.
        m_objQueueRecord = m_objRecordsQueue.Dequeue 'the first record in the queue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        Dim strStatus = ""
        ' A minimum of 10000 marks a day without data; all three value columns then get
        ' LANG_KEY_NA instead of numbers.
        Dim IsNoData As Boolean = (m_objQueueRecord.MinimumValue = 10000)
        If IsNoData Then
            strStatus = LANG_KEY_NA
        End If

        'the samples array has only the actual samples data without extra header info 
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' The same index is kept in m_intListAddedIndexes, so every added row can be located later
        ' by its offset.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize 'Array index in to the file structure (same as days values)
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Raw values are hundredths of a degree: 2350 becomes 23.5 before TempToView, then is
        ' formatted to one decimal. IIf evaluates both branches, so the conversion runs even when
        ' the status is NA.
        m_objTableRecordToAdd("AverageValue") = IIf(strStatus <> "", strStatus, FormatNumber(TempToView(m_objQueueRecord.AverageValue / 100, False), 1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        m_objTableRecordToAdd("MinimumValue") = IIf(strStatus <> "", strStatus, FormatNumber(TempToView(m_objQueueRecord.MinimumValue / 100, False), 1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        m_objTableRecordToAdd("MaximumValue") = IIf(strStatus <> "", strStatus, FormatNumber(TempToView(m_objQueueRecord.MaximumValue / 100, False), 1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd) 'write to DB

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
End Class

Public Class NewHistoryHumidity : Inherits SensorHistory
    Public Sub New()
        MyBase.New("Humidity")
        m_intTableCommandID = 59
        ' Three one-byte fields make up a record (minimum, average, maximum), which matches the
        ' three Byte reads per record in CopyData.
        struct_size = 3
        m_intRecordSize = struct_size
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue 'the first record in the queue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        Dim strStatus = ""
        ' The humidity no-data sentinel is 1000, not the 10000 used by the temperature and CO2
        ' checks.
        Dim IsNoData As Boolean = (m_objQueueRecord.MinimumValue = 1000)
        If IsNoData Then
            strStatus = LANG_KEY_NA
        End If

        'the samples array has only the actual samples data without extra header info 
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' Example: growth day 5 with a record size of 3 gives RecordIndex 15.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize 'Array index in to the file structure (same as days values)
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Humidity values are stored as received, with no scaling or formatting.
        m_objTableRecordToAdd("AverageValue") = IIf(strStatus <> "", strStatus, m_objQueueRecord.AverageValue)
        m_objTableRecordToAdd("MinimumValue") = IIf(strStatus <> "", strStatus, m_objQueueRecord.MinimumValue)
        m_objTableRecordToAdd("MaximumValue") = IIf(strStatus <> "", strStatus, m_objQueueRecord.MaximumValue)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd) 'write to DB

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One lIndex is shared by every ElementConverter call in the block, and the same conv_buf
        ' feeds every record.
        Dim lIndex As Integer = 1
        Dim _val As Byte
        For ii = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistory.SensorHistoryRecordData
            ' In the buffer the order is minimum, average, maximum, which differs from the column
            ' order used in AddReceivedRecordToDB.
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.MinimumValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.AverageValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.MaximumValue = _val
            ' The PC index advances before GrowthDay is derived, so a block that starts at index 0
            ' gives day 1 at index 3 and day 2 at index 6.
            m_intCurrentPCIndex += m_intRecordSize
            ' One record fewer is still needed to complete the transfer.
            m_intTotalNofRecordsToComplete -= 1
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
End Class 'NOT the same length as in previous versions!!! was 5 now- 3. removed the 2 spare bytes

Public Class NewHistoryHumidityCO2 : Inherits SensorHumidity_Co2_History
    Public Sub New()
        MyBase.New("Humidity and CO2")
        m_intTableCommandID = 59
        ' Six Int16 fields at 2 bytes each give the 12-byte record.
        struct_size = 12
        m_intRecordSize = struct_size 'should be 16 if will not get one day record in the future
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue 'the first record in the queue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        Dim strHumStatus = ""
        Dim strCO2Status = ""
        ' Humidity and CO2 are checked separately, so either half of a row can be NA while the
        ' other half keeps its numbers.
        Dim IsHumNoData As Boolean = (m_objQueueRecord.HumMinimumValue = 10000)
        If IsHumNoData Then
            strHumStatus = LANG_KEY_NA
        End If
        Dim IsCO2NoData As Boolean = (m_objQueueRecord.CO2MinimumValue = 10000)
        If IsCO2NoData Then
            strCO2Status = LANG_KEY_NA
        End If
        'the samples array has only the actual samples data without extra header info 
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' Example: growth day 4 with a record size of 12 gives RecordIndex 48.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize 'Array index in to the file structure (same as days values)
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        m_objTableRecordToAdd("Hum_AverageValue") = IIf(strHumStatus <> "", strHumStatus, m_objQueueRecord.HumAverageValue)
        m_objTableRecordToAdd("Hum_MinimumValue") = IIf(strHumStatus <> "", strHumStatus, m_objQueueRecord.HumMinimumValue)
        m_objTableRecordToAdd("Hum_MaximumValue") = IIf(strHumStatus <> "", strHumStatus, m_objQueueRecord.HumMaximumValue)

        m_objTableRecordToAdd("CO2_AverageValue") = IIf(strCO2Status <> "", strCO2Status, m_objQueueRecord.CO2AverageValue)
        m_objTableRecordToAdd("CO2_MinimumValue") = IIf(strCO2Status <> "", strCO2Status, m_objQueueRecord.CO2MinimumValue)
        m_objTableRecordToAdd("CO2_MaximumValue") = IIf(strCO2Status <> "", strCO2Status, m_objQueueRecord.CO2MaximumValue)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd) 'write to DB

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim lIndex As Integer = 1
        Dim _val As Int16
        For ii = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHumidity_Co2_History.SensorHistoryRecordData
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            ' A raw humidity minimum of 1000 is stored as 0 before the record is queued.
            If _val = 1000 Then m_objHistoryRecord.HumMinimumValue = 0 Else m_objHistoryRecord.HumMinimumValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.HumAverageValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.HumMaximumValue = _val

            ' The CO2 fields follow the three humidity fields, again in minimum, average, maximum
            ' order.
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.CO2MinimumValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.CO2AverageValue = _val
            ElementConverter(conv_buf, _val, data_direction, lIndex, IsBigEndian)
            m_objHistoryRecord.CO2MaximumValue = _val
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            ' Example: the PC index goes from 12 to 24, so the record gets growth day 2.
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
End Class
