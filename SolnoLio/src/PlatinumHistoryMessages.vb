' Imports controller message history, where each record's fields are set by name at run time on a
' caller-supplied data object. Its size sets the record size, and MaxMessages records make up the
' controller's circular buffer. PCTableIndex converts a byte position from the database into a
' running record counter. CalculateControllerIndexAtFirstBufferEntry works out where the oldest
' buffered message lies once the buffer has wrapped. AdvancedOffsetsAndGrowthDay moves the byte
' offsets one record ahead per decoded message, stamps the record number and queues the record.
' The database table itself is copied out whole for display.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class PlatinumHistoryMessages

    Inherits cPlatinumHistoryBaseClass

#Region "Inner Properties"

    Protected Class MessagesControllerData
        Public Day As Short
    End Class

    Protected Enum MessagesStructMember
        Number
        Source
        Day
        DayOff
        Time
        TimeOff
    End Enum

    ''' <summary>
    ''' ControllerData is typed Object, so with Option Strict Off each assignment in UpdateData is
    ''' resolved at run time, and a data object lacking that member throws MissingMemberException.
    ''' </summary>
    Protected Structure MessagesHistoryRecordData
        Dim RecordIndex As Integer
        Dim ControllerData As Object
        Sub New(ByVal objControllerData As Object)
            ControllerData = objControllerData
        End Sub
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

#End Region

#Region "C-tors"

    Public Sub New()

        _ShowColumnsHeader = True
        m_strListDBTableColumnsNames.Clear()


        select_last_row = True
        m_intRecordsCounter = 0

    End Sub

    ''' <summary>
    ''' The buffer size is MaxMessages records; for example, 100 messages of 12 bytes give 1200
    ''' bytes.
    ''' </summary>
    Public Sub New(ByVal ControllerData As Object, ByVal MaxMessages As Integer)

        _ShowColumnsHeader = True
        m_objHistoryRecord = New MessagesHistoryRecordData(ControllerData)
        struct_size = sizeof(m_objHistoryRecord.ControllerData)
        DisposeObject(m_objHistoryRecord)
        m_strListDBTableColumnsNames.Clear()

        select_last_row = True

        m_intRecordSize = struct_size
        m_intRecordsCounter = 0
        m_intMaxNumberOfMessages = MaxMessages
        m_intControllersHistoryBufferSizeInBytes = MaxMessages * m_intRecordSize

    End Sub
    ''' <summary>
    ''' This leaves the record and buffer sizes unset; the ControllerData setter fills them later
    ''' using the MaxMessages stored here.
    ''' </summary>
    Public Sub New(ByVal MaxMessages As Integer)
        _ShowColumnsHeader = True
        m_strListDBTableColumnsNames.Clear()
        select_last_row = True
        m_intRecordsCounter = 0
        m_intMaxNumberOfMessages = MaxMessages
    End Sub

    Protected WriteOnly Property ControllerData As Object

        Set(value As Object)
            ' If MaxMessages was never set, as after the parameterless constructor, the buffer
            ' size computed here is 0.
            m_objHistoryRecord = New MessagesHistoryRecordData(value)
            struct_size = sizeof(m_objHistoryRecord.ControllerData)
            DisposeObject(m_objHistoryRecord)
            m_intRecordSize = struct_size
            m_intControllersHistoryBufferSizeInBytes = m_intMaxNumberOfMessages * m_intRecordSize
        End Set
    End Property
#End Region

#Region "Local Const Parameters"
    ''' <summary>
    ''' This is the running record number stamped on each queued record, rebuilt from the PC byte
    ''' index whenever PCTableIndex is set.
    ''' </summary>
    Private m_intRecordsCounter As Integer
    Protected m_intMaxNumberOfMessages As Integer
    Protected m_strListTableColumnsHeaderKeys As New List(Of String)


#End Region

#Region "cHistoryLog"

    Public Overrides Property PCTableIndex() As Long
        Get

            ' While records remain to be completed, the getter reports the in-progress byte offset
            ' m_intCalcIndexA instead of the stored index.
            If m_intTotalNofRecordsToComplete <> 0 Then
                m_intCurrentPCIndex = m_intCalcIndexA
            End If

            Return m_intCurrentPCIndex

        End Get

        Set(ByVal value As Long)

            WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex", m_intControllerID, m_intTableCommandID, "PC index received from DB: " & value, 0, True, False, "", False, False, "")
            m_intCurrentPCIndex = value
            ' The byte index is turned into a record count; for example, 2880 bytes with 12-byte
            ' records give 240.
            m_intRecordsCounter = value / m_intRecordSize
            WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex", m_intControllerID, m_intTableCommandID, "Records Counter: " & m_intRecordsCounter, 0, True, False, "", False, False, "")

            ' The read span is recalculated only when no earlier read is still pending.
            If m_intTotalNofRecordsToComplete = 0 Then
                'Init here the spin correction variables
                CalcTotalRecordsToRead()
            End If

        End Set
    End Property


    Protected Overrides Sub CalculateControllerIndexAtFirstBufferEntry()

        ' This counts how many full passes the controller has made over its circular buffer; since
        ' the buffer is MaxMessages records, 250 messages with MaxMessages 100 give 2.
        Dim m_intCurrentSpinCounter As Integer = CInt(Fix(m_intCurrentControllerIndex * m_intRecordSize / m_intControllersHistoryBufferSizeInBytes))
        If m_intCurrentSpinCounter Then
            m_boolControllerBufferSpin = True
            ' For example, with index 250 and max 100 this gives 50 + 100 * 1 = 150 as the index
            ' of the oldest entry still held.
            m_intControllerIndexAtFirstBufferEntry = (m_intCurrentControllerIndex Mod m_intMaxNumberOfMessages) + (m_intMaxNumberOfMessages * (m_intCurrentSpinCounter - 1))
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            ' This is the byte position in the buffer of the first record the PC lacks: with a
            ' 1200-byte buffer, 12-byte records, controller 250 and PC at record 240, it is 1200 -
            ' 10 * 12 = 1080.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - ((m_intCurrentControllerIndex - m_intCurrentPCIndex / m_intRecordSize) * m_intRecordSize)
            ' If the PC is more than a full buffer behind, reading starts at the buffer's start.
            If m_intControllerBufferIndex < 0 Then m_intControllerBufferIndex = 0

        End If
    End Sub

    Protected Overrides Sub AdvancedOffsetsAndGrowthDay()

        ' All three offsets move by one record per decoded message, and the remaining count drops
        ' by one.
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_intControllerBufferIndex += m_intRecordSize

        m_intRecordsCounter += 1
        m_objHistoryRecord.RecordIndex = m_intRecordsCounter

        ' After the last pending record, the PC index catches up with the controller index, so the
        ' next read starts from there.
        If m_intTotalNofRecordsToComplete = 0 Then
            m_intCurrentPCIndex = m_intCurrentControllerIndex
        End If
        ' The record is queued before DisposeObject releases the field, so the queue keeps the
        ' finished record.
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)

        DisposeObject(m_objHistoryRecord)

    End Sub

#End Region

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' The grid receives a copy of the whole database table.
        dg_table.Copy(m_dtObjTableDB.Copy)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' The counts come from the database table, not from the controller buffer.
        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
        Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count


    End Sub


End Class
