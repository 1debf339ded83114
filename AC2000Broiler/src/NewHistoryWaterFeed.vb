' Decodes daily water or feed history records from a controller buffer into a display table,
' keeping a running total and a day-to-day percentage change. CopyData reads each record from
' conv_buf, builds a HistoryRecordData, fills Accumulated and DiffPercent from the running state
' in m_sngPreviousValue and m_intAccumulated, and enqueues it. AddReceivedRecordToDB later
' dequeues one record and formats it into a DataRow. The TableDB setter reseeds both running
' values from the last stored row, so totals continue across loads, and InitializeTable creates
' the NewWaterPulse object that CopyData needs for older water layouts.
Imports System.ComponentModel
Imports DalnoMex

Public Class NewHistoryWaterFeed
    Inherits HistoryBaseClass


#Region "Attributes"

    ''' <summary>
    ''' Reference value for the next record's DiffPercent; replaced after every record and reseeded
    ''' from the last table row.
    ''' </summary>
    Protected m_sngPreviousValue As Single
    ''' <summary>
    ''' Running sum of daily values, held as Single despite its prefix; grows by one daily value per
    ''' decoded record.
    ''' </summary>
    Protected m_intAccumulated As Single
    Protected m_objHistoryWaterPulse As NewWaterPulse

#End Region 'Attributes

#Region "Contructors"
    Sub New()

        MyBase.New()

        _ShowColumnsHeader = True
        ' Record size in bytes; RecordIndex is GrowthDay times this, so growth day 10 maps to
        ' index 60.
        struct_size = 6

        m_strTableName = "Water"
        ' Appended to the base column list; the feed subclass clears the list and supplies
        ' FeedDaily in place of WaterDaily.
        m_strListDBTableColumnsNames.AddRange(New String() {"WaterDaily", "Accumulated", "DiffPercent"})
        CreateHistoryDBTable()

        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 61

        m_sngPreviousValue = 0
        m_intAccumulated = 0
    End Sub

#End Region 'Contructors

