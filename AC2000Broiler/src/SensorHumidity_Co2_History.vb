' Decodes blocks of humidity and CO2 history (minimum, average and maximum of each) from conv_buf
' into queued records, one per growth day. The constructor fixes the record size and creates the
' table, and InitializeTable sizes the controller buffer from that record size. CopyData walks
' each block while advancing the shared PC index and the remaining-record count.
Option Explicit On

Imports DalnoMex.Utilities

Public Class SensorHumidity_Co2_History
    Inherits HistoryBaseClass

    Public Sub New(TableName As String)
        '----
        _ShowColumnsHeader = True
        '----
        m_objHistoryRecord = New SensorHistoryRecordData
        ' Only the six value fields come from the controller, so the GrowthDay Short is left out
        ' of the record size; CopyData reads exactly six Shorts per record.
        Struct_Size = DalnoMex.Utilities.sizeof(m_objHistoryRecord) - 2 '- subtract the GrowthDay value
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

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Room for 299 records of the six-value size.
        m_intControllersHistoryBufferSizeInBytes = 299L * m_intRecordSize

    End Sub
#Disable Warning IDE1006 ' Naming Styles
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
#Enable Warning IDE1006 ' Naming Styles
        ' Set once per block, so consecutive records are read back to back without gaps.
        Dim objHistBufferIndex As Integer = 1
        '----
        For i = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            '-----
            ElementConverter(conv_buf, m_objHistoryRecord.HumMinimumValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.HumAverageValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.HumMaximumValue, data_direction, objHistBufferIndex, IsBigEndian)

            ElementConverter(conv_buf, m_objHistoryRecord.CO2MinimumValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.CO2AverageValue, data_direction, objHistBufferIndex, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.CO2MaximumValue, data_direction, objHistBufferIndex, IsBigEndian)

            '----
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            ' GrowthDay is never read from the buffer; it comes from the running position, so with
            ' a 12-byte record an index of 36 gives day 3.
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            '----
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
    '--- Structure of records: ---
    Protected Structure SensorHistoryRecordData
        Public GrowthDay As Short

        Public HumAverageValue As Short
        Public HumMinimumValue As Short
        Public HumMaximumValue As Short

        Public CO2AverageValue As Short
        Public CO2MinimumValue As Short
        Public CO2MaximumValue As Short

    End Structure
End Class
