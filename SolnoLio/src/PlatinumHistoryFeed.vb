Imports DalnoMex

Public Class PlatinumHistoryFeed
    Inherits cPlatinumHistoryBaseClass

#Region "Structures"
    ''' <summary>
    ''' Holds one history record. UpdateData routes a value to the ControllerData or CalculatedData
    ''' field named by the FeedStructMember value, and the value is implicitly converted from Object
    ''' to Single. A member with no matching Case is ignored.
    ''' </summary>
    Private Structure FeedHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As Long
        Dim CalculatedData As FeedCalculatedData
        Dim ControllerData As FeedControllerData

        Public Sub UpdateData(MemberToUpdate As FeedStructMember, Value As Object)
            Select Case MemberToUpdate
                Case FeedStructMember.FeederTotal
                    ControllerData.FeederTotal = Value
                Case FeedStructMember.Feeder_1
                    ControllerData.Feeder_1 = Value
                Case FeedStructMember.Feeder_2
                    ControllerData.Feeder_2 = Value
                Case FeedStructMember.ChangeFeeder_1
                    CalculatedData.ChangeFeeder_1 = Value
                Case FeedStructMember.ChangeFeeder_2
                    CalculatedData.ChangeFeeder_2 = Value
                Case FeedStructMember.ChangeTotal
                    CalculatedData.ChangeTotal = Value
            End Select
        End Sub
    End Structure

    Private Structure FeedCalculatedData
        Dim ChangeTotal As Single
        Dim ChangeFeeder_1 As Single
        Dim ChangeFeeder_2 As Single
    End Structure

    Private Structure FeedControllerData
        Dim FeederTotal As Single
        Dim Feeder_1 As Single
        Dim Feeder_2 As Single
    End Structure

    Friend Enum FeedStructMember
        Feeder_1
        Feeder_2
        ChangeTotal
        ChangeFeeder_1
        ChangeFeeder_2
        FeederTotal
    End Enum
#End Region
    Private m_sngPreviousFeed1 As Single
    Private m_sngPreviousFeed2 As Single
    Private m_objDeviceTime As Object

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New FeedHistoryRecordData
        ' The record size is taken from ControllerData alone, which holds the three feeder values
        ' read from the controller buffer. The calculated change fields are filled locally, so
        ' they are not counted.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_strTableName = "Feed"
        m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        ' The controller history buffer holds 80 records of m_intRecordSize bytes each.
        m_intControllersHistoryBufferSizeInBytes = 80L * m_intRecordSize
        m_sngPreviousFeed1 = 0
        m_sngPreviousFeed2 = 0
    End Sub

    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(value As DataTable)
            ' Seeds the previous feeder values from the last row of an existing table, so the
            ' first change computed after a reload is relative to stored data instead of zero. An
            ' empty table leaves both previous values at 0.
            If value Is Nothing Then Exit Property
            MyBase.TableDB = value
            If value.Rows.Count = 0 Then Exit Property
            With m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)
                m_sngPreviousFeed1 = .Item("Feeder_1")
                m_sngPreviousFeed2 = .Item("Feeder_2")
            End With
        End Set
    End Property

    ''' <summary>
    ''' Returns the percentage change of CurrentValue against ReferenceValue. A zero reference
    ''' yields the -1 sentinel, which AddReceivedRecordToDB shows as not available.
    ''' </summary>
    Private Function CalulateFeedDiffData(ReferenceValue As Single, CurrentValue As Single) As Single
        Dim res As Single
        If ReferenceValue = 0 Then
            Return -1
        End If
        ' For the first received record, CurrentValue is first scaled by 1440 / GetTime before
        ' being compared. For example, current 50, GetTime 720 and reference 80 give 50*1440/720 =
        ' 100, then 100/80*100 - 100 = 25. A current value of 0 or less leaves res at 0.
        If m_intTotalNofRecordsToComplete = 1 Then 'meaning this is the first received record
            If CurrentValue > 0 Then
                res = CurrentValue * 1440 / m_objDeviceTime.GetTime
                res = res / ReferenceValue * 100
                res = res - 100
            End If
        Else
            ' Example: reference 100 and current 110 give (110-100)/100*100 = 10.
            res = (CurrentValue - ReferenceValue) / ReferenceValue * 100
        End If
        Return res
    End Function

    ''' <summary>
    ''' Computes the three change values for the record in m_objHistoryRecord, then saves its
    ''' feeders as the reference for the next record, so records must be processed in order.
    ''' </summary>
    Private Sub SetFeedDiffData()
        Dim res As Single
        ' When the PC index is 1, there is no prior record to compare against. The changes stay at
        ' the -1 set in CopyData, and only the reference values are stored.
        If m_intCurrentPCIndex = 1 Then
            m_sngPreviousFeed1 = m_objHistoryRecord.ControllerData.Feeder_1
            m_sngPreviousFeed2 = m_objHistoryRecord.ControllerData.Feeder_2
        Else
            ' The total change uses the sum of Feeder_1 and Feeder_2 on both sides, not the
            ' FeederTotal value read from the controller.
            res = CalulateFeedDiffData(m_sngPreviousFeed1 + m_sngPreviousFeed2, _
                                      m_objHistoryRecord.ControllerData.Feeder_1 + m_objHistoryRecord.ControllerData.Feeder_2)
            m_objHistoryRecord.UpdateData(FeedStructMember.ChangeTotal, res)
            res = CalulateFeedDiffData(m_sngPreviousFeed1, m_objHistoryRecord.ControllerData.Feeder_1)
            m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_1, res)
            res = CalulateFeedDiffData(m_sngPreviousFeed2, m_objHistoryRecord.ControllerData.Feeder_2)
            m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_2, res)
            m_sngPreviousFeed1 = m_objHistoryRecord.ControllerData.Feeder_1
            m_sngPreviousFeed2 = m_objHistoryRecord.ControllerData.Feeder_2
        End If
    End Sub

    ''' <summary>
    ''' Moves one queued record into a new DataTable row. A change equal to -1 becomes LANG_KEY_NA;
    ''' every other value is rounded to a whole number. If an exception occurs, the error is logged,
    ''' and the record already dequeued is not put back.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Try
            m_objQueueRecord = m_objRecordsQueue.Dequeue
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd(GrowthDayColumn) = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd(RecordIndex) = m_objQueueRecord.RecordIndex
            ' Tracks which record indexes were added to the table.
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd(RecordIndex)))
            m_objTableRecordToAdd("ChangeTotal") = IIf(m_objQueueRecord.CalculatedData.ChangeTotal = -1, Utilities.LANG_KEY_NA, _
                                                       Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeTotal, 0)))
            m_objTableRecordToAdd("ChangeFeeder_1") = IIf(m_objQueueRecord.CalculatedData.ChangeFeeder_1 = -1, Utilities.LANG_KEY_NA, _
                                                          Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeFeeder_1, 0)))
            m_objTableRecordToAdd("ChangeFeeder_2") = IIf(m_objQueueRecord.CalculatedData.ChangeFeeder_2 = -1, Utilities.LANG_KEY_NA, _
                                                          Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeFeeder_2, 0)))
            m_objTableRecordToAdd("Feeder_1") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.ControllerData.Feeder_1), 0))
            m_objTableRecordToAdd("Feeder_2") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.ControllerData.Feeder_2), 0))
            ' FeederTotal is stored as text with no decimals, unlike the feeder columns, which are
            ' stored as truncated numbers.
            m_objTableRecordToAdd("FeederTotal") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.ControllerData.FeederTotal))

            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
            Utilities.DisposeObject(m_objQueueRecord)
            Utilities.DisposeObject(m_objTableRecordToAdd)

        Catch ex As Exception
            Utilities.DisposeObject(m_objQueueRecord)
            Utilities.DisposeObject(m_objTableRecordToAdd)
            Utilities.WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' After the base setup, keeps the related object whose type name is "Time". The first-record
    ''' branch of CalulateFeedDiffData calls its GetTime.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Time"
                    m_objDeviceTime = _RelatedObjects(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads m_intNofRecordsInBlock records from conv_buf. The values are read in the order
    ''' FeederTotal, Feeder_1, Feeder_2, and that order must match the controller layout.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim index As Integer = 1
        Dim res As Single
        Dim i As Integer
        For i = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New FeedHistoryRecordData
            Utilities.ElementConverterA(conv_buf, res, data_direction, index)
            m_objHistoryRecord.UpdateData(FeedStructMember.FeederTotal, res)
            Utilities.ElementConverterA(conv_buf, res, data_direction, index)
            m_objHistoryRecord.UpdateData(FeedStructMember.Feeder_1, res)
            Utilities.ElementConverterA(conv_buf, res, data_direction, index)
            m_objHistoryRecord.UpdateData(FeedStructMember.Feeder_2, res)
            ' The first record in the sequence gets -1 for every change, marking the values as not
            ' available.
            If m_intCurrentPCIndex = 1 Then
                m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_1, -1)
                m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_2, -1)
                m_objHistoryRecord.UpdateData(FeedStructMember.ChangeTotal, -1)
            End If
            ' The changes must be computed before AdvancedOffsetsAndGrowthDay moves on to the next
            ' record.
            SetFeedDiffData()
            AdvancedOffsetsAndGrowthDay()
        Next
    End Sub

End Class
