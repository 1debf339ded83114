''' <summary>
''' Turns a controller's daily mortality and cull history into table rows with running totals and
''' percentages. CopyData reads each record's daily mortality and cull counts from the conversion
''' buffer. SetCalculatedData adds them to accumulators kept on the instance and derives percentages
''' against the InitiatePoultry reference obtained in InitializeTable. The finished record is
''' queued, and AddReceivedRecordToDB later dequeues it and writes its twelve columns to the
''' DataTable. Because the accumulators carry across records and calls, records must arrive in
''' growth-day order.
''' </summary>
Public Class NewHistoryMortality
    Inherits HistoryBaseClass
    ''' <summary>
    ''' Running values carried from one record to the next; the Total slot holds the latest daily
    ''' total rather than an accumulation, which m_intMortalitySum keeps instead.
    ''' </summary>
    Protected m_intAccumulateForDay(2) As Integer ' 0 -> Mortality ; 1 -> Culled ; 2 -> total
    ''' <summary>
    ''' Running sum of daily totals (mortality plus culled), written as the Total accumulate column.
    ''' </summary>
    Protected m_intMortalitySum As Integer
    Protected m_objInitiatePoultry As InitiatePoultry
    Private m_boolAddToOffset As Boolean
#Region "STRUCT DECLARATIONS"
    Private Enum StructMember
        MortalityForDay
        MortalityForDayPercent
        MortalityAccumulate
        MortalityAccumulatePercent
    End Enum
    ''' <summary>
    ''' One growth day's values, with MortalityData indexed by MortalityTypes (Mortality, Culled,
    ''' Total).
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As Integer
        Public MortalityData() As MortalityHistoryData
        ''' <summary>
        ''' ReDim takes an upper bound, so passing 2 gives three entries, one per MortalityTypes
        ''' value.
        ''' </summary>
        Public Sub New(ByVal ArraySize As Integer)
            ReDim MortalityData(ArraySize)
        End Sub
        ''' <summary>
        ''' Value is converted on assignment to the member's type; a value that does not convert or
        ''' does not fit a UShort is dropped by the empty Catch, leaving the member at its previous
        ''' value.
        ''' </summary>
        Public Sub UpdateData(ByVal MortalityType As MortalityTypes, ByVal MemberToUpdate As StructMember, ByVal Value As Object)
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
    Private Structure MortalityHistoryData
        Public MortalityForDay As UShort
        Public MortalityForDayPercent As Single
        Public MortalityAccumulate As UShort
        Public MortalityAccumulatePercent As Single
    End Structure