#Region "Properties"
    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(Value As DataTable)
            If Value IsNot Nothing Then
                MyBase.TableDB = Value
                ' Only a non-empty table reseeds; a zero row count leaves both running values
                ' untouched.
                If (m_dtObjTableDB.Rows.Count) Then
                    With m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)
                        ' The table name is the only switch between water and feed handling here
                        ' and in the methods below.
                        If (m_strTableName = "Water") Then
                            m_sngPreviousValue = .Item("WaterDaily")
                        Else
                            m_sngPreviousValue = .Item("FeedDaily")
                        End If
                        m_intAccumulated = .Item("Accumulated")
                    End With
                End If
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Methods"

    Protected Function CalulateWaterDiffData(ReferenceValue As Single, CurrentValue As Single) As Single

        Dim sngDiffPercent As Single
        ' A zero reference has no defined percentage. NaN marks it, and the row then shows the
        ' not-available text.
        If (ReferenceValue = 0) Then
            sngDiffPercent = Single.NaN
        Else
            ' Reference 200 and current 230 give (30 / 200) * 100 = 15 percent.
            sngDiffPercent = ((CurrentValue - ReferenceValue) / ReferenceValue) * 100
        End If

        Return sngDiffPercent
    End Function

    Protected Sub SetWaterDiffData()

        ' The difference must be taken before the previous value is overwritten; swapping these
        ' lines would always give zero.
        m_objHistoryRecord.UpdateData(StructMember.DiffPercent, CalulateWaterDiffData(m_sngPreviousValue, m_objHistoryRecord.ControllerData.DailyValueWater))
        m_sngPreviousValue = m_objHistoryRecord.ControllerData.DailyValueWater

    End Sub

    Protected Sub SetFeedDiffData()

        m_objHistoryRecord.UpdateData(StructMember.DiffPercent, CalulateWaterDiffData(m_sngPreviousValue, m_objHistoryRecord.ControllerData.DailyValueFeed))
        m_sngPreviousValue = m_objHistoryRecord.ControllerData.DailyValueFeed

    End Sub

    ''' <summary>
    ''' Handles one queued record per call, so the queue must not be empty; Accumulated of -1 and a
    ''' NaN DiffPercent both become the not-available text.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.ControllerData.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = (m_objQueueRecord.ControllerData.GrowthDay * m_intRecordSize)
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        If (m_strTableName = "Water") Then
            ' Daily values are written as whole numbers, while DiffPercent keeps one decimal, so
            ' 15 becomes "15.0".
            m_objTableRecordToAdd.Item("WaterDaily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.DailyValueWater)
        Else
            m_objTableRecordToAdd.Item("FeedDaily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.DailyValueFeed)
        End If

        m_objTableRecordToAdd.Item("Accumulated") = IIf(m_objQueueRecord.CalculatedData.Accumulated = -1, Utilities.LANG_KEY_NA,
                                                        String.Format("{0:0}", m_objQueueRecord.CalculatedData.Accumulated))

        m_objTableRecordToAdd.Item("DiffPercent") = IIf(Single.IsNaN(m_objQueueRecord.CalculatedData.DiffPercent), Utilities.LANG_KEY_NA,
                                                        String.Format("{0:0.0}", m_objQueueRecord.CalculatedData.DiffPercent))

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub


    ''' <summary>
    ''' Buffer size is 299 records of 6 bytes, giving 1794 bytes.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Must run before CopyData, whose pre-version-3 water path multiplies by this object's
        ' pulse value.
        m_objHistoryWaterPulse = DirectCast(CreateObjectReference("NewWaterPulse", True, True), NewWaterPulse)

        m_intControllersHistoryBufferSizeInBytes = 299L * m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' A single offset variable is passed to every read in the block.
        Dim byte_offset As Integer = 1
        Dim DailyValueWater, DailyValueFeed, GrowthDay, Reserved As UInt16
        Dim DailyValue As Object

        For intLoopIndex = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New HistoryRecordData

            ' From version 3 a record holds GrowthDay, feed and water in that order; both values
            ' are read and only the one for this table is kept.
            If (Table_Version >= 3) Then

                Utilities.ElementConverter(conv_buf, GrowthDay, data_direction, byte_offset, IsBigEndian)
                m_objHistoryRecord.UpdateData(StructMember.GrowthDay, GrowthDay)
                Utilities.ElementConverter(conv_buf, DailyValueFeed, data_direction, byte_offset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, DailyValueWater, data_direction, byte_offset, IsBigEndian)

                If (m_strTableName = "Water") Then
                    DailyValue = DailyValueWater
                    m_objHistoryRecord.UpdateData(StructMember.DailyValueWater, DailyValue)
                Else
                    DailyValue = DailyValueFeed
                    m_objHistoryRecord.UpdateData(StructMember.DailyValueFeed, DailyValue)
                End If

            Else

                ' Older layouts hold water before a reserved word, and feed after it, with no
                ' growth day; GrowthDay then keeps the value from the previous record.
                If m_strTableName = "Water" Then
                    Utilities.ElementConverter(conv_buf, DailyValueWater, data_direction, byte_offset, IsBigEndian)
                    ' The raw count is scaled by the pulse value, so 50 counts at 2.5 give 125;
                    ' the result goes into a UInt16 field, so any fraction is rounded.
                    DailyValue = DailyValueWater * m_objHistoryWaterPulse.WaterPulse
                    m_objHistoryRecord.UpdateData(StructMember.DailyValueWater, DailyValue)
                    Utilities.ElementConverter(conv_buf, Reserved, data_direction, byte_offset, IsBigEndian)
                Else
                    Utilities.ElementConverter(conv_buf, Reserved, data_direction, byte_offset, IsBigEndian)
                    Utilities.ElementConverter(conv_buf, DailyValueFeed, data_direction, byte_offset, IsBigEndian)
                    DailyValue = DailyValueFeed
                    m_objHistoryRecord.UpdateData(StructMember.DailyValueFeed, DailyValue)
                End If

            End If

            ' The total is updated before the difference, and both rely on state carried over from
            ' earlier blocks and the reseeded table.
            m_intAccumulated += DailyValue

            m_objHistoryRecord.UpdateData(StructMember.Accumulated, m_intAccumulated)

            If (m_strTableName = "Water") Then
                SetWaterDiffData()
            Else
                SetFeedDiffData()
            End If

            ' Advances the position and lowers the remaining count once per decoded record.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1

            m_objHistoryRecord.UpdateData(StructMember.GrowthDay, GrowthDay)
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            Utilities.DisposeObject(m_objHistoryRecord)

        Next 'intLoopIndex

    End Sub

#End Region 'Methods

#Region "Enumarations"

    ' 'StructMember' must be declared as private [Except] when a struct/class object is initialized from a different class object.
    Protected Structure HistoryRecordData
        Dim CalculatedData As CalculatedData
        Dim ControllerData As ControllerData

        ''' <summary>
        ''' Value is converted implicitly to the type of the chosen field, so a Single given to a
        ''' UInt16 member is rounded.
        ''' </summary>
        Public Sub UpdateData(MemberToUpdate As StructMember, Value As Object)

            Select Case MemberToUpdate

                Case StructMember.DailyValueWater
                    ControllerData.DailyValueWater = Value

                Case StructMember.DailyValueFeed
                    ControllerData.DailyValueFeed = Value

                Case StructMember.GrowthDay
                    ControllerData.GrowthDay = Value

                Case StructMember.Accumulated
                    CalculatedData.Accumulated = Value

                Case StructMember.DiffPercent
                    CalculatedData.DiffPercent = Value

            End Select

        End Sub


    End Structure

    ''' <summary>
    ''' Holds the derived values that AddReceivedRecordToDB reads back when it formats the row.
    ''' </summary>
    Protected Structure CalculatedData
        Dim GrowthDay As UInt16
        Dim Water As UInt16
        Dim Feed As UInt16
        Dim Accumulated As Single
        Dim DiffPercent As Single
    End Structure

    Protected Structure ControllerData
        Dim DailyValueWater As UInt16
        Dim DailyValueFeed As UInt16
        Dim GrowthDay As UInt16
    End Structure

    Protected Enum StructMember
        DailyValueWater
        DailyValueFeed
        Accumulated
        DiffPercent
        GrowthDay
    End Enum

#End Region 'Enumarations


End Class

''' <summary>
''' Reads one Single from the buffer at offset 1 and exposes it as WaterPulse, the multiplier for
''' older water records.
''' </summary>
Public Class NewWaterPulse

    Inherits SolnoLio.cEmptyTable

#Region "Attributes"

    Private m_intWaterPulse As Single

#End Region 'Attributes

#Region "Contructors"

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 27
        m_strTableName = "NewWaterPulse"

    End Sub

#End Region 'Contructors

#Region "Properties"

    Public ReadOnly Property WaterPulse() As Single
        Get
            Return m_intWaterPulse
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim byte_offset = 1

        Utilities.ElementConverter(conv_buf, m_intWaterPulse, data_direction, byte_offset, IsBigEndian)

    End Sub

#End Region 'Methods

End Class
