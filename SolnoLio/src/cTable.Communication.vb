''' <summary>
''' The members of cTable that cTable.vb leaves out. The communication half reads and writes the
''' table through the message assembly that the preferences hand in (Communication's MessageAssembly, called
''' late bound), or through the offline .hex files when the controller works offline. The data sits
''' in conv_buf from index 1 on.
''' </summary>
Partial Public MustInherit Class cTable

    ''' <summary>
    ''' The controller answers a size request with a 4-byte length.
    ''' </summary>
    Private Const COMMAND_SIZE_BYTES As UShort = 4
    ''' <summary>
    ''' The direction GetAlarmsPart converts the alarm words in: out of conv_buf into the alarm.
    ''' </summary>
    Protected Const numeric As DataDirection = DataDirection.DATA_TO_PC
    ''' <summary>
    ''' The request type that TransmitData sends a table with.
    ''' </summary>
    Protected Const WRITE_REQUEST As Byte = 2

    Protected ReadOnly Property WorksOffline As Boolean
        Get
            Return TypeOf m_objTableInitSet Is TablesPreferencesInitiator AndAlso IsOfflineMode
        End Get
    End Property

    ''' <summary>
    ''' Reads TableSize bytes of the command at Offset into buffer(1..TableSize); offline, the whole
    ''' buffer comes from the table's .hex file instead. A good read is saved to that file when
    ''' saving to offline is on.
    ''' </summary>
    Public Overridable Function ReadData(ByRef buffer() As Byte, ByVal Primary As Byte, ByVal TableCommand As Short, ByVal TableSize As UShort,
                                         ByVal Offset As UShort, ByVal TableVersion As TableVersion) As Boolean
        If WorksOffline Then Return ReadDataFromOffline(buffer)
        If buffer Is Nothing OrElse buffer.Length <= TableSize Then ReDim Preserve buffer(TableSize)
        If Not m_objCommunicationMessageAssembly.ReadMessage(buffer, Primary, TableCommand, TableSize, Offset, CByte(TableVersion)) Then Return False
        SaveDataToOfflineIfRequired(buffer)
        Return True
    End Function

    ''' <summary>
    ''' Converts what the last read left in conv_buf into the table's fields.
    ''' </summary>
    Public Sub CopyData()
        CopyData(DataDirection.DATA_TO_PC)
    End Sub

    ''' <summary>
    ''' Reads the whole table into conv_buf.
    ''' </summary>
    Public Overridable Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return ReadData(conv_buf, Primary, m_intTableCommandID, CUShort(m_intTotalTableDataSize), offset, m_enumTableVersion)
    End Function

    Public Function ReadData(ByVal Primary As Byte) As Boolean
        Return ReadData(Primary, 0US)
    End Function

    ''' <summary>
    ''' Reads bytes_to_read bytes at offset into conv_buf; 0 reads the table's whole size.
    ''' </summary>
    Public Overridable Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        If bytes_to_read = 0 Then bytes_to_read = CUShort(m_intTotalTableDataSize)
        Return ReadData(conv_buf, Primary, m_intTableCommandID, bytes_to_read, offset, m_enumTableVersion)
    End Function

    ''' <summary>
    ''' Sends conv_buf(1..size) to the controller; CopyData(In) must have filled it.
    ''' </summary>
    Public Overridable Function TransmitData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return TransmitData(conv_buf, Primary, m_intTableCommandID, m_enumTableVersion, CUShort(m_intTotalTableDataSize), offset, WRITE_REQUEST)
    End Function

    Public Function TransmitData(ByVal Primary As Byte) As Boolean
        Return TransmitData(Primary, 0US)
    End Function

    ''' <summary>
    ''' Sends the table with a delay of its own between the blocks.
    ''' </summary>
    Public Function TransmitData(ByVal Primary As Byte, ByVal offset As UShort, ByVal SpecialTableDelay As Integer) As Boolean
        Return SendToController(conv_buf, Primary, m_intTableCommandID, m_enumTableVersion, CUShort(m_intTotalTableDataSize), offset, SpecialTableDelay)
    End Function

    ''' <summary>
    ''' Sends buffer(1..TotalTableDataSize) as command Table_Type; offline, the buffer is written to
    ''' the table's .hex file. Every table goes out as a write request, whatever Request holds.
    ''' </summary>
    Public Overridable Function TransmitData(ByRef conv_buf() As Byte, ByVal Primery As Byte, ByVal Table_Type As Short,
                                             ByVal Table_Version As TableVersion, ByVal m_intTotalTableDataSize As UShort,
                                             ByVal offset As UShort, ByVal Request As Byte) As Boolean
        Return SendToController(conv_buf, Primery, Table_Type, Table_Version, m_intTotalTableDataSize, offset, m_intTableDelayTime)
    End Function

    Private Function SendToController(ByRef buffer() As Byte, ByVal Primary As Byte, ByVal TableCommand As Short, ByVal TableVersion As TableVersion,
                                      ByVal TableSize As UShort, ByVal Offset As UShort, ByVal Delay As Integer) As Boolean
        If WorksOffline Then Return TransmitDataToOffline(buffer)
        Return m_objCommunicationMessageAssembly.TransmitMessage(buffer, Primary, TableCommand, TableSize, Offset, CByte(TableVersion), CInt(m_intRecordSize), Delay)
    End Function

    ''' <summary>
    ''' Asks the controller for the size of this table's command; the 4-byte answer lands in
    ''' conv_buf(1..4) (cCommandSize.CopyData reads it from there).
    ''' </summary>
    Public Function GetCommandSize() As Boolean
        If conv_buf Is Nothing OrElse conv_buf.Length <= COMMAND_SIZE_BYTES Then ReDim Preserve conv_buf(COMMAND_SIZE_BYTES)
        If WorksOffline Then Return ReadSizeFromOffline(conv_buf)
        If Not m_objCommunicationMessageAssembly.GetCommandSize(conv_buf, CByte(m_intControllerID), m_intTableCommandID, COMMAND_SIZE_BYTES, CByte(m_enumTableVersion)) Then Return False
        SaveSizeToOfflineIfRequired(conv_buf)
        Return True
    End Function

    ''' <summary>
    ''' The smart controller's type; cSmartTable keeps it, other tables have none of their own.
    ''' </summary>
    Public Overridable Property SmartType As SmartType

    ''' <summary>
    ''' Tables with no grid, such as the history property tables, have nothing to convert.
    ''' </summary>
    Public Overridable Sub ConvertDataFromStructureToDataTable()
    End Sub

End Class
