' Reads a scale's daily history from the controller, where each scale type has its own 80-record
' region in a shared buffer. Callers set the PC index, controller index and first-entry values
' through write-only properties, or InitializeTable takes the controller index from the growth
' day. ReadData then asks for the missing records, at most 800 bytes, starting at the scale's
' region plus an offset from CalculateOffsetAndByteToRead. CopyData decodes the returned buffer
' into ScaleControllerData entries keyed by growth day. Those entries are then served through the
' default ScaleData property.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class ScaleBaseClass
    Inherits cEmptyTable

#Region "RecordList"

#End Region
#Region "InnerVariebles"
    Protected m_enumScaleType As ScalesTypes
    Protected m_intScaleBufferOffset As Integer

#End Region
    ' Buffer
#Region "BufferVariebles"
    Protected m_listStructScaleData As New SortedList(Of Integer, ScaleControllerData)
    Private m_structScaleHistoryData As ScaleControllerData

#End Region

#Region "OffSets"
    Protected m_intOffset As Integer

#End Region
#Region "databaseOffSets"
    ''' <summary>
    ''' This is the largest number of bytes requested in one ReadData call.
    ''' </summary>
    Private m_intScaleDataBuffer As Integer = 800
    Private m_intCurrentPCIndex As Integer
    Private m_intCurrentControllerIndex As Integer
    Private m_intNOFRecordsToRead As Integer
    Private m_intCalcGrowthDayAtControllerBufferFirstEntry As Integer
    Private m_intControllerIndexAtFirstBufferEntry As Integer

#End Region


#Region "Class C'tor"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' C'tor + D'tor
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Protected Sub New(ByVal ScaleType As ScalesTypes, ByVal CommandID As Integer)

        '''''''''''''''''''''''''''''''''''''''''
        'Communication definitions
        '''''''''''''''''''''''''''''''''''''''''
        m_intTableCommandID = CShort(CommandID)
        m_enumScaleType = ScaleType

        '''''''''''''''''''''''''''''''''''''''''
        'Variable Offsets
        '''''''''''''''''''''''''''''''''''''''''
        struct_size = sizeof(m_structScaleHistoryData)
        m_intRecordSize = struct_size
        ' Regions are laid out by the enum's numeric value; for example, type 2 with 10-byte
        ' records starts at 2 * 10 * 80 = 1600.
        m_intScaleBufferOffset = ScaleType * m_intRecordSize * 80
        m_intOffset = m_intScaleBufferOffset

    End Sub

    Public Sub New()

    End Sub

#End Region
#Region "Class Properties"
    Default Public ReadOnly Property ScaleData(ByVal GrowthDay As Integer) As ScaleControllerData
        Get
            Try
                ' A growth day not in the list makes Item throw KeyNotFoundException, which is
                ' rethrown unchanged.
                Return m_listStructScaleData.Item(GrowthDay)
            Catch ex As Exception
                Throw
            End Try

        End Get
    End Property
    Public ReadOnly Property ScaleType As ScalesTypes
        Get
            Return m_enumScaleType
        End Get
    End Property

    ''' <summary>
    ''' These setters only store state; ReadData, CopyData and CalculateOffsetAndByteToRead read it
    ''' later.
    ''' </summary>
    Public WriteOnly Property PCIndex As Integer
        Set(ByVal value As Integer)
            m_intCurrentPCIndex = value
        End Set
    End Property
    Public WriteOnly Property CalcGrowthDayAtControllerBufferFirstEntry As Integer
        Set(ByVal value As Integer)
            m_intCalcGrowthDayAtControllerBufferFirstEntry = value
        End Set
    End Property
    Public WriteOnly Property ControllerIndexAtFirstBufferEntry As Integer
        Set(ByVal value As Integer)
            m_intControllerIndexAtFirstBufferEntry = value
        End Set
    End Property
    Public WriteOnly Property ControllerIndex As Integer
        Set(ByVal value As Integer)
            m_intCurrentControllerIndex = value
        End Set
    End Property
    Public WriteOnly Property NOFRecordsToRead As Integer
        Set(ByVal value As Integer)
            m_intNOFRecordsToRead = value

        End Set
    End Property

#End Region
#Region "Class Methods"
    ''' <summary>
    ''' Returns the byte offset within the scale's region to start reading from, and sets
    ''' _BytesToRead as a side effect.
    ''' </summary>
    Protected Overloads Function CalculateOffsetAndByteToRead(ByVal CurrentControllerRecordsIndex As Integer, ByVal NumberOfRecordsInDB As Integer, Optional ByVal DeviceDBSize As Integer = 0) As Integer
        Dim offset As Integer = 0

        ' This is how many records the database already holds past the controller's oldest
        ' buffered entry.
        Dim delta As Integer = NumberOfRecordsInDB - m_intControllerIndexAtFirstBufferEntry

        ' If the database index is before the oldest entry or ahead of the controller, reading
        ' starts at offset 0. In that case all of DeviceDBSize is requested, or every record up to
        ' the controller index when the buffer has not wrapped.
        If delta < 0 Or NumberOfRecordsInDB > CurrentControllerRecordsIndex Then
            delta = 0
            _BytesToRead = DeviceDBSize
            If m_intControllerIndexAtFirstBufferEntry = 0 Then
                _BytesToRead = CurrentControllerRecordsIndex * struct_size
            End If
        Else
            _BytesToRead = CurrentControllerRecordsIndex - delta
            If m_intControllerIndexAtFirstBufferEntry > 0 Then
                ' For example, with first entry 150, database 240 and controller 250, delta is 90
                ' and 10 records' bytes are requested; when both indexes are equal, one record is
                ' still requested.
                _BytesToRead = (CurrentControllerRecordsIndex - NumberOfRecordsInDB) * struct_size
                If _BytesToRead = 0 Then _BytesToRead = struct_size

            End If

        End If


        WriteLoggerFile("CommNsense - History", "Efficiency_CalculateOffset", m_intControllerID, m_intTableCommandID, ControlChars.Tab & "CurrentControllerRecordsIndex = " & CurrentControllerRecordsIndex _
                        & ControlChars.NewLine & ControlChars.Tab & "Me.NumberOfRecordsInDB = " & NumberOfRecordsInDB _
                        & ControlChars.NewLine & ControlChars.Tab & "offset = " & delta _
                        & ControlChars.NewLine & ControlChars.Tab & "Me._bytesToRead = " & _BytesToRead, 0, True, True, "", False, False, "")

        ' The record difference is turned into bytes; in the example above the result is 90 *
        ' record size.
        Return delta * m_intRecordSize
    End Function
#End Region


    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The controller index is taken from the growth day set by the base initialisation.
        m_intCurrentControllerIndex = m_intGrowthDay
    End Sub
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ' The count is the pending records capped at the buffer; for example, 50 pending 20-byte
        ' records exceed 800 bytes, so 40 are read.
        If ((m_intCurrentControllerIndex - m_intCurrentPCIndex) * m_intRecordSize) > m_intScaleDataBuffer Then
            m_intNOFRecordsToRead = m_intScaleDataBuffer / m_intRecordSize
        Else
            m_intNOFRecordsToRead = m_intCurrentControllerIndex - m_intCurrentPCIndex
        End If

        ' The offset parameter is overwritten, so the value passed by the caller is not used.
        offset = CalculateOffsetAndByteToRead(m_intCurrentControllerIndex, m_intCurrentPCIndex, m_intScaleDataBuffer)

        ' m_intOffset is the start of the scale's region plus the computed offset for this call.
        m_intOffset = m_intScaleBufferOffset + offset

        ' The request length is record size times the capped count; _BytesToRead from the offset
        ' calculation is not used here.
        If Not MyBase.ReadData(conv_buf, Primary, m_intTableCommandID, m_intRecordSize * m_intNOFRecordsToRead, m_intOffset, Table_Version) Then
            Return False
        End If

        Return True

    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim count As Integer
        Dim DateIndex As Integer = 1
        ' Keys continue from the PC index, or from the first-entry growth day when nothing has
        ' been read yet; the first key is that value plus one.
        Dim growthinDayIndex As Integer = IIf(m_intCurrentPCIndex = 0, m_intCalcGrowthDayAtControllerBufferFirstEntry, m_intCurrentPCIndex)

        Try
            Me.m_listStructScaleData.Clear()
            ' The For bound is evaluated once, so decrementing m_intNOFRecordsToRead inside the
            ' loop does not shorten it; the count ends at 0.
            For count = 0 To m_intNOFRecordsToRead - 1
                m_structScaleHistoryData = New ScaleControllerData
                growthinDayIndex += 1
                ' Five fields are decoded per record in this fixed order, always as LoadFromDb
                ' whatever data_direction is passed.
                ElementConverterA(conv_buf, m_structScaleHistoryData.CV, DataDirection.LoadFromDb, DateIndex)
                ElementConverterA(conv_buf, m_structScaleHistoryData.Uniformity, DataDirection.LoadFromDb, DateIndex)
                ElementConverterA(conv_buf, m_structScaleHistoryData.NumOfWeights, DataDirection.LoadFromDb, DateIndex)
                ElementConverterA(conv_buf, m_structScaleHistoryData.StandardDev, DataDirection.LoadFromDb, DateIndex)
                ElementConverterA(conv_buf, m_structScaleHistoryData.Weight, DataDirection.LoadFromDb, DateIndex)

                ' A growth day already in the list makes Add throw ArgumentException.
                Me.m_listStructScaleData.Add(growthinDayIndex, m_structScaleHistoryData)
                m_intNOFRecordsToRead -= 1
            Next
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the list keeps only the records added before
            ' the failure.
            WriteErrorToFile("HistoryScale", "GetScaleData", CByte(m_intControllerID), CInt(m_intTableCommandID), ex.ToString)
        End Try

    End Sub

#Region "PC Communication"
#End Region

End Class
