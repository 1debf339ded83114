' Reads mortality history records from the controller buffer, works out running totals and
' percentages, and writes the results as rows of a twelve-column table. CopyData decodes each
' 8-byte record, fills the daily Mortality and Culled counts, calls SetCalculatedData to fill
' Total and the accumulated and percent values, and queues the record. AddReceivedRecordToDB later
' dequeues one record at a time and formats it into a DataTable row. Running totals live in
' m_intAccumulateForDay and m_intMortalitySum and carry from one record to the next, so each
' record's totals include every record processed before it. InitializeTable must run before
' CopyData because the percentages divide by the InitiatePoultry count it looks up.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class NewHistoryMortalityVer8_13
    Inherits HistoryBaseClass

    ''' <summary>
    ''' Holds one type's figures for a day, with counts as UInt16 and percentages as Single, so
    ''' values passed in as Object are narrowed to these types on assignment.
    ''' </summary>
    Private Structure MortalityHistoryData
        Dim MortalityForDay As UInt16
        Dim MortalityForDayPercent As Single
        Dim MortalityAccumulate As UInt16
        Dim MortalityAccumulatePercent As Single
    End Structure

    ''' <summary>
    ''' Selects which MortalityHistoryData member UpdateData writes.
    ''' </summary>
    Private Enum StructMember
        MortalityForDay
        MortalityForDayPercent
        MortalityAccumulate
        MortalityAccumulatePercent
    End Enum

    ''' <summary>
    ''' Holds one decoded record: its growth day and a MortalityData array indexed by mortality
    ''' type.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As Integer
        Dim MortalityData() As MortalityHistoryData

        ''' <summary>
        ''' ReDim takes the upper bound, so passing 2 gives three entries, indices 0 to 2, one each
        ''' for Mortality, Culled and Total.
        ''' </summary>
        Sub New(ArraySize As Integer)
            ReDim MortalityData(ArraySize)
        End Sub

        ''' <summary>
        ''' Writes Value into the chosen member of the entry for MortalityType; any exception from
        ''' the conversion or the index is caught and ignored, so that member keeps its old value.
        ''' </summary>
        Public Sub UpdateData(MortalityType As MortalityTypes, MemberToUpdate As StructMember, Value As Object)
            Try

                Select Case MemberToUpdate
                    Case StructMember.MortalityForDay
                        MortalityData(MortalityType).MortalityForDay = Value
                    Case StructMember.MortalityForDayPercent
                        MortalityData(MortalityType).MortalityForDayPercent = Value
                    Case StructMember.MortalityAccumulate
                        MortalityData(MortalityType).MortalityAccumulate = Value
                    Case StructMember.MortalityAccumulatePercent
                        MortalityData(MortalityType).MortalityAccumulatePercent = Value

                End Select

            Catch ex As Exception

            End Try
        End Sub


    End Structure


    ''' <summary>
    ''' For Mortality and Culled this holds the running total after the last record, but for Total
    ''' only that record's daily total.
    ''' </summary>
    Protected m_intAccumulateForDay(MortalityTypes.Total) As Integer
    ''' <summary>
    ''' Running sum of the daily Total counts over all records processed, also readable and settable
    ''' through MortalitySum.
    ''' </summary>
    Protected m_intMortalitySum As Integer
    Protected m_objInitiatePoultry As InitiatePoultry
    Private m_boolAddToOffset As Boolean

