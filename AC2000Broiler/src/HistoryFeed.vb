' Turns blocks of daily water or feed values read from the controller into history table rows with
' a running total and a day-over-day percent change. CopyData decodes each record from the
' conversion buffer into a HistoryRecordData and queues it; AddReceivedRecordToDB later dequeues
' one record at a time and formats it into a DataRow. The previous daily value and running total
' live in fields that the TableDB setter seeds from the last stored row, so percentages and totals
' carry on across blocks. NewHistoryFeed reuses all of this, reading a four-byte Single per day
' instead of a two-byte count scaled by the water pulse.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class NewHistoryWater
    Inherits HistoryBaseClass
    ''' <summary>
    ''' Daily value of the last processed record, used as the reference for the next percent change.
    ''' </summary>
    Protected m_sngPreviousValue As Single
    ''' <summary>
    ''' Running sum of daily values, carried from block to block.
    ''' </summary>
    Protected m_intAccumulated As Single
    ''' <summary>
    ''' Supplies the WaterPulse multiplier for raw water counts; it is set in InitializeTable, so
    ''' that must run before CopyData reads water records.
    ''' </summary>
    Protected m_objHistoryWaterPulse As NewWaterPulse

    ''' <summary>
    ''' Selects which member of HistoryRecordData that UpdateData writes.
    ''' </summary>
    Protected Enum StructMember
        DailyValue
        Accumulated
        DiffPercent
        GrowthDay
    End Enum

    ' we need a dedicated structures 
    Protected Structure CalculatedData
        Dim GrowthDay As Short
        Dim Accumulated As Single
        Dim DiffPercent As Single
    End Structure

    ' we need a dedicated structures for accessing to array 
    Protected Structure ControllerData
        Dim DailyValue As Single
    End Structure

    Protected Structure HistoryRecordData
        Dim CalculatedData As CalculatedData
        Dim ControllerData As ControllerData

        ''' <summary>
        ''' Value arrives as Object and is converted implicitly to the type of the chosen member.
        ''' </summary>
        Public Sub UpdateData(MemberToUpdate As StructMember, Value As Object)
            Select Case MemberToUpdate
                Case StructMember.DailyValue
                    ControllerData.DailyValue = Value
                Case StructMember.GrowthDay
                    CalculatedData.GrowthDay = Value
                Case StructMember.Accumulated
                    CalculatedData.Accumulated = Value
                Case StructMember.DiffPercent
                    CalculatedData.DiffPercent = Value
            End Select
        End Sub
    End Structure

    Public Sub New()
        MyBase.New()

        Me._ShowColumnsHeader = True

        ' Bytes per controller record, matching the single UInt16 count that CopyData reads for
        ' water.
        Me.struct_size = 2

        Me.m_strTableName = "Water"

        m_strListDBTableColumnsNames.AddRange({"WaterDaily",
                                                "Accumulated",
                                                "DiffPercent"}
        )

        CreateHistoryDBTable()

        Me.select_last_row = True

        ' init the record size 
        Me.m_intRecordSize = Me.struct_size
        Me.m_intTableCommandID = 60

        Me.m_sngPreviousValue = 0
        Me.m_intAccumulated = 0
    End Sub

    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get

        Set(Value As DataTable)
            If Value Is Nothing Then
                Exit Property
            End If

            MyBase.TableDB = Value

            ' An empty table leaves the previous value and running total unchanged, so the next
            ' block starts from them.
            If Me.m_dtObjTableDB.Rows.Count = 0 Then
                Exit Property
            End If
            ' The last row holds the latest day, so it seeds the next block. For example, a last
            ' row of 200 with a total of 1500 makes a next day of 230 give 15.0 percent and a
            ' total of 1730.
            Dim objRow As DataRow = Me.m_dtObjTableDB.Rows(Me.m_dtObjTableDB.Rows.Count - 1)
            If Me.m_strTableName = "Water" Then
                Me.m_sngPreviousValue = objRow("WaterDaily")
            Else
                Me.m_sngPreviousValue = objRow("FeedDaily")
            End If
            Me.m_intAccumulated = objRow("Accumulated")

        End Set
    End Property

    ''' <summary>
    ''' Returns NaN when the previous day is zero, since no percentage can be formed; NaN is later
    ''' shown as LANG_KEY_NA. Example: previous 200, current 230 gives (230-200)/200*100 = 15.0.
    ''' </summary>
    Protected Function CalulateWaterDiffData(ReferenceValue As Single, CurrentValue As Single) As Single
        If ReferenceValue = 0 Then
            Return Single.NaN
        End If
        Return (CurrentValue - ReferenceValue) / ReferenceValue * 100
    End Function

    Protected Sub SetWaterDiffData()
        ' The percent change must be computed before the previous value is overwritten, or it
        ' would compare the day with itself.
        Me.m_objHistoryRecord.UpdateData(StructMember.DiffPercent, CalulateWaterDiffData(Me.m_sngPreviousValue, Me.m_objHistoryRecord.ControllerData.DailyValue))
        m_sngPreviousValue = Me.m_objHistoryRecord.ControllerData.DailyValue
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        ' first take out the first record in the queue
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue

        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow()
        Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.CalculatedData.GrowthDay
        ' This reverses the GrowthDay division in CopyData; for example, growth day 6 with record
        ' size 2 gives 12.
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.CalculatedData.GrowthDay * m_intRecordSize
        ' remember adujsted date in case we want to delete the record
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))

        If Me.m_strTableName = "Water" Then
            ' The "{0:0}" format rounds the value to whole units and stores it as text.
            Me.m_objTableRecordToAdd("WaterDaily") = String.Format("{0:0}", Me.m_objQueueRecord.ControllerData.DailyValue)
        Else
            Me.m_objTableRecordToAdd("FeedDaily") = String.Format("{0:0}", Me.m_objQueueRecord.ControllerData.DailyValue)

        End If

        ' An Accumulated of -1 or a DiffPercent of NaN is shown as LANG_KEY_NA; other values are
        ' rounded to whole units, and the percent change to one decimal.
        Me.m_objTableRecordToAdd("Accumulated") = IIf(Me.m_objQueueRecord.CalculatedData.Accumulated = -1, LANG_KEY_NA, String.Format("{0:0}", Me.m_objQueueRecord.CalculatedData.Accumulated))
        Me.m_objTableRecordToAdd("DiffPercent") = IIf(Single.IsNaN(Me.m_objQueueRecord.CalculatedData.DiffPercent), LANG_KEY_NA, String.Format("{0:0.0}", Me.m_objQueueRecord.CalculatedData.DiffPercent))


        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        DisposeObject(Me.m_objQueueRecord)
        DisposeObject(Me.m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objHistoryWaterPulse = Me.CreateObjectReference("NewWaterPulse", True, True)

        ' The buffer holds 500, 360 or 299 records depending on the table version. For version 1
        ' that is 1000 bytes for water (record size 2) and 2000 bytes for feed (record size 4).
        Select Case Me.Table_Version
            Case 1
                m_intControllersHistoryBufferSizeInBytes = 500 * Me.m_intRecordSize

            Case 2
                m_intControllersHistoryBufferSizeInBytes = 360 * Me.m_intRecordSize
            Case Else
                m_intControllersHistoryBufferSizeInBytes = 299 * Me.m_intRecordSize
        End Select
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim intDataIndex As Integer = 1
        Dim intWaterValue As UInt16
        Dim sngDailyValue As Single
        Dim obj As Object


        ' Each pass decodes one record and updates the running total, the percent change and the
        ' growth day before queuing the record.
        For i = 0 To Me.m_intNofRecordsInBlock - 1
            Me.m_objHistoryRecord = New HistoryRecordData

            If Me.m_strTableName = "Water" Then
                ElementConverter(conv_buf, intWaterValue, data_direction, intDataIndex, Me.IsBigEndian)
                ' A raw water count is converted to an amount by multiplying it by the pulse
                ' value.
                obj = intWaterValue * m_objHistoryWaterPulse.WaterPulse
            Else
                ElementConverter(conv_buf, sngDailyValue, data_direction, intDataIndex, Me.IsBigEndian)
                obj = sngDailyValue
            End If
            Me.m_objHistoryRecord.UpdateData(StructMember.DailyValue, obj)
            ' The total includes the current day, so the first day of a fresh table has a total
            ' equal to its daily value.
            Me.m_intAccumulated += obj
            Me.m_objHistoryRecord.UpdateData(StructMember.Accumulated, Me.m_intAccumulated)

            '' set the Diff data 
            Me.SetWaterDiffData()

            Me.m_intCurrentPCIndex += Me.m_intRecordSize
            Me.m_intTotalNofRecordsToComplete -= 1

            ' The growth day is taken after the index has advanced; for example, an index of 10
            ' becomes 12, and with record size 2 that gives day 6.
            Me.m_objHistoryRecord.UpdateData(StructMember.GrowthDay, Me.m_intCurrentPCIndex / Me.m_intRecordSize)
            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            ' Enqueue keeps a copy of the structure, so whatever DisposeObject does to the field
            ' afterwards does not reach the queued record.
            DisposeObject(Me.m_objHistoryRecord)
        Next
    End Sub


End Class
''' <summary>
''' Because m_strTableName is "Feed", the inherited code reads a Single per day with no pulse
''' scaling and uses the FeedDaily column.
''' </summary>
Public Class NewHistoryFeed
    Inherits NewHistoryWater

    Public Sub New()
        ' The base constructor runs first with the water settings; the lines below override them
        ' and create the table again.
        MyBase.New()
        Me._ShowColumnsHeader = True

        Me.struct_size = 4

        Me.m_strTableName = "Feed"
        ' The water column names added by the base constructor are removed before the feed list is
        ' added.
        Me.m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange({"GrowthDay",
                                                "RecordIndex",
                                                "FeedDaily",
                                                "Accumulated",
                                                "DiffPercent"}
        )

        CreateHistoryDBTable()

        Me.select_last_row = True

        ' init the record size 
        Me.m_intRecordSize = Me.struct_size
        Me.m_intTableCommandID = 61
    End Sub
End Class
