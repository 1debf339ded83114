''' <summary>
''' Test double of the message assembly that the tables call late bound (017's MessageAssembly):
''' it serves reads from and keeps writes in a byte array per command, and answers a size request
''' with the length of that array. An unknown command fails like a controller NACK.
''' </summary>
Public Class ControllerMemory
    Public ReadOnly Tables As New Dictionary(Of Short, Byte())
    Public Property ProtocolBlockSize As Integer = 255
    Public ReadOnly Requests As New List(Of String)

    Public Function ReadMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short,
                                ByVal TotalMessageSize As UShort, ByVal MessageOffset As UShort, ByVal MessageVersion As Byte) As Boolean
        Requests.Add(String.Format("read {0} {1}@{2}", MessageCommand, TotalMessageSize, MessageOffset))
        If Not Tables.ContainsKey(MessageCommand) Then Return False
        Array.Copy(Tables(MessageCommand), MessageOffset, conv_buf, 1, TotalMessageSize)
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
End Class
