''' <summary>
''' Test double of the message assembly that the tables call late bound (Communication's MessageAssembly): it serves
''' reads from, and keeps writes in, a byte array per command, and answers a size request with that array's
''' length. A read of a command it lacks fails, and GetProtocolError then answers ReadError (&amp;H70, a
''' NACK, unless the test sets another). Requests lists what was asked: "read|write command size@offset",
''' "size command".
''' </summary>
Public Class ControllerMemory
    Public ReadOnly Tables As New Dictionary(Of Short, Byte())
    ''' <summary>The message version of the last read, as the table sent it.</summary>
    Public LastReadVersion As Byte
    ''' <summary>The bytes a history read takes at most, as the message assembly tells it.</summary>
    Public Property ProtocolBlockSize As Integer = 255
    Public ReadOnly Requests As New List(Of String)
    Public ReadError As Integer = &H70

    Public Function ReadMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short,
                                ByVal TotalMessageSize As UShort, ByVal MessageOffset As UShort, ByVal MessageVersion As Byte,
                                Optional ByVal MessageRecordSize As Integer = 0, Optional ByVal IsReadAlarm As Boolean = False,
                                Optional ByVal ReloadProtocolConfig As Boolean = False) As Boolean
        Requests.Add(String.Format("read {0} {1}@{2}", MessageCommand, TotalMessageSize, MessageOffset))
        LastReadVersion = MessageVersion
        If Not Tables.ContainsKey(MessageCommand) Then Return False
        Array.Copy(Tables(MessageCommand), MessageOffset, conv_buf, 1, Math.Min(CInt(TotalMessageSize), Tables(MessageCommand).Length - MessageOffset))
        Return True
    End Function

    Public Function ReadHistoryMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short,
                                       ByVal MessageBlockSize As UShort, ByVal MessageOffset As UShort, ByVal MessageVersion As Byte,
                                       Optional ByVal MessageRecordSize As Integer = 0, Optional ByVal MessageTotalSize As Integer = 0) As Boolean
        Return ReadMessage(conv_buf, ControllerID, MessageCommand, MessageBlockSize, MessageOffset, MessageVersion)
    End Function

    Public Function TransmitMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short,
                                    ByVal TotalMessageSize As UShort, ByVal MessageOffset As UShort, ByVal MessageVersion As Byte,
                                    Optional ByVal MessageRecordSize As Integer = 0, Optional ByVal SpecialTableDelay As Integer = 0) As Boolean
        Requests.Add(String.Format("write {0} {1}@{2}", MessageCommand, TotalMessageSize, MessageOffset))
        Dim data(MessageOffset + TotalMessageSize - 1) As Byte
        If Tables.ContainsKey(MessageCommand) Then Array.Copy(Tables(MessageCommand), data, Math.Min(data.Length, Tables(MessageCommand).Length))
        Array.Copy(conv_buf, 1, data, MessageOffset, TotalMessageSize)
        Tables(MessageCommand) = data
        Return True
    End Function

    Public Function GetCommandSize(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short,
                                   ByVal TotalMessageSize As UShort, ByVal MessageVersion As Byte) As Boolean
        Requests.Add(String.Format("size {0}", MessageCommand))
        If Not Tables.ContainsKey(MessageCommand) Then Return False
        Array.Copy(BitConverter.GetBytes(Tables(MessageCommand).Length), 0, conv_buf, 1, 4)
        Return True
    End Function

    Public Function GetProtocolError() As Integer
        Return ReadError
    End Function

    ''' <summary>
    ''' The preferences the engine hands every table: this memory as the message assembly, and the
    ''' controller's command list, which gives each table its protocol version (1 here).
    ''' </summary>
    Public Function Preferences(Optional ByVal objPrefs As TablesPreferencesInitiator = Nothing) As TablesPreferencesInitiator
        If objPrefs Is Nothing Then objPrefs = New TablesPreferencesInitiator(Me)
        Dim commands As New Xml.Linq.XElement("Commands")
        For Each cmd As Short In Tables.Keys
            commands.Add(New Xml.Linq.XElement("Command_" & cmd, New Xml.Linq.XElement("Size", Tables(cmd).Length), New Xml.Linq.XElement("Version", 1)))
        Next
        objPrefs.ControllerCommandsSet = commands
        Return objPrefs
    End Function
End Class

Public Module HistoryReader
    ''' <summary>Reads a history as the engine's history manager does, and gives the rows saved.</summary>
    Public Function ReadHistory(ByVal objHistory As cHistoryTable, ByVal ControllerIndex As Long, ByVal PCIndex As Long) As DataTable
        Dim dtSaved As DataTable = Nothing
        objHistory.SaveHistoryTableDatabaseFunction = Sub(dt) dtSaved = dt
        objHistory.PrepareForRead(ControllerIndex, PCIndex)
        objHistory.StartReadProcess()
        While Not objHistory.DoneReadProcess()
            Assert.True(objHistory.ReadData(5))
            objHistory.ProcessReceivedBlockOfData()
        End While
        objHistory.DequeueData()
        Return dtSaved
    End Function
End Module
