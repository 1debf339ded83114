' Reads a controller's day-by-day history buffer into history records. Everything rests on two
' positions, both in bytes in the normal flow: the PC index, set from the database, and the
' controller index. Setting CurrentControllerTableIndex (or PCTableIndex) works out how many
' records are left to read, capped at one full buffer. NextBlockOffset then gives the running
' position for each block, and every record decoded moves that position forward one record and
' queues the record. SensorHistory fixes the record size to one min/average/max triple and decodes
' blocks in CopyData.
Imports System.Runtime.InteropServices
Imports DalnoMex
Imports System.Data.SqlClient

Partial Public MustInherit Class cPlatinumHistoryBaseClass
    Inherits SolnoLio.cHistoryTable


    ''' <summary>
    ''' Number of records (days) one controller history buffer holds; the byte size of the buffer is
    ''' this times the record size.
    ''' </summary>
    Public Const MAX_DAY As Short = 80
    Protected m_intOffset As Integer
    Private m_boolCalculateOffset As Boolean
    Protected m_boolCalculteTotalReords As Boolean
    Protected m_intControllersHistoryBufferSizeInBytes As Integer
    ''' <summary>
    ''' Running byte position of the next record to read, starting at the PC index.
    ''' </summary>
    Protected m_intCalcIndexA As Long     'Current Index on DB
    Protected m_intControllerBufferIndex As Long

    Public Sub New()
        ' Placeholder in records only; derived classes must reset it to MAX_DAY * record size once
        ' the record size is known, as SensorHistory does.
        m_intControllersHistoryBufferSizeInBytes = MAX_DAY
        m_intOffset = 0
        m_boolCalculateOffset = True
        m_boolCalculteTotalReords = True
        m_intListAddedIndexes.Clear()

    End Sub


    Public Overrides Property CurrentControllerTableIndex As Long
        Get
            Return MyBase.CurrentControllerTableIndex
        End Get
        Set(value As Long)

            Utilities.WriteLoggerFile(NameOf(cPlatinumHistoryBaseClass), NameOf(CurrentControllerTableIndex), m_intControllerID, m_intTableCommandID, "Controller Index: " & value, 0, True, False, "", False, False, "")
            MyBase.CurrentControllerTableIndex = value
            ' Order matters: the first-entry index is computed while the controller index is still
            ' in records, and CalcTotalRecordsToRead then converts it to bytes in place.
            CalculateControllerIndexAtFirstBufferEntry()
            ' Guarded so the in-place multiplication by the record size runs once per read and not
            ' on every assignment.
            If m_intTotalNofRecordsToComplete <= 0 Then CalcTotalRecordsToRead()

        End Set
    End Property

    Public Overrides Property PCTableIndex() As Long
        Get
            ' While a read is in progress the reported index is the running byte position
            ' converted back to a record count.
            If Me.m_intTotalNofRecordsToComplete <> 0 Then Me.m_intCurrentPCIndex = Me.m_intCalcIndexA / Me.m_intRecordSize
            Return Me.m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", NameOf(PCTableIndex), Me.m_intControllerID, Me.m_intTableCommandID, ControlChars.NewLine & vbTab & vbTab & "PC index received from DB: " & value, 0, True, False, "", False, False, "")

            ' Converts a 1-based record number to the byte offset of the record before it, e.g.
            ' value 5 with 12-byte records gives 48; the first record read then advances to 60,
            ' which is growth day 5.
            Me.m_intCurrentPCIndex = value * Me.m_intRecordSize - Me.m_intRecordSize

            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", NameOf(PCTableIndex), Me.m_intControllerID, Me.m_intTableCommandID, ControlChars.NewLine & vbTab & vbTab & "PC index calculated: " & Me.m_intCurrentPCIndex, 0, True, False, "", False, False, "")

            If Me.m_intTotalNofRecordsToComplete = 0 Then CalcTotalRecordsToRead()

        End Set
    End Property


    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(value As DataTable)
            ' A Nothing table is ignored. A table with no columns does not replace the stored
            ' table; it only carries the first-buffer-entry index into the collect growth day.
            If value IsNot Nothing Then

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

    Protected Sub CalculateStartGrowthDayForCollect()

    End Sub

    Protected Overridable Sub CalculateControllerIndexAtFirstBufferEntry()

        ' Number of whole buffer wraps, e.g. controller index 100, 12-byte records, a 960-byte
        ' buffer: 1200 / 960 truncates to 1.
        Dim CalcControllerBufferSpin = CInt(Fix((m_intCurrentControllerIndex * m_intRecordSize) / m_intControllersHistoryBufferSizeInBytes))
        If CalcControllerBufferSpin <> 0 Then
            m_boolControllerBufferSpin = True
            ' For spin 1 this is 100 Mod 80 + 0 = 20; for index 160 (spin 2) it is 0 + 80 = 80.
            m_intControllerIndexAtFirstBufferEntry = CInt((m_intCurrentControllerIndex Mod MAX_DAY) + (MAX_DAY * (CalcControllerBufferSpin - 1)))
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            ' Byte position in the controller buffer where reading starts, e.g. 960 - (100 - 4) *
            ' 12 = -192, which is clamped to 0 below.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - ((m_intCurrentControllerIndex - (m_intCurrentPCIndex / m_intRecordSize)) * m_intRecordSize)
            If m_intControllerBufferIndex < 0 Then
                m_intControllerBufferIndex = 0
            End If
        End If
    End Sub

    Protected Overrides Sub CalculatedRecords()
        CalculateOffsetAndByteToRead()
    End Sub

    ''' <summary>
    ''' The PC index stays where the read began; the running position is m_intCalcIndexA.
    ''' </summary>
    Protected Overrides Function NextBlockOffset() As Long
        ' The running byte position, advanced per record, is used as the next block's offset.
        Return m_intCalcIndexA
    End Function

    Protected Overridable Sub CalcTotalRecordsToRead()

        ' Converts the controller index from records to bytes in place, so calling this twice
        ' would scale it twice.
        m_intCurrentControllerIndex *= m_intRecordSize

        ' If the controller is more than a full buffer ahead, only one buffer's worth can still be
        ' read: e.g. 1200 - 48 = 1152 > 960 gives 80 records, while index 30 gives (360 - 48) / 12
        ' = 26.
        If m_intCurrentControllerIndex - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes Then
            m_intTotalNofRecordsToComplete = CInt(m_intControllersHistoryBufferSizeInBytes / m_intRecordSize)
        Else
            m_intTotalNofRecordsToComplete = CInt((m_intCurrentControllerIndex - m_intCurrentPCIndex) / m_intRecordSize)
        End If
        m_intCalcIndexA = m_intCurrentPCIndex

        ' The overall total is set only once, so later recalculations do not overwrite it.
        If m_intTotalNofRecords <= 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

    Protected Overridable Sub AdvancedOffsetsAndGrowthDay()

        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        ' Growth day is the record number reached, e.g. 60 / 12 = 5.
        m_objHistoryRecord.GrowthDay = m_intCalcIndexA / m_intRecordSize
        m_intControllerBufferIndex += m_intRecordSize
        m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay
        If m_intTotalNofRecordsToComplete = 0 Then
            ' After the last record, the PC index is left as a record number (the last growth
            ' day), not a byte offset.
            m_intCurrentPCIndex = m_objHistoryRecord.GrowthDay
        End If
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub


    Protected Function RoundNumberForDisplay(ByVal value As Single, ByVal Fraction As Integer) As String

        Dim valueLionged As Long = CLng(Fix(value))
        Dim FinalValue As Double

        If value < 0 Then
            ' Only values with a fractional part go through RoundNumber; whole values are used as
            ' their truncated integer.
            FinalValue = IIf(value < valueLionged, RoundNumber(value, Fraction), valueLionged)
        Else
            FinalValue = IIf(value > valueLionged, RoundNumber(value, Fraction), valueLionged)
        End If

        ' E.g. 3.0 with Fraction 2 formats as "3.00".
        Return String.Format(FractionFormat(Fraction), FinalValue)
    End Function

    Private Function FractionFormat(ByVal fraction As Integer) As String
        ' Builds a composite format with one zero per decimal place, e.g. 2 gives "{0:0.00}" and 0
        ' or a negative count gives "{0:0}".
        Dim Format As String = "{0:0"
        Dim zeroInFormat = ""
        For i = 0 To fraction - 1
            zeroInFormat &= "0"
        Next
        If fraction > 0 Then Format &= "."
        Format &= (zeroInFormat & "}")

        Return Format
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub


