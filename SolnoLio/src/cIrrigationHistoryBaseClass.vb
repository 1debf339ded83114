' Base logic for reading history records from a controller's circular buffer in batches, tracking
' three positions: the controller's write index, the PC's last stored index and a running read
' offset. Setting the controller index first works out whether and where the buffer has wrapped.
' Then, if no batch is pending, it sizes the next batch from the gap between the two indexes,
' capped at one full buffer. Each record read advances the running offset, numbers the record and
' queues it; when the pending count reaches zero, the PC index moves to the end of the batch.
' Numeric formatting helpers for display sit alongside.
Imports DalnoMex

Public MustInherit Class cIrrigationHistoryBaseClass
    Inherits cHistoryTable
    ''' <summary>
    ''' Buffer capacity in records, used by the base wrap calculation. It is also the byte-size
    ''' default until a subclass sets one.
    ''' </summary>
    Public Const MAX_DAY As Short = 80
    Protected m_intOffset As Integer = 0
    Private m_boolCalculateOffset As Boolean = True
    Protected m_boolCalculteTotalReords As Boolean = True
    Protected m_intControllersHistoryBufferSizeInBytes As Integer = MAX_DAY
    ''' <summary>
    ''' Running byte offset of the next record. It is seeded from the PC index and returned by
    ''' NextBlockOffset.
    ''' </summary>
    Protected m_intCalcIndexA As Long
    ''' <summary>
    ''' Byte position within the controller buffer, advanced by one record for each record read.
    ''' </summary>
    Protected m_intControllerBufferIndex As Long

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        m_intListAddedIndexes.Clear()
    End Sub
#End Region

#Region "Properties"
    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return MyBase.CurrentControllerTableIndex
        End Get
        Set(ByVal value As Long)
            Utilities.WriteLoggerFile("cPlatinumHistoryBaseClass", "CurrentControllerTableIndex",
                                      m_intControllerID, m_intTableCommandID,
                                      "Controller Index: " & value, 0, True, False, "",
                                      False, False, "", False)
            MyBase.CurrentControllerTableIndex = value
            ' Order matters: the wrap calculation expects the index in records, and
            ' CalcTotalRecordsToRead then scales it to bytes in place. Swapping the two calls
            ' would scale the index before the laps are counted.
            CalculateControllerIndexAtFirstBufferEntry()
            ' Skipped while a batch is pending, so the in-place scaling happens once per batch.
            If m_intTotalNofRecordsToComplete <= 0 Then CalcTotalRecordsToRead()

        End Set
    End Property

    Public Overrides Property PCTableIndex() As Long
        Get
            If Not m_intTotalNofRecordsToComplete = 0 Then
                ' In mid-batch, the reported position is the record number reached, not the stored
                ' value.
                m_intCurrentPCIndex = m_intCalcIndexA / m_intRecordSize
            End If
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", "PCTableIndex",
                                      m_intControllerID, m_intTableCommandID,
                                      vbNewLine & vbTab & vbTab & "PC index received from DB: " & value, 0, True, False, "",
                                      False, False, "", False)
            ' The DB value is a 1-based record number, turned here into the byte offset of that
            ' record: 5 with 16-byte records gives 64.
            m_intCurrentPCIndex = (value * m_intRecordSize) - m_intRecordSize
            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", "PCTableIndex",
                                      m_intControllerID, m_intTableCommandID,
                                      vbNewLine & vbTab & vbTab & "PC index calculated: " & m_intCurrentPCIndex, 0, True, False, "",
                                      False, False, "", False)

            If m_intTotalNofRecordsToComplete = 0 Then CalcTotalRecordsToRead()
        End Set
    End Property

    Public Overrides Property TableDB() As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            ' A null table is ignored, and a table without columns never replaces the current one.
            ' Instead, if the buffer has wrapped, the growth day at the first buffer entry is
            ' reset to the first-entry index.
            If Not value Is Nothing Then
                If value.Columns.Count > 0 Then
                    MyBase.TableDB = value
                Else
                    If m_intControllerIndexAtFirstBufferEntry > 0 Then
                        m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region "Protected Methods"

    Protected Sub CalculateStartGrowthDayForCollect()
    End Sub

    Protected Overridable Sub CalculateControllerIndexAtFirstBufferEntry()
        ' Laps the controller has made around the buffer. Index 170 with 10-byte records in an
        ' 800-byte buffer gives 1700/800 = 2.125, truncated to 2; zero laps leaves every field
        ' unchanged.
        Dim intNofTimesControllerCycledTheBuffer As Integer = CInt(Fix(m_intCurrentControllerIndex * m_intRecordSize / m_intControllersHistoryBufferSizeInBytes))
        If Not intNofTimesControllerCycledTheBuffer = 0 Then
            m_boolControllerBufferSpin = True
            ' Record at the buffer start: 170 Mod 80 + 80 × (2 − 1) = 90.
            m_intControllerIndexAtFirstBufferEntry = (m_intCurrentControllerIndex Mod MAX_DAY) + (MAX_DAY * (intNofTimesControllerCycledTheBuffer - 1))
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            ' How far into the buffer reading resumes, measured back from its end by the
            ' controller-to-PC gap in bytes; a gap larger than the buffer clamps to 0.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - ((m_intCurrentControllerIndex - (m_intCurrentPCIndex / m_intRecordSize)) * m_intRecordSize)
            If m_intControllerBufferIndex < 0 Then m_intControllerBufferIndex = 0
        End If
    End Sub

    Protected Overrides Sub CalculatedRecords()
        CalculateOffsetAndByteToRead()
    End Sub

    ''' <summary>
    ''' The PC index stays where the read began; the running position is m_intCalcIndexA.
    ''' </summary>
    Protected Overrides Function NextBlockOffset() As Long
        ' Each call to AdvancedOffsetsAndGrowthDay moves this one record forward.
        Return m_intCalcIndexA
    End Function

    Protected Overridable Sub CalcTotalRecordsToRead()
        ' Converts the controller index from records to bytes in place, so a second call without a
        ' new index would scale it again.
        m_intCurrentControllerIndex *= m_intRecordSize

        ' The batch size in records is the controller-to-PC gap, capped at one buffer. Controller
        ' at 1700 bytes, PC at 640 and an 800-byte buffer give a gap of 1060, so with 10-byte
        ' records the count is capped at 80.
        If m_intCurrentControllerIndex - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes Then
            m_intTotalNofRecordsToComplete = m_intControllersHistoryBufferSizeInBytes / m_intRecordSize
        Else
            m_intTotalNofRecordsToComplete = (m_intCurrentControllerIndex - m_intCurrentPCIndex) / m_intRecordSize
        End If

        ' The running offset starts at the PC position.
        m_intCalcIndexA = m_intCurrentPCIndex
        ' Filled only while it is zero or less, so it keeps the first batch's total while the
        ' pending count goes down record by record.
        If m_intTotalNofRecords <= 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete

    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub
    ''' <summary>
    ''' With the PC value 5 and 16-byte records, the offset goes from 64 to 80, so the growth day
    ''' and record index are both 5, matching the 1-based DB numbering.
    ''' </summary>
    Protected Overridable Sub AdvancedOffsetsAndGrowthDay()
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_objHistoryRecord.GrowthDay = m_intCalcIndexA / m_intRecordSize
        m_intControllerBufferIndex += m_intRecordSize
        m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay
        If m_intTotalNofRecordsToComplete = 0 Then
            ' At batch end, the PC index holds the last record number, the same unit the getter
            ' reports in mid-batch, not a byte offset.
            m_intCurrentPCIndex = m_objHistoryRecord.GrowthDay
        End If
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub

    ''' <summary>
    ''' CLng rounds to the nearest integer, and the RoundNumber result is used only when the value
    ''' lies beyond that integer, away from zero. So 2.3 rounds to 2, which is below 2.3, and
    ''' RoundNumber(2.3, Fraction) is used; 2.7 rounds to 3, and the integer 3 is kept. Negatives
    ''' mirror this.
    ''' </summary>
    Protected Function RoundNumberForDisplay(ByVal value As Single, ByVal Fraction As Integer) As String
        Dim rounded As Double
        Dim intval As Long
        intval = CLng(value)
        If value < 0 Then
            rounded = IIf(value < intval, RoundNumber(value, Fraction), intval)
        Else
            rounded = IIf(value > intval, RoundNumber(value, Fraction), intval)
        End If

        ' The chosen value is printed with exactly Fraction decimals.
        Return String.Format(FractionFormat(Fraction), rounded)

    End Function

    ''' <summary>
    ''' Builds a format string with one zero per decimal: 2 gives {0:0.00}, and 0 or less gives
    ''' {0:0}.
    ''' </summary>
    Private Function FractionFormat(ByVal fraction As Integer) As String
        FractionFormat = "{0:0"
        Dim temp As String = ""
        For cnt As Integer = 0 To fraction - 1
            temp = temp & "0"
        Next
        If fraction > 0 Then FractionFormat = FractionFormat & "."
        FractionFormat = FractionFormat & temp & "}"
    End Function

#End Region


#Region "Public Methods"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

#End Region

End Class
