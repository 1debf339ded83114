' Reads humidity and CO2 history records from a controller block and turns each one into a table
' row. CopyData decodes every record in the block and puts it on the records queue.
' AddReceivedRecordToDB later takes one record per call, in the same first-in order, and appends
' the matching row. The record size set in the constructor drives both how far the buffer position
' moves and the RecordIndex column.
Imports DalnoMex
Public Class NewHistoryHumidityCO2_Ver8_13
    Inherits SensorHumidity_Co2_History_Ver8_13

    Public Sub New()
        MyBase.New("Humidity and CO2")

        ' These values are assigned after MyBase.New, so they replace any the base constructor
        ' set. Twenty bytes matches the ten Short fields CopyData walks per record (10 × 2).
        m_intTableCommandID = 59
        struct_size = 20
        m_intRecordSize = struct_size
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        Dim strHumidityNA As String = ""
        Dim strCO2NA As String = ""

        ' A minimum of exactly 10000 marks that reading as not available, and all three of its
        ' columns then get LANG_KEY_NA instead of numbers. Humidity and CO2 are checked
        ' separately, so one can show N/A while the other shows values.
        If (m_objQueueRecord.HumMinimumValue = 10000) = True Then
            strHumidityNA = Utilities.LANG_KEY_NA
        End If
        If (m_objQueueRecord.CO2MinimumValue = 10000) = True Then
            strCO2NA = Utilities.LANG_KEY_NA
        End If

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' RecordIndex is the growth day times the record size. For example, day 5 with 20-byte
        ' records gives 100, and the same value is also logged in m_intListAddedIndexes.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' IIf evaluates both branches, so the raw value is always read, but only the chosen one is
        ' stored.
        m_objTableRecordToAdd("Hum_AverageValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumAverageValue)
        m_objTableRecordToAdd("Hum_MinimumValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumMinimumValue)
        m_objTableRecordToAdd("Hum_MaximumValue") = IIf(strHumidityNA <> "", strHumidityNA, m_objQueueRecord.HumMaximumValue)
        m_objTableRecordToAdd("CO2_AverageValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2AverageValue)
        m_objTableRecordToAdd("CO2_MinimumValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2MinimumValue)
        m_objTableRecordToAdd("CO2_MaximumValue") = IIf(strCO2NA <> "", strCO2NA, m_objQueueRecord.CO2MaximumValue)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim bytes_length As Integer = 1

        Dim objValue As Short

        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHumidity_Co2_History_Ver8_13.SensorHistoryRecordData

            ' One Short is reused for every field, so each value must be copied into the record
            ' before the next conversion overwrites it.
            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.GrowthDay = objValue

            ' These three fields sit where SensorsHistoryData keeps temperature. They are read
            ' only to step past them, and their values are dropped.
            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.HumMinimumValue = objValue

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.HumAverageValue = objValue

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.HumMaximumValue = objValue

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.CO2MinimumValue = objValue

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.CO2AverageValue = objValue

            Call Utilities.ElementConverter(conv_buf, objValue, data_direction, bytes_length, MyBase.IsBigEndian)
            m_objHistoryRecord.CO2MaximumValue = objValue

            ' For each record, move the position on by one record, count one fewer record left to
            ' complete, and queue it for AddReceivedRecordToDB.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub

End Class