End Class


Public Class SensorHistory

    Inherits cPlatinumHistoryBaseClass

    Protected Enum SensorStructMembers
        Avarage
        Minimum
        Maximum
    End Enum

    Protected Structure SensorHistoryRecordData


        Public GrowthDay As Short
        Public RecordIndex As Long
        Public ControllerData As ControllerHistorySensorData

        Public Sub UpdateData(ByVal MemberToUpdate As SensorStructMembers, ByVal Value As Object)

            Select Case MemberToUpdate
                Case SensorStructMembers.Avarage
                    ' Value is an Object and is converted implicitly to Single on assignment.
                    Me.ControllerData.AverageValue = Value

                Case SensorStructMembers.Minimum
                    Me.ControllerData.MinimumValue = Value

                Case SensorStructMembers.Maximum
                    Me.ControllerData.MaximumValue = Value


            End Select
        End Sub

    End Structure

    Protected Structure ControllerHistorySensorData

        Public AverageValue As Single
        Public MinimumValue As Single
        Public MaximumValue As Single
    End Structure


#Region "Constructors"
    Public Sub New(ByVal TableName As String)
        Me._ShowColumnsHeader = True
        Me.m_objHistoryRecord = New SensorHistoryRecordData
        ' Record size is taken from the sensor triple alone; GrowthDay and RecordIndex are not
        ' part of the wire record.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord.ControllerData)
        Utilities.DisposeObject(Me.m_objHistoryRecord)

        ' Column order matches the order CopyData decodes the fields: minimum, average, maximum.
        Me.m_strListDBTableColumnsNames.AddRange(New String() {"MinimumValue", "AverageValue", "MaximumValue"})

        Me.m_strTableName = TableName
        Me.CreateHistoryDBTable()
        Me.select_last_row = True
        Me.m_intRecordSize = Me.struct_size
        ' Must follow the record size assignment; it replaces the base constructor's placeholder
        ' with the real byte size of the buffer.
        Me.m_intControllersHistoryBufferSizeInBytes = MAX_DAY * Me.m_intRecordSize


    End Sub