#Region "DB Table definitions"
    Public Sub New()
        'Create TableDB
        _ShowColumnsHeader = True
        ' Four 2-byte fields per record, as read in CopyData, make 8 bytes.
        struct_size = 8
        m_strTableName = "Mortality"
        ' Twelve columns, four per mortality type; AddReceivedRecordToDB builds the same names
        ' from the type name plus #, Percent, Accumulate or AccumulatePercent, so the two lists
        ' must stay in step.
        m_strListDBTableColumnsNames.AddRange(New String() {"Mortality#", "MortalityPercent", "MortalityAccumulate", "MortalityAccumulatePercent", _
       "Culled#", "CulledPercent", "CulledAccumulate", "CulledAccumulatePercent", _
       "Total#", "TotalPercent", "TotalAccumulate", "TotalAccumulatePercent"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 66
        m_boolAddToOffset = False


    End Sub


#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Setting this ignores the value given and resets the current PC index to zero, while reading
    ''' defers to the base class.
    ''' </summary>
    Public Overrides Property PCTableIndex() As Long
        Set(value As Long)
            m_intCurrentPCIndex = 0
        End Set
        Get
            Return MyBase.PCTableIndex

        End Get
    End Property

    Public Property MortalitySum() As Integer
        Get
            Return m_intMortalitySum
        End Get
        Set(value As Integer)
            m_intMortalitySum = value
        End Set
    End Property

    Public Overrides Property CurrentControllerTableIndex() As Long
        Set(value As Long)
            m_intCurrentControllerIndex = value
        End Set
        Get
            Return m_intCurrentControllerIndex
        End Get
    End Property

    ''' <summary>
    ''' Only a non-null table with at least one column replaces the current one; the old table is
    ''' cleared and disposed first and m_boolAddToOffset becomes True, and any other value is
    ''' ignored.
    ''' </summary>
    Public Overrides Property TableDB() As DataTable
        Set(ByVal value As DataTable)
            If Not (value Is Nothing) Then
                If (value.Columns.Count > 0) Then
                    If Not (m_dtObjTableDB Is Nothing) Then m_dtObjTableDB.Clear()
                    DisposeObject(m_dtObjTableDB)
                    m_dtObjTableDB = value
                    m_boolAddToOffset = True
                End If
            End If
        End Set
        Get
            Return m_dtObjTableDB
        End Get
    End Property
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' After the base calculation, adjusts the read window by matching the text ToString returns,
    ''' so renaming a class or overriding ToString changes which branches run.
    ''' </summary>
    Protected Overrides Sub CalculateOffsetAndByteToRead()
        MyBase.CalculateOffsetAndByteToRead()

        If Me.ToString.Contains("Management") Then m_intOffset += 4

        ' AC 1.4
        If Me.ToString.Contains("History") Or Me.ToString.Contains("Count") Then
            m_intTotalNofRecords += 1
            ' The 252 guard caps the result: 248 becomes 252, while 252 or more is left unchanged,
            ' so this step never takes the block size past 255.
            If (m_intNofRecordsInBlockSizeInBytes < 252) Then m_intNofRecordsInBlockSizeInBytes += 4
        End If

    End Sub


    ''' <summary>
    ''' Turns the oldest queued record into one table row; RecordIndex is the growth day times the
    ''' 8-byte record size, so day 12 gives 96, and that index is also added to
    ''' m_intListAddedIndexes.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        'Adding 3 data records for each mortality type by header suffix: Mortality [0], Culled [1] or Total [2]
        ' and for each record 4 column: #, Percent, Accumulate and AccumPercent
        For MortalityType = MortalityTypes.Mortality To MortalityTypes.Total
            Try
                    Dim tempMortality As MortalityHistoryData = m_objQueueRecord.MortalityData(MortalityType)
                    ' Counts are formatted with no decimals and percentages with two, so 0.4 is
                    ' stored as 0.40.
                    m_objTableRecordToAdd(MortalityType.ToString + "#") = String.Format("{0:0}", tempMortality.MortalityForDay)
                    m_objTableRecordToAdd(MortalityType.ToString + "Percent") = String.Format("{0:0.00}", tempMortality.MortalityForDayPercent)
                    m_objTableRecordToAdd(MortalityType.ToString + "Accumulate") = String.Format("{0:0}", tempMortality.MortalityAccumulate)
                    m_objTableRecordToAdd(MortalityType.ToString + "AccumulatePercent") = String.Format("{0:0.00}", tempMortality.MortalityAccumulatePercent)

            Catch ex As Exception
                ' On failure the record is disposed, the error is logged and rethrown wrapped, and
                ' the row is never added to the table.
                DisposeObject(m_objQueueRecord)
                Utilities.WriteErrorToFile("NewHistoryMortality", "AddReceivedRecordToDB", 0, 0, ex.ToString())
                Throw New Exception("IN NewHistoryMortality [BROILER]:" & vbNewLine & ex.ToString)
            End Try

        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Both daily counts must be set before this runs. The running totals must be worked out before
    ''' the percentages, which read them. Culled gets its running total here in the same way as
    ''' Mortality.
    ''' </summary>
    Private Sub SetCalculatedData()
        Dim objData As Object
        Try
            'AccumulateForDay #:: [Calculated Value]
            objData = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + m_intAccumulateForDay(MortalityTypes.Mortality)
            ' Each type's running total is today's count plus the carried total, so Mortality
            ' counts of 5 then 3 give 5 then 8, and the new total is stored back for the next
            ' record.
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityAccumulate, objData)
            m_intAccumulateForDay(MortalityTypes.Mortality) = CType(objData, Integer)

            objData = m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay + m_intAccumulateForDay(MortalityTypes.Culled)
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityAccumulate, objData)
            m_intAccumulateForDay(MortalityTypes.Culled) = CType(objData, Integer)

            'Total # :: [Calculated Value]
            objData = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay
            ' Total's daily count is Mortality plus Culled, so 3 and 1 give 4, and
            ' m_intAccumulateForDay(Total) is overwritten with this day value rather than added
            ' to.
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityForDay, objData)
            m_intAccumulateForDay(MortalityTypes.Total) = CInt(objData)

            'Accumulate Total# :: [Calculated Value]
            m_intMortalitySum += m_intAccumulateForDay(MortalityTypes.Total)
            ' The Total running total is m_intMortalitySum after today's Total has been added, so
            ' daily totals of 7 then 4 give 7 then 11.
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityAccumulate, m_intMortalitySum)

            'Calculate percent and accumulate percent
            For MorType = MortalityTypes.Mortality To MortalityTypes.Total
                ' With InitPoultry at 1000, a daily Total of 4 gives 0.4 and a running total of 11
                ' gives 1.1.
                objData = CalcPercent(MorType)
                m_objHistoryRecord.UpdateData(MorType, StructMember.MortalityForDayPercent, objData)
                objData = CalcAccumulatePercent(MorType)
                m_objHistoryRecord.UpdateData(MorType, StructMember.MortalityAccumulatePercent, objData)
            Next


        Catch ex As Exception
            ' A failure is logged and swallowed, so CopyData still queues the record with whatever
            ' fields were set before it.
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Gives the daily count as a percentage of InitPoultry, returning 0 when either the count or
    ''' InitPoultry is 0, which also avoids dividing by zero.
    ''' </summary>
    Private Function CalcPercent(MortalityType As MortalityTypes) As Single
        If (m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay = 0) Or (m_objInitiatePoultry.InitPoultry = 0) Then Return 0
        Return ((m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay / m_objInitiatePoultry.InitPoultry) * 100)

    End Function

    ''' <summary>
    ''' Works as CalcPercent does, but on the running total instead of the daily count.
    ''' </summary>
    Private Function CalcAccumulatePercent(MortalityType As MortalityTypes) As Single
        If (m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate = 0) Or (m_objInitiatePoultry.InitPoultry = 0) Then Return 0
        Return ((m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate / m_objInitiatePoultry.InitPoultry) * 100)

    End Function

#End Region

#Region "Public Methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The InitiatePoultry object supplies the divisor for every percentage, and the history
        ' buffer is then sized for 299 records, 8 * 299 = 2392 bytes.
        m_objInitiatePoultry = CreateObjectReference("InitiatePoultry", True, True)
        ' AC.1.4 is buffer full?
        m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 299 ' MAX_DAYS
    End Sub

    ''' <summary>
    ''' Decodes m_intNofRecordsInBlock records from conv_buf in order: growth day, the Mortality
    ''' daily count, the Culled daily count, then a fourth 2-byte field.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        Dim i16DataOneByte As Int16, i16DataTwoBytes As Int16, arr_loc As Integer = 1, i As Integer
        Dim GrowthDay As Short, FeedQty As Short, TotalFeedQty As Short
        Dim MortalityRemoved As Short

        For i = 0 To m_intNofRecordsInBlock - 1
            ' A new record is made for each loop pass, with three type entries.
            m_objHistoryRecord = New MortalityHistoryRecordData(2)
            ElementConverter(conv_buf, GrowthDay, data_direction, arr_loc, IsBigEndian)
            m_objHistoryRecord.GrowthDay = GrowthDay

            ElementConverter(conv_buf, FeedQty, data_direction, arr_loc, IsBigEndian)
            ' The value read into FeedQty is the Mortality daily count, and the one read into
            ' TotalFeedQty is the Culled count.
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityForDay, FeedQty)

            ElementConverter(conv_buf, TotalFeedQty, data_direction, arr_loc, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityForDay, TotalFeedQty)

            ElementConverter(conv_buf, MortalityRemoved, data_direction, arr_loc, IsBigEndian)

            ' Must come after both count reads, since it sums them and adds them to the carried
            ' totals.
            SetCalculatedData()

            ' Each record moves the PC index on by 8 bytes and cuts the number of records still
            ' expected by one.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            ' The finished record waits in the queue until AddReceivedRecordToDB takes it.
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)

        Next
    End Sub
#End Region

End Class
