' Reads message-history records out of a controller's circular buffer whose capacity is a count of
' messages, where the base class uses its fixed MAX_DAY. A constructor or the ControllerData
' setter measures one record from the controller data object and derives the buffer's byte size
' from it. The PCTableIndex setter then seeds a running record counter from the stored PC
' position. Through the base class, each controller-index update works out where the buffer
' wrapped and how many records remain, and AdvancedOffsetsAndGrowthDay numbers each record from
' the counter and queues it. The finished rows are taken from the DB table as they are.
Option Explicit On
Imports DalnoMex

Public Class IrrigationHistoryMessages
    Inherits cIrrigationHistoryBaseClass

#Region "Declaration"
    ''' <summary>
    ''' Pairs a controller data object with the record number that AdvancedOffsetsAndGrowthDay
    ''' assigns before the record is queued.
    ''' </summary>
    Protected Structure MessagesHistoryRecordData
        Public RecordIndex As Integer
        Public ControllerData As Object

        Public Sub New(ByVal objControllerData As Object)
            ControllerData = objControllerData
        End Sub

        ''' <summary>
        ''' Sets one field of the controller data by name through late binding, so the object only
        ''' needs a member of that name at run time. An enum value with no matching Case leaves the
        ''' data unchanged.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As MessagesStructMember, ByVal Value As Object)
            Select Case MemberToUpdate
                Case MessagesStructMember.Day
                    ControllerData.Day = Value
                Case MessagesStructMember.DayOff
                    ControllerData.DayOff = Value
                Case MessagesStructMember.Number
                    ControllerData.Number = Value
                Case MessagesStructMember.Source
                    ControllerData.Source = Value
                Case MessagesStructMember.Time
                    ControllerData.Time = Value
                Case MessagesStructMember.TimeOff
                    ControllerData.TimeOff = Value
            End Select
        End Sub
    End Structure

    Protected Class MessagesControllerData

        Public Day As Short

    End Class

#End Region


#Region "Enu"
    ''' <summary>
    ''' Names which controller data field UpdateData writes.
    ''' </summary>
    Protected Enum MessagesStructMember
        Number
        Source
        Day
        DayOff
        Time
        TimeOff
    End Enum

#End Region

    ''' <summary>
    ''' Running count of records read. The PCTableIndex setter seeds it from the PC position, it
    ''' rises by one per record, and each queued record carries its value.
    ''' </summary>
    Private m_intRecordsCounter As Integer
    ''' <summary>
    ''' Buffer capacity in records. Multiplied by the record size it gives the buffer's byte size,
    ''' and it is the modulus for the wrap position.
    ''' </summary>
    Protected m_intMaxNumberOfMessages As Integer
    Protected m_strListTableColumnsHeaderKeys As New List(Of String)

#Region "Constructors"
    ''' <summary>
    ''' Leaves the record size and buffer size unset, so the ControllerData setter has to supply
    ''' them; with no capacity given, m_intMaxNumberOfMessages stays 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strListDBTableColumnsNames.Clear()

        select_last_row = True
        m_intRecordsCounter = 0

    End Sub

    Public Sub New(ByVal ControllerData As Object, ByVal MaxMessages As Integer)
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New IrrigationHistoryMessages.MessagesHistoryRecordData(ControllerData)
        ' Record size is the measured size of the controller data; a 12-byte record with
        ' MaxMessages 100 gives a 1200-byte buffer below.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_strListDBTableColumnsNames.Clear()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intRecordsCounter = 0
        m_intMaxNumberOfMessages = MaxMessages
        m_intControllersHistoryBufferSizeInBytes = MaxMessages * m_intRecordSize

    End Sub

    ''' <summary>
    ''' Keeps the capacity but not the record size; assign ControllerData afterwards so the buffer
    ''' byte size is derived from this capacity.
    ''' </summary>
    Public Sub New(ByVal MaxMessages As Integer)
        MyBase.New()
        _ShowColumnsHeader = True
        m_strListDBTableColumnsNames.Clear()
        select_last_row = True
        m_intRecordsCounter = 0
        m_intMaxNumberOfMessages = MaxMessages

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Same sizing as the two-argument constructor. It reads m_intMaxNumberOfMessages, so the
    ''' capacity must already be set or the buffer size comes out 0.
    ''' </summary>
    Protected WriteOnly Property ControllerData() As Object
        Set(ByVal value As Object)
            m_objHistoryRecord = New IrrigationHistoryMessages.MessagesHistoryRecordData(value)
            struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
            Utilities.DisposeObject(m_objHistoryRecord)
            m_intRecordSize = struct_size
            m_intControllersHistoryBufferSizeInBytes = m_intMaxNumberOfMessages * m_intRecordSize
        End Set
    End Property

    Public Overrides Property PCTableIndex() As Long
        Get
            ' While records are pending, the position reported is the running byte offset, not a
            ' record number as in the base class.
            If Not m_intTotalNofRecordsToComplete = 0 Then
                m_intCurrentPCIndex = CLng(m_intCalcIndexA)
            End If
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            Utilities.WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex",
                                      m_intControllerID, m_intTableCommandID,
                                      "PC index received from DB: " & value, 0, True, False, "",
                                      False, False, "", False)
            ' Unlike the base setter, the DB value is kept as a byte offset and only divided to
            ' get the counter: 240 with 12-byte records gives a counter of 20. CInt rounds any
            ' value that is not a whole multiple.
            m_intCurrentPCIndex = value
            m_intRecordsCounter = CInt(value / m_intRecordSize)
            Utilities.WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex",
                                      m_intControllerID, m_intTableCommandID,
                                      "Records Counter: " & CStr(m_intRecordsCounter), 0, True, False, "",
                                      False, False, "", False)
            ' Starts a new read only when none is pending, so a PC update in mid-read doesn't
            ' restart the count.
            If m_intTotalNofRecordsToComplete = 0 Then CalcTotalRecordsToRead()
        End Set
    End Property