#End Region

    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)


        ' Decoding starts one byte into conv_buf, and the same offset variable is passed to every
        ' conversion in the block.
        Dim offset As Integer = 1

        For i As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Dim min As Single
            ' A fresh record for each entry, since the previous one is queued and then handed to
            ' DisposeObject.
            Me.m_objHistoryRecord = New SensorHistoryRecordData
            ' One Single variable is reused for all three fields, and each value is stored before
            ' the next read overwrites it.
            Utilities.ElementConverterA(Me.conv_buf, min, data_direction, offset)
            Me.m_objHistoryRecord.UpdateData(SensorStructMembers.Minimum, min)
            Utilities.ElementConverterA(Me.conv_buf, min, data_direction, offset)
            Me.m_objHistoryRecord.UpdateData(SensorStructMembers.Avarage, min)
            Utilities.ElementConverterA(Me.conv_buf, min, data_direction, offset)
            Me.m_objHistoryRecord.UpdateData(SensorStructMembers.Maximum, min)
            ' Same bookkeeping as AdvancedOffsetsAndGrowthDay: advance one record, count it down,
            ' derive the growth day and queue the record.
            Me.m_intCalcIndexA += Me.m_intRecordSize
            Me.m_intTotalNofRecordsToComplete -= 1
            Me.m_objHistoryRecord.GrowthDay = Me.m_intCalcIndexA / Me.m_intRecordSize
            Me.m_intControllerBufferIndex += Me.m_intRecordSize
            Me.m_objHistoryRecord.RecordIndex = Me.m_objHistoryRecord.GrowthDay
            If Me.m_intTotalNofRecordsToComplete = 0 Then
                Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.GrowthDay
            End If
            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            Utilities.DisposeObject(Me.m_objHistoryRecord)

        Next

    End Sub

End Class
