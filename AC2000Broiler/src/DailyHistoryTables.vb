' Reads daily history from the controller. HistoryAlarmIndex supplies the controller's current
' record index. HistoryBaseClass works out how many daily records lie between the PC's saved
' position and the controller's day. SensorHistory decodes each record into minimum, average and
' maximum values queued for storage. The PC position is a byte count that is a multiple of the
' record size, and CalculatedRecords must run before CopyData, which counts records down from the
' total it sets.
Imports System
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class HistoryAlarmIndex
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 88
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The payload is a single Int16 index, hence two bytes.
        m_intTotalTableDataSize = 2
    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        Dim Offset As Integer = 1
        Dim HistoryIndex As Int16
        ' Converts toward the PC whatever data_direction says, and keeps the Int16 as the
        ' controller's current table index.
        Utilities.ElementConverter(conv_buf, HistoryIndex, DataDirection.FromDeviceToPC, Offset)
        m_intCurrentControllerTableIndex = HistoryIndex
    End Sub
End Class
Public Class HistoryLast24Index
    Inherits DailyHistoryPropertyTable

    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' Fixed at 24 whatever the controller reports or the growth day is.
    ''' </summary>
    Public Overrides ReadOnly Property CurrentControllerTableIndex As Int64
        Get
            Return 24
        End Get
    End Property
End Class

'History classes stucture
'NewHistoryAlarm---------------------------NewHistoryAlarm_DB
'SensorHistory-----------------------------Sensor_DB
'DOHistory---------------------------------------DO_DB
'AOHistory--------------------------------------AO_DB

Public MustInherit Class HistoryBaseClass
    Inherits cHistoryTable

    Protected m_intOffset As Integer = 0
    Private m_boolCalculateOffset As Boolean = True
    Private m_boolCalculteTotalReords As Boolean = True
    Protected m_intControllersHistoryBufferSizeInBytes As Integer
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Property PCTableIndex() As Int64
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal Value As Int64)
            ' Stores one record before the given position, so the next record CopyData adds lands
            ' on it. With a 6-byte record, setting 24 stores 18; the first copied record moves the
            ' position back to 24 and gets growth day 4.
            m_intCurrentPCIndex = Value - m_intRecordSize
        End Set
    End Property
    ''' <summary>
    ''' When a read starts, the records to read are the days from the one the
    ''' PC position holds (day 1 when it holds none) up to the controller's day: its index, or the
    ''' growth day when none was given. CopyData moves the position on by each record it takes.
    ''' </summary>
    Protected Overrides Sub CalculatedRecords()
        ' Totals are worked out only when nothing is pending, so a read split over several blocks
        ' keeps its running counts.
        If m_intTotalNofRecords = 0 AndAlso m_intTotalNofRecordsToComplete = 0 Then
            If m_intCurrentPCIndex < 0 Then m_intCurrentPCIndex = 0
            Dim intDay As Long = If(m_intCurrentControllerIndex > 0, m_intCurrentControllerIndex, m_intGrowthDay)
            ' Integer division turns the byte position into the last stored day. For example,
            ' position 18 with 6-byte records is day 3, and a controller day of 10 gives 7 records
            ' (days 4 to 10). A position past the controller day gives 0 rather than a negative
            ' count.
            m_intTotalNofRecords = CInt(Math.Max(0, intDay - m_intCurrentPCIndex \ m_intRecordSize))
            m_intTotalNofRecordsToComplete = m_intTotalNofRecords
        End If
        CalculateOffsetAndByteToRead()
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub

    'Once the history table properties table is set we can start to read the history data 
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        IsHistoryTable = True

        m_objPropertyTable = CreateObjectReference("DailyHistoryPropertyTable", False, True)
        If Not TypeOf Me Is NewHistoryAlarm Then
            Select Case Table_Version
                Case 1
                    ' The controller's buffer holds 500, 359 or 299 records depending on table
                    ' version; with 6-byte records, version 2 gives 2154 bytes.
                    m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 500
                Case 2
                    m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 359
                Case Else
                    m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 299
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Assigns no result, so this overload returns False.
    ''' </summary>
    Public Overrides Function ReadData(ByRef buffer() As Byte, Primary As Byte, TableCommand As Int16, TableSize As UInt16, Offset As UInt16, TableVersion As TableVersion) As Boolean

    End Function
    'So in a daily table it is not necessary to read the full table in one command, but sometimes its happen and so we need to read it in blocks
    Public Overrides Function ReadData(Primary As Byte, bytes_to_read As UInt16, offset As UInt16) As Boolean
        Return MyBase.ReadData(Primary, bytes_to_read, offset)
    End Function


End Class
Public Class SensorHistory
    Inherits HistoryBaseClass
    Protected Structure SensorHistoryRecordData
        Dim GrowthDay As Int16
        Dim AverageValue As Int16
        Dim MinimumValue As Int16
        Dim MaximumValue As Int16
    End Structure
    Public Sub New(ByVal TableName As String)
        MyBase.new()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New SensorHistoryRecordData
        ' Subtracting 2 drops the Int16 GrowthDay from the record size, leaving the six bytes of
        ' the three values CopyData reads.
        struct_size = Utilities.sizeof(m_objHistoryRecord) - 2
        DisposeObject(m_objHistoryRecord)
        m_strListDBTableColumnsNames.AddRange(New String() {"MinimumValue", "AverageValue", "MaximumValue"})
        m_strTableName = TableName
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case Table_Version
            Case 1
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 500
            Case 2
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 359
            Case Else
                m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 299
        End Select
    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim Offset As Integer = 1
        For cnt = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            ' Values arrive as minimum, average, maximum, an order that differs from the
            ' structure's declaration.
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.MinimumValue, data_direction, Offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.AverageValue, data_direction, Offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_objHistoryRecord.MaximumValue, data_direction, Offset, IsBigEndian)
            ' The position is advanced before GrowthDay is derived, so the day is the new position
            ' over the record size, matching the one-record step back made by PCTableIndex.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next

    End Sub
End Class
