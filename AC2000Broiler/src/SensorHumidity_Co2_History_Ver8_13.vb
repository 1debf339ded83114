' Converts history blocks in a layout where each 20-byte record carries its growth day, then three
' discarded Shorts, then the humidity and CO2 minimum, average and maximum. The constructor sizes
' records from the ten-Short structure, registers the six value columns and creates the table.
' InitializeTable then sets the controller buffer to 299 records. CopyData walks conv_buf record
' by record through one running position and queues each parsed record. AddReceivedRecordToDB is
' empty here, so nothing in this class moves queued records into the table.
Option Explicit On

Imports DalnoMex.Utilities
Public Class SensorHumidity_Co2_History_Ver8_13
    Inherits HistoryBaseClass

    Public Sub New(TableName As String)
        '----
        _ShowColumnsHeader = True
        '----
        m_objHistoryRecord = New SensorHistoryRecordData
        ' All ten Shorts are sent here, GrowthDay included, so a record is 20 bytes.
        Struct_Size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)

        '//----- 
        m_strListDBTableColumnsNames.AddRange(New String() {"Hum_MinimumValue", "Hum_AverageValue", "Hum_MaximumValue",
                                                                   "CO2_MinimumValue", "CO2_AverageValue", "CO2_MaximumValue"})
        m_strTableName = TableName
        '----
        Me.CreateHistoryDBTable()
        '--
        select_last_row = True
        '----
        m_intRecordSize = Struct_Size
        '-----
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Protected Overrides Sub AddReceivedRecordToDB()
#Enable Warning IDE1006 ' Naming Styles
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        ' The base call runs first, so the buffer size assigned below overrides any value the base
        ' sets.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' 299 records * 20 bytes = 5980 bytes.
        m_intControllersHistoryBufferSizeInBytes = 299L * m_intRecordSize

    End Sub
#Disable Warning IDE1006 ' Naming Styles
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
#Enable Warning IDE1006 ' Naming Styles
        ' This is declared once, outside the loop, so the position carries on across records in
        ' the block instead of restarting for each record.
        Dim objHistBufferIndex As Integer = 1
        ' This only receives the three skipped Shorts; each read overwrites it, and its value is
        ' never used.
        Dim crc_num As Short
        '----
        For i = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            '-----
            ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, objHistBufferIndex, IsBigEndian)
            ' Three discarded Shorts sit between the day and the humidity values. All three reads
            ' are needed to keep the humidity and CO2 fields at their offsets.
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)

            ElementConverter(conv_buf, m_objHistoryRecord.HumMinimumValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.HumAverageValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.HumMaximumValue, data_direction, objHistBufferIndex, IsBigEndian)

            ElementConverter(conv_buf, m_objHistoryRecord.CO2MinimumValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.CO2AverageValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.CO2MaximumValue, data_direction, objHistBufferIndex, IsBigEndian)

            '----
            m_intCurrentPCIndex += m_intRecordSize
            ' GrowthDay keeps the value converted from the record itself, and the running index
            ' only tracks progress through the block.
            m_intTotalNofRecordsToComplete -= 1

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            '----
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
    '--- Structure of records: ---
    Protected Structure SensorHistoryRecordData
        Public GrowthDay As Short
        ''' <summary>
        ''' CopyData never fills AverageValue, MinimumValue or MaximumValue. They still count toward
        ''' the 20-byte size that the constructor takes from this structure.
        ''' </summary>
        Public AverageValue As Short
        Public MinimumValue As Short
        Public MaximumValue As Short
        Public HumAverageValue As Short
        Public HumMinimumValue As Short
        Public HumMaximumValue As Short
        Public CO2AverageValue As Short
        Public CO2MinimumValue As Short
        Public CO2MaximumValue As Short
    End Structure
End Class
