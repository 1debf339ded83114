''' <summary>
''' The block-wise read of a history table: each ReadData call reads the next block of records, as
''' many as fit in one protocol block; once none is left the read process stops, so
''' ProcessReceivedBlockOfData only flushes the offline buffer and DequeueData ends.
''' </summary>
Partial Public MustInherit Class cHistoryTable

    ''' <summary>
    ''' Used when the message assembly does not tell its protocol block size.
    ''' </summary>
    Private Const DEFAULT_PROTOCOL_BLOCK_SIZE As Integer = 255

    ''' <summary>
    ''' Sets the read range from the controller's current index and the last index the PC holds.
    ''' The PC index goes first, since the controller index setters work out the records to read.
    ''' </summary>
    Public Sub PrepareForRead(ByVal ControllerIndex As Long, ByVal PCIndex As Long)
        m_intTotalNofRecordsToComplete = 0
        m_intTotalNofRecords = 0
        m_intCurrentControllerIndex = 0
        m_intListAddedIndexes.Clear()
        PCTableIndex = PCIndex
        CurrentControllerTableIndex = ControllerIndex
    End Sub

    ''' <summary>
    ''' The adjusting that the records' AddedIndexes are kept for: a read starts at the last record
    ''' the PC holds, so that record comes again; the row held before is dropped and the row just
    ''' read (one of the last AddedIndexes.Count rows) stays.
    ''' </summary>
    Protected Sub RemoveRowsReadAgain()
        If m_dtObjTableDB Is Nothing OrElse Not m_dtObjTableDB.Columns.Contains(RecordIndex) Then Return
        Dim setAdded As New HashSet(Of Double)(m_intListAddedIndexes.Select(Function(i) Val(i)))
        For i As Integer = m_dtObjTableDB.Rows.Count - m_intListAddedIndexes.Count - 1 To 0 Step -1
            If setAdded.Contains(Val(m_dtObjTableDB.Rows(i)(RecordIndex))) Then m_dtObjTableDB.Rows.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Works out how many records are still to be read (m_intTotalNofRecordsToComplete);
    ''' AllRecordsReceived calls it before it checks for zero. Each history family overrides it.
    ''' </summary>
    Protected Overridable Sub CalculatedRecords()
    End Sub

    ''' <summary>
    ''' Sizes the next block: the records left, at most as many whole records as one protocol
    ''' block holds (at least one).
    ''' </summary>
    Protected Overridable Sub CalculateOffsetAndByteToRead()
        Dim intBlockSize As Integer = DEFAULT_PROTOCOL_BLOCK_SIZE
        If m_objCommunicationMessageAssembly IsNot Nothing Then intBlockSize = m_objCommunicationMessageAssembly.ProtocolBlockSize
        If m_intRecordSize <= 0 Then m_intRecordSize = struct_size

        m_intNofRecordsInBlock = Math.Max(1, CInt(intBlockSize \ Math.Max(1L, m_intRecordSize)))
        m_intNofRecordsInBlock = Math.Max(0, Math.Min(m_intNofRecordsInBlock, m_intTotalNofRecordsToComplete))
        m_intNofRecordsInBlockSizeInBytes = CInt(m_intNofRecordsInBlock * m_intRecordSize)
        ' conv_buf holds the block from index 1 on.
        m_intHistoryIndex = m_intNofRecordsInBlockSizeInBytes + 1
    End Sub

    ''' <summary>
    ''' The controller offset, in bytes, of the next block: the PC index, which the AC2000 CopyData
    ''' moves on by each record it takes. Bases that keep their running position elsewhere override it.
    ''' </summary>
    Protected Overridable Function NextBlockOffset() As Long
        Return m_intCurrentPCIndex
    End Function

    ''' <summary>
    ''' Reads the next block of records into conv_buf, or, when every record has come, ends the
    ''' read process and returns True. Offline, the whole saved history is read at once.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        If WorksOffline Then Return ReadDataFromOffline(conv_buf)
        If AllRecordsReceived() OrElse m_intNofRecordsInBlock = 0 Then
            StopProcess()
            Return True
        End If

        Dim intOffset As Long = NextBlockOffset() + offset
        ReDim conv_buf(m_intNofRecordsInBlockSizeInBytes)
        Return m_objCommunicationMessageAssembly.ReadHistoryMessage(conv_buf, Primary, m_intTableCommandID, CUShort(m_intNofRecordsInBlockSizeInBytes),
                                                                    CUShort(intOffset), CByte(m_enumTableVersion), CInt(m_intRecordSize),
                                                                    CInt(m_intTotalNofRecords * m_intRecordSize))
    End Function

End Class
