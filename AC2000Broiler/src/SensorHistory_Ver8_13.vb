' Decodes blocks of daily sensor history (minimum, average and maximum) from conv_buf into records
' queued for the base class. The constructor sizes one record and creates the table.
' InitializeTable then sizes the controller buffer from that record size. CopyData walks each
' received block and advances the shared PC index and the count of records still to come.
Option Explicit On

Imports DalnoMex.Utilities
Public Class SensorHistory_Ver8_13
    Inherits HistoryBaseClass

    Public Sub New(TableName As String)
        '----
        _ShowColumnsHeader = True
        '----
        m_objHistoryRecord = New SensorHistoryRecordData
        ' The record size covers all ten Short fields of the structure, because CopyData consumes
        ' ten Short values per record, six of which are thrown away.
        Struct_Size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)

        '//----- 
        m_strListDBTableColumnsNames.AddRange(New String() {"MinimumValue", "AverageValue", "MaximumValue"})
        m_strTableName = TableName
        '----
        CreateHistoryDBTable()
        '--
        select_last_row = True
        m_intRecordSize = Struct_Size
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Protected Overrides Sub AddReceivedRecordToDB()
#Enable Warning IDE1006 ' Naming Styles
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The controller buffer holds 299 records; the Long literal keeps the product in 64-bit
        ' arithmetic.
        m_intControllersHistoryBufferSizeInBytes = 299L * m_intRecordSize
    End Sub
#Disable Warning IDE1006 ' Naming Styles
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
#Enable Warning IDE1006 ' Naming Styles
        ' Set once per block and never reset between records, so each record starts where the
        ' previous one ended.
        Dim objHistBufferIndex As Integer = 1
        Dim crc_num As Short
        For i = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.MinimumValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.AverageValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.MaximumValue, data_direction, objHistBufferIndex, IsBigEndian)

            ' The six trailing Short values only move the buffer position past them; each
            ' overwrites crc_num and none is kept.
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, crc_num, data_direction, objHistBufferIndex, IsBigEndian)
            '----
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            ' The day read from the buffer is replaced by the record's position: with a 20-byte
            ' record, an index moving from 40 to 60 gives day 3.
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
    '--- Structure of records: ---
    Protected Structure SensorHistoryRecordData
        Public GrowthDay As Short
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