#End Region
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        ' Four bytes per record, matching the two 2-byte Short values CopyData reads for each
        ' record.
        struct_size = 4
        m_strTableName = "Mortality"
        ' These names must equal each MortalityTypes name plus the suffixes "#", "Percent",
        ' "Accumulate" and "AccumulatePercent", because AddReceivedRecordToDB builds column names
        ' that way.
        m_strListDBTableColumnsNames.AddRange(New String() {"Mortality#", _
                                                            "MortalityPercent", _
                                                            "MortalityAccumulate", _
                                                            "MortalityAccumulatePercent", _
                                                            "Culled#", _
                                                            "CulledPercent", _
                                                            "CulledAccumulate", _
                                                            "CulledAccumulatePercent", _
                                                            "Total#", _
                                                            "TotalPercent", _
                                                            "TotalAccumulate", _
                                                            "TotalAccumulatePercent"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 66
        m_boolAddToOffset = False
    End Sub
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(value As Long)
            ' The assigned value is ignored; setting this property only resets the read position
            ' to the start.
            m_intCurrentPCIndex = 0
        End Set
    End Property
    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(value As Long)
            m_intCurrentControllerIndex = value
        End Set
    End Property
    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return m_dtObjTableDB
        End Get
        Set(ByVal value As System.Data.DataTable)
            If value IsNot Nothing Then
                If value.Columns.Count > 0 Then
                    If m_dtObjTableDB IsNot Nothing Then
                        ' The old table is emptied and disposed before the replacement is taken,
                        ' so no caller should still rely on the previous DataTable.
                        m_dtObjTableDB.Clear()
                    End If
                    DisposeObject(m_dtObjTableDB)
                    m_dtObjTableDB = value  ' it is for update from backup CSV
                    m_boolAddToOffset = True
                End If
            End If
        End Set
    End Property
    Protected Overrides Sub CalculateOffsetAndByteToRead()
        MyBase.CalculateOffsetAndByteToRead()
        ' ToString returns the runtime class name unless it is overridden, so these checks choose
        ' behaviour by which derived class is running.
        If Me.ToString.Contains("Management") Then
            m_intOffset += 4  ' skip the first accumulate that belongs to HISTORY table in Management
        End If
        If Me.ToString.Contains("History") Or Me.ToString.Contains("Count") Then
            ' One extra record is counted so that the leading accumulate record is read too; the
            ' byte count grows only while it stays below 252.
            m_intTotalNofRecords += 1
            If m_intNofRecordsInBlockSizeInBytes < 252 Then
                m_intNofRecordsInBlockSizeInBytes += 4  ' I want to address the first accumulate record of the 1st record in the block
            End If
        End If
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()

        Dim objHistoryRecord As MortalityHistoryData
        ' Each call handles exactly one queued record, so the queue must not be empty.
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' The record index is the byte position of the day, e.g. GrowthDay 5 times record size 4
        ' gives 20.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        For Mortality As MortalityTypes = MortalityTypes.Mortality To MortalityTypes.Total
            Try
                objHistoryRecord = m_objQueueRecord.MortalityData(Mortality)
                ' Counts are written with no decimals and percentages with two, as strings in the
                ' row.
                m_objTableRecordToAdd(Mortality.ToString & "#") = String.Format("{0:0}", objHistoryRecord.MortalityForDay)
                m_objTableRecordToAdd(Mortality.ToString & "Percent") = String.Format("{0:0.00}", objHistoryRecord.MortalityForDayPercent)
                m_objTableRecordToAdd(Mortality.ToString & "Accumulate") = String.Format("{0:0}", objHistoryRecord.MortalityAccumulate)
                m_objTableRecordToAdd(Mortality.ToString & "AccumulatePercent") = String.Format("{0:0.00}", objHistoryRecord.MortalityAccumulatePercent)
            Catch ex As Exception
                DisposeObject(m_objQueueRecord)
                ' The failure is logged and rethrown wrapped, so the row is not added and the
                ' caller sees the error.
                WriteErrorToFile("NewHistoryMortality", "AddReceivedRecordToDB", , , ex.ToString) : Throw New Exception("IN NewHistoryMortality [BROILER]:" & vbCrLf & ex.ToString)
            End Try
        Next Mortality
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
    Private Sub SetCalculatedData()
        Dim objSum As Object
        Try
            ' calculate The first column - mortality
            ' MORTALITY column
            objSum = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + m_intAccumulateForDay(MortalityTypes.Mortality)
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityAccumulate, objSum)
            m_intAccumulateForDay(MortalityTypes.Mortality) = objSum
            ' calculate The Second column - Culls
            ' CULLED column
            objSum = m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay + m_intAccumulateForDay(MortalityTypes.Culled)
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityAccumulate, objSum)
            m_intAccumulateForDay(MortalityTypes.Culled) = objSum
            ' MortalityTypes.Total
            ' This is daily mortality ,, mortality + culled daily
            objSum = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityForDay, objSum)
            m_intAccumulateForDay(MortalityTypes.Total) = objSum
            m_intMortalitySum += m_intAccumulateForDay(MortalityTypes.Total)
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityAccumulate, m_intMortalitySum)
            ' Set Mortality Percent
            For Mortality As MortalityTypes = MortalityTypes.Mortality To MortalityTypes.Total Step 1
                objSum = CalcPercent(Mortality)
                m_objHistoryRecord.UpdateData(Mortality, StructMember.MortalityForDayPercent, objSum)
                objSum = CalcAccumulatePercent(Mortality)
                m_objHistoryRecord.UpdateData(Mortality, StructMember.MortalityAccumulatePercent, objSum)
            Next Mortality
        Catch ex As Exception
            WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the share of the initial flock as a percentage, e.g. 3 of 1000 gives 0.3; zero
    ''' counts or a zero initial flock give 0 without dividing.
    ''' </summary>
    Private Function CalcPercent(ByVal MortalityType As MortalityTypes) As Single
        If m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay = 0 Or m_objInitiatePoultry.InitPoultry = 0 Then Return 0
        Return (m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay / m_objInitiatePoultry.InitPoultry) * 100
    End Function
    ''' <summary>
    ''' Works like CalcPercent but on the accumulate, e.g. 19 of 1000 gives 1.9.
    ''' </summary>
    Private Function CalcAccumulatePercent(ByVal MortalityType As MortalityTypes) As Single
        If m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate = 0 Or m_objInitiatePoultry.InitPoultry = 0 Then Return 0
        Return (m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate / m_objInitiatePoultry.InitPoultry) * 100
    End Function
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The percent calculations read InitPoultry from this reference, so InitializeTable must
        ' run before CopyData.
        m_objInitiatePoultry = CreateObjectReference("InitiatePoultry", True, True)
        ' The buffer size is a record count times 4 bytes, e.g. version 1 gives 500 × 4 = 2000
        ' bytes, version 2 gives 1440 and any other version 1196.
        Select Case Table_Version
            Case 1
                m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
            Case 2
                m_intControllersHistoryBufferSizeInBytes = 360 * m_intRecordSize
            Case Else
                m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
        End Select
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim MortalityForDay As Short
        Dim CullForDay As Short
        Dim i As Integer = 0, byte_offset As Integer = 1
        ' Version 1 tables start reading at byte 5 instead of 1, except for
        ' NewManagementMortality.
        If m_enumTableVersion = DalnoMex.TableVersion.Version1 Then
            If Not TypeOf (Me) Is NewManagementMortality Then byte_offset = 5
        End If
        For f As Integer = 0 To m_intNofRecordsInBlock - 1
            ' A fresh record per iteration keeps values from one growth day out of the next.
            m_objHistoryRecord = New MortalityHistoryRecordData(2)
            ' Mortality is read first and culls second, in the same order as the record's two
            ' Short values.
            ElementConverter(conv_buf, MortalityForDay, data_direction, byte_offset, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityForDay, MortalityForDay)  'set new value to structure
            ElementConverter(conv_buf, CullForDay, data_direction, byte_offset, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityForDay, CullForDay)  'set new value to structure
            ' The accumulators are updated here, so calling CopyData twice for the same block
            ' counts its records twice.
            SetCalculatedData()
            ' The growth day comes from the advanced position, e.g. starting from 0 after a
            ' PCTableIndex reset, the first record reaches 4 and 4 / 4 gives GrowthDay 1.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)  ' Enqueue to the Runtime queue
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
End Class