#End Region

#Region "Protected Methods"

    Protected Overrides Sub CalculateControllerIndexAtFirstBufferEntry()
        ' Counts full buffer laps by the controller, with the index still in records because the
        ' base setter calls this before CalcTotalRecordsToRead scales it. Index 250 with 12-byte
        ' records in a 1200-byte buffer gives 3000/1200 = 2.5, truncated to 2.
        Dim intNofTimesControllerCycledTheBuffer As Integer = CInt(Fix(m_intCurrentControllerIndex * m_intRecordSize / m_intControllersHistoryBufferSizeInBytes))
        'Controller index will cycle also when the records pullingout spins beside the controller index.

        If Not intNofTimesControllerCycledTheBuffer = 0 Then
            m_boolControllerBufferSpin = True
            ' Uses the message capacity where the base uses MAX_DAY: 250 Mod 100 + 100 × (2 − 1) =
            ' 150.
            m_intControllerIndexAtFirstBufferEntry = (m_intCurrentControllerIndex Mod m_intMaxNumberOfMessages) + (m_intMaxNumberOfMessages * (intNofTimesControllerCycledTheBuffer - 1))
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            ' Byte position in the controller buffer where reading resumes. With the PC at byte
            ' 2400 (record 200) it is 1200 − (250 − 200) × 12 = 600; a gap wider than the buffer
            ' would go negative and is clamped to 0.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - ((m_intCurrentControllerIndex - (m_intCurrentPCIndex / m_intRecordSize)) * m_intRecordSize)
            If m_intControllerBufferIndex < 0 Then m_intControllerBufferIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' No growth day is derived here as in the base version; records are numbered by the running
    ''' counter instead.
    ''' </summary>
    Protected Overrides Sub AdvancedOffsetsAndGrowthDay()
        'growth day and offset per each record
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_intControllerBufferIndex += m_intRecordSize
        m_intRecordsCounter += 1
        ' The number is set before Enqueue so that the queued record carries it.
        m_objHistoryRecord.RecordIndex = m_intRecordsCounter
        If m_intTotalNofRecordsToComplete = 0 Then
            ' When the batch ends, the PC position becomes the controller index. By then
            ' CalcTotalRecordsToRead has turned that index into a byte offset, which matches this
            ' class's byte-based PC index.
            m_intCurrentPCIndex = m_intCurrentControllerIndex
        End If
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Passes the grid a DataTable.Copy of the DB table rather than the table itself.
        dg_table.Copy(m_dtObjTableDB.Copy)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The grid dimensions follow the DB table exactly.
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
    End Sub

#End Region

End Class
