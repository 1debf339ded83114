''' <summary>
''' Runs a block-based request/answer protocol with controllers over a late-bound transporter, to
''' read or write their data. Each public call locks the instance, sets link control and request
''' type, then runs _ReadMessage or _TransmitMessage, two polling state machines sharing
''' _CommReceiveState, the buffers, attempt counters and _Status; callers then read _Status.Answer
''' and _conv_buf or _InBuffer. Each exchange sends a framed header, checks a 6-byte answer header
''' whose code picks the next state, and moves data in blocks closed by a one-byte additive
''' checksum. Failures are retried up to a configured count, raised through RNPError and logged to a
''' rolling file.
''' </summary>
Public Class clsRNP
    Private _BlockNum As Integer
    Private _ExpectedBytesToRead As Integer
    Private _BlockSize As Integer
    Private _DefinedBlockSize As Integer


    ''' <summary>
    ''' Current state of whichever state machine is running; both _ReadMessage and _TransmitMessage
    ''' drive it, CheckReceivedHeader, IsError and DataChecksum overwrite it, and RaiseErrorEvent
    ''' reports it as ProtocolState.
    ''' </summary>
    Private _CommReceiveState As Comm_State = Comm_State.SendRequest
    Private _CommTransmitState As Comm_State = Comm_State.SendRequest
    ''' <summary>
    ''' Snapshot of the state at the top of each loop pass; Log compares it with
    ''' _LastSavedStateForLog to drop repeated non-error messages from the same state.
    ''' </summary>
    Private _SavedStateForLog As Comm_State
    Private _LastSavedStateForLog As Comm_State

    ''' <summary>
    ''' Holds the frame last built (header, data block, EOT or MAC); SendData sends its whole
    ''' content, so every builder clears it first.
    ''' </summary>
    Private _OutBuffer As New List(Of Byte)
    Private _UtilityBuffer As Byte()
    ''' <summary>
    ''' First sized for the 6-byte answer header, then replaced by the data buffer of one block plus
    ''' its checksum byte; public methods read it after the loop ends.
    ''' </summary>
    Private _InBuffer As Byte()

    Private _LinkControl As LinkControl


    Private _SlaveID As Byte
    Private _MessageCommand As Short
    Private _MessageVersion As Byte
    Private _MessageRequestType As Byte
    ''' <summary>
    ''' Bytes still to move and the running controller address; EndMessage subtracts and adds the
    ''' block size after each good block.
    ''' </summary>
    Private _MessageSize As ULong
    Private _DataAddress As ULong
    Private _DataDirection As Data_Direction

    ''' <summary>
    ''' Milliseconds TimerExpire allows since the last StrechTimer; set from SetMessageTimeOut
    ''' before each wait.
    ''' </summary>
    Private _WaitTimeForMessage As Integer


    Private _StartTime As Long
    Private _WaitingForMsg As String

    ''' <summary>
    ''' Answer holds the last header answer code or an outcome set by the state machine: 2 when
    ''' EndMessage finishes, 119 on a local timeout, 125 or 126 on a data or header checksum
    ''' failure, 128 after checksum trouble.
    ''' </summary>
    Private _Status As _RequestStatus
    ''' <summary>
    ''' _Attempt counts requests sent for the current block and is reset at each EndMessage;
    ''' _BusyAttempt counts retries after a busy answer (127), which do not use up attempts.
    ''' </summary>
    Private _Attempt As Byte
    Private _BusyAttempt As Integer


    ''' <summary>
    ''' Limit checked in the Start state; taken from configuration per exchange, 3 when the
    ''' configured value is 0, and raised to 5 by DataChecksum after a checksum failure.
    ''' </summary>
    Private _MaxAttempt As Byte

    Private _Stop As Boolean
    Private _RequestType As Request_Type
    Private _ConnectionType As Connection_Type
    Private _RNP As Byte

    Private _WriteToLog As Boolean = True
    ''' <summary>
    ''' Declared as Object, so Send, Receive, BytesToRead, EmptyInputBuffer, OutputBufferIsEmpty and
    ''' EmptyOutputBuffer are bound at run time.
    ''' </summary>
    Private _Transporter As Object
    ''' <summary>
    ''' Defaults to the application folder; the log file, its Archive subfolder and, through
    ''' LoadConfig, the settings folder all derive from it.
    ''' </summary>
    Private _LoggerPath As String = My.Application.Info.DirectoryPath

    ''' <summary>
    ''' Parallel with _ErrorsListStr: the code at index i is described by the string at index i,
    ''' which IsError finds through IndexOf.
    ''' </summary>
    Private _ErrorsList As List(Of Byte) = New List(Of Byte)(New Byte() {&H74, &H76, &H79, &H75, &H78, &H7B, &H7A, &H7C, &HE, &H70, &H80})
    Private _ErrorsListStr As String() = {"CommNack.NackAdd", "CommNack.NackBOF", "CommNack.NackHardware", "CommNack.NackRange", "CommNack.NackID", "CommNack.NackPassword",
                                          "CommNack.NackReadOnly", "CommNack.NackVersion", "CommNack.NackShiftOut(communicator request for modem resource)", "CommNack.NackUnknown",
                                          "CommNack.NackChecksum"}

    ''' <summary>
    ''' Answer codes that let the exchange go on to its next state; _NextStateAnswersStr names them
    ''' in the same order.
    ''' </summary>
    Private _NextStateAnswers As List(Of Byte) = New List(Of Byte)(New Byte() {&H1, &H2, &H3, &H5, &H4})
    Private _NextStateAnswersStr As String() = {"_FileAck.AckOK", "_FileAck.AckFile", "_FileAck.AckFileRefresh", "_FileAck.NackFile", "_FileAck.NackFileValue"}


    ''' <summary>
    ''' Answer codes that suppress the next EOT when the answer header's type byte is &amp;H7F and
    ''' configuration SendEOT is False.
    ''' </summary>
    Private _CommunicatorIgnorEOT As List(Of Byte) = New List(Of Byte)(New Byte() {&H80, &HE, &H77, &H7F})
    Private _CommunicatorIgnorEOTStr As String() = {"CommNack.NackChecksum", "CommNack.NackShiftOut", "CommNack.NackTimeout", "CommNack.NackBusy"}

    Private _LogToDebug As Boolean = True
    Private _LocalBaudRate As Integer

    ''' <summary>
    ''' Replaced by the constructor argument; SetMessageTimeOut adds it to every timeout.
    ''' </summary>
    Private _TransporterDelayTime As Integer = 3500


    ''' <summary>
    ''' Last BytesToRead seen by DoneReceivMessage, passed on through the BytesReceived progress
    ''' event.
    ''' </summary>
    Private m_intReceiveByte As Integer


    Private m_intBlocksCounter As Integer = 1

    Private Const HEADER_CHECK As String = "Header Check"
    Private Const DATA_CHECK As String = "Data Check"

    Private m_boolReadDB As Boolean = False

    ''' <summary>
    ''' Scratch total used while SetMessageTimeOut sums its parts.
    ''' </summary>
    Private m_intTimeout As Integer

    ''' <summary>
    ''' Filled by RaiseErrorEvent and read back by IsError and the MoveState functions to log the
    ''' description just raised.
    ''' </summary>
    Private m_objError As ProtocolErrorObject

    ''' <summary>
    ''' Set by DataChecksum on a failed check; CommError and CommErrorIgnore then report answer code
    ''' 128.
    ''' </summary>
    Private m_boolChecksumErrorAccur As Boolean
    Private m_strMessage As String
    ''' <summary>
    ''' When False, the next SendEOT sends nothing and sets it back to True;
    ''' CheckIfEOTSHouldBeIgnored decides it per answer header, and each exchange starts with it
    ''' True.
    ''' </summary>
    Private m_boolSendEOF As Boolean

    Private m_intCalcChecksum As Integer
    Private m_intCalcChecksumLowByte As Byte
    Private m_intRefChecksum As Integer

    Private m_objConfig As New Config
    ''' <summary>
    ''' Set by AbortProtoclProcess; while True every read loop ends on its first pass.
    ''' </summary>
    Private m_boolAbortProcess As Boolean = False
    Private m_boolIgnoreChecksum As Boolean
    Private m_intTableDelay As Integer

    ''' <summary>
    ''' Measures the time since it was last started; a read's SendRequest waits until it exceeds
    ''' DelayRequestInMiliSeconds, then stops and resets it.
    ''' </summary>
    Private m_objStopwatch As Stopwatch

    Private m_boolIsTouch As Boolean


    ''' <summary>
    ''' Raised while waiting for data with the byte count seen so far; DB reads do not raise it.
    ''' </summary>
    Public Event BytesReceived(ByVal ReceivedBytes As Integer)
    Public Event RNPError(ByVal ProtocolError As Object)


    Private _IsHistoryRequest As Boolean = False

    ''' <summary>
    ''' Set in a transmit EndMessage when the bytes still to send equal the size of the block just
    ''' sent; TransmitMessage clears it before each call.
    ''' </summary>
    Private _IsLastBlockForTransmit As Boolean = False

    ''' <summary>
    ''' Archives any previous log and writes the session banner before LoadConfig, whose first Log
    ''' call appends to the fresh file. The stopwatch starts here so the first read's request delay
    ''' counts from construction.
    ''' </summary>
    Public Sub New(ByVal SelectedBlockSize As Integer, ByVal Transporter As Object, ByVal TransporterDelayTime As Integer, Optional ByVal DeviceType As String = "Serial", Optional ByVal WorkingPort As String = "COM1", Optional ByVal WorkingBaudRate As Integer = 9600,
                   Optional ByVal LoggerPath As String = "", Optional ByVal WriteLogToDisk As Boolean = True, Optional ByVal IsTouch As Boolean = False)


        m_boolIsTouch = IsTouch


        _DefinedBlockSize = SelectedBlockSize

        _Transporter = Transporter

        _TransporterDelayTime = TransporterDelayTime

        _WriteToLog = WriteLogToDisk


        If LoggerPath <> "" Then
            _LoggerPath = LoggerPath
        End If

        _LocalBaudRate = WorkingBaudRate

        m_strConnectionType = DeviceType
        m_intWorkingBaudRate = WorkingBaudRate
        m_strWorkingPort = WorkingPort

        StartRNPLogger()

        LoadConfig()

        m_objStopwatch = New Stopwatch
        m_objStopwatch.Start()

        ' Same rule as each exchange: a configured 0 means 3 attempts.
        _MaxAttempt = IIf(m_objConfig.RcvMaxAttempt = 0, 3, m_objConfig.RcvMaxAttempt)

        ' Failures while checking or archiving an oversized log are ignored, so they do not stop
        ' construction.
        Try
            If LoggerFileToBig() Then
                MoveLoggerFileToArchive()
                Log(BuildHeader(), False, False, True)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Property WriteToLog() As Boolean
        Get
            Return _WriteToLog
        End Get
        Set(value As Boolean)
            _WriteToLog = value
        End Set
    End Property

    ''' <summary>
    ''' Last answer code or outcome of the latest exchange; 2 means it completed.
    ''' </summary>
    Public ReadOnly Property RequestStatus() As Byte
        Get
            Return _Status.Answer
        End Get
    End Property

    Public Function Ping(ByVal SlaveID As Byte, ByRef RNP As Byte, ByRef UnitType As Byte, ByRef BigEndian As Boolean,
                         ByRef UnitSubType As Byte) As Boolean
        ' Locks the instance so one exchange at a time owns the shared buffers and state;
        ' AbortProtoclProcess and ResumeProtoclProcess don't take this lock and can run during an
        ' exchange.
        SyncLock Me
            ' Slave 0 only updates the EOT setting through PingCommunicator and returns True
            ' without filling the ByRef outputs.
            If SlaveID = 0 Then
                PingCommunicator()
                Return True
            End If
            Dim TableNum As Byte = 0
            Dim TableVersion As Byte = 1
            Dim TableType As Byte = 0
            Dim TableSize As Byte = 0


            m_boolReadDB = False

            _RequestType = Request_Type.ReqProtocolVersion

            SetLinkControl(SlaveID)

            ' The locals map by position onto _ReadMessage's parameters: command 0, total size 1
            ' (TableVersion), address 0, version 0. CalculateBlockSize then gives a one-byte
            ' block, so the data answer is 2 bytes: the protocol byte and its checksum.
            _ReadMessage(SlaveID, TableNum, TableVersion, TableType, TableSize, False)


            ' Outputs are filled only when the exchange completed; otherwise they keep the
            ' caller's values.
            If _Status.Answer = 2 Then
                UnitType = _Status.UnitType
                ' Bit 128 of the header's type byte marks big endian; the low 7 bits are the unit
                ' type.
                BigEndian = IIf(_Status.Endian = 128, True, False)
                ' CheckAnswer replaced _InBuffer with the data buffer, so index 0 is the single
                ' data byte, not the header's unit byte.
                _RNP = _InBuffer(0)
                RNP = _RNP
                UnitSubType = _Status.UnitSubType
                Return True
            Else
                Return False
            End If
        End SyncLock

    End Function

    ''' <summary>
    ''' Same exchange as the overload above, without returning the unit subtype.
    ''' </summary>
    Public Function Ping(ByVal SlaveID As Byte, ByRef RNP As Byte, ByRef UnitType As Byte, ByRef BigEndian As Boolean) As Boolean
        SyncLock Me
            If SlaveID = 0 Then
                PingCommunicator()
                Return True
            End If
            Dim TableNum As Byte = 0
            Dim TableVersion As Byte = 1
            Dim TableType As Byte = 0
            Dim TableSize As Byte = 0

            m_boolReadDB = False

            _RequestType = Request_Type.ReqProtocolVersion

            SetLinkControl(SlaveID)

            _ReadMessage(SlaveID, TableNum, TableVersion, TableType, TableSize, False)


            If _Status.Answer = 2 Then
                UnitType = _Status.UnitType
                BigEndian = IIf(_Status.Endian = 128, True, False)
                _RNP = _InBuffer(0)
                RNP = _RNP

                Return True
            Else
                Return False
            End If
        End SyncLock

    End Function

    ''' <summary>
    ''' Returns True only when the state machine ended with Answer 2. _conv_buf has TotalMessageSize
    ''' as its upper bound, so conv_buf must hold at least TotalMessageSize + 1 bytes; a shorter
    ''' buffer makes Array.Copy throw, conv_buf is left unchanged, and False is returned.
    ''' </summary>
    Public Function ReadMessage(ByRef conv_buf() As Byte, ByVal SlaveID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As UShort,
                                ByVal MessageOffset As UShort, ByVal MessageVersion As Byte, Optional ByVal ReloadConfig As Boolean = False) As Boolean

        SyncLock Me


            ' Slave 0 selects DCM link control, any other slave RCU; the value goes into the frame
            ' and its checksum.
            SetLinkControl(SlaveID)

            _RequestType = Request_Type.ReqAdmin

            m_boolReadDB = False

            _IsHistoryRequest = False

            ' A non-zero offset marks a history request. Its blocks then fill _conv_buf from the
            ' start instead of at their offsets.
            If MessageOffset <> 0 Then
                _IsHistoryRequest = True
            End If

            ' The offset travels as the data address in the header's address bytes and sets where
            ' CalculateBlockSize starts.
            _ReadMessage(SlaveID, MessageCommand, TotalMessageSize, MessageOffset, MessageVersion, ReloadConfig)

            ' _conv_buf was allocated by _ReadMessage with TotalMessageSize + 1 bytes and filled
            ' block by block.
            If _Status.Answer = 2 Then


                Try


                    Array.Copy(_conv_buf, 0, conv_buf, 0, _conv_buf.Length)


                Catch ex As Exception
                    Return False
                End Try

                Return True
            Else
                Return False
            End If

        End SyncLock


    End Function

    Public Function TransmitMessage(ByVal conv_buf() As Byte, ByVal SlaveID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As UShort,
                                    ByVal MessageOffset As UShort, ByVal MessageVersion As Byte, ByVal EndOfData As Boolean, ByVal TableDelay As Integer) As Boolean


        SyncLock Me

            ' Kept after the call, so SetMessageTimeOut adds it to later read timeouts as well.
            m_intTableDelay = TableDelay

            SetLinkControl(SlaveID)

            _RequestType = Request_Type.ReqAdmin

            m_boolReadDB = False

            _IsLastBlockForTransmit = False
            ' Offset and size are used as absolute positions in conv_buf while blocks are copied
            ' out.
            _TransmitMessage(conv_buf, SlaveID, MessageCommand, TotalMessageSize, MessageOffset, MessageVersion)

            If _Status.Answer = 2 Then
                Return True
            ElseIf _Status.Answer = 1 And EndOfData Then
                Log("Receive OK from controller instead of DONE (at the PC last block where command size:" & TotalMessageSize & ") _ControllerID = " & _SlaveID & " _InBuffer(ANSWER_HEADER.Unit) = " & _InBuffer(0) & "  _InBuffer(ANSWER_HEADER.UnitType) = " & _InBuffer(1), True, True)
                Return False

            Else
                Return False
            End If

        End SyncLock

    End Function

    Public Function ReadDBMessage(ByRef conv_buf() As Byte, ByVal SlaveID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As ULong,
                                  ByVal MasterDBIndex As ULong, ByVal MessageVersion As Byte) As Boolean

        SyncLock Me


            SetLinkControl(SlaveID)

            _RequestType = Request_Type.ReqDbFile

            ' Suppresses the BytesReceived progress event during this read.
            m_boolReadDB = True

            ' MasterDBIndex goes into the header's address bytes; a DB read ends after one block
            ' of at most the defined block size, stored at the start of _conv_buf.
            _ReadMessage(SlaveID, MessageCommand, TotalMessageSize, MasterDBIndex, MessageVersion, False)

            If _Status.Answer = 2 Then

                ' Copies _InBuffer.Length bytes, the block size plus one, so conv_buf must be at
                ' least that long.
                Array.Copy(_conv_buf, 0, conv_buf, 0, _InBuffer.Length)

                Return True
            Else
                Return False
            End If

        End SyncLock


    End Function


    ''' <summary>
    ''' Uses the file-length request type; the answer's single data block is handed back raw.
    ''' </summary>
    Public Function GetCommandSize(ByRef conv_buf() As Byte, ByVal SlaveID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As UShort, ByVal MessageVersion As Byte) As Boolean

        SyncLock Me

            SetLinkControl(SlaveID)

            _RequestType = Request_Type.ReqFileLength

            m_boolReadDB = False


            _ReadMessage(SlaveID, MessageCommand, TotalMessageSize, 0, MessageVersion, False)

            If _Status.Answer = 2 Then
                ' _InBuffer still holds the checksum byte after the data, so conv_buf needs room
                ' for the block size plus one.
                Array.Copy(_InBuffer, 0, conv_buf, 0, _InBuffer.Length)
                Return True
            Else
                Return False
            End If

        End SyncLock


    End Function

    Public Function ReadCommunicator(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal Secondery As Byte,
                                     ByVal MessageCommand As Byte, ByVal TotalMessageSize As UShort,
                                     ByVal MessageOffset As UShort, ByVal MessageVersion As Byte,
                                     ByVal MessageType As Byte, Optional ByRef Controller_Type As Byte = 0) As Boolean
        SyncLock Me
            _LinkControl = LinkControl.DCM
            ' _RequestType and the history flag are not set here, so the values left by the
            ' previous call apply.
            _ReadMessage(ControllerID, MessageCommand, TotalMessageSize, MessageOffset, MessageVersion)

            If _Status.Answer = 2 Then
                Array.Copy(_InBuffer, 0, conv_buf, 0, _InBuffer.Length)
                Return True
            Else
                Return False
            End If

        End SyncLock
    End Function

    Public Function TransmitCommunicator(ByVal ControllerID As Byte, ByVal Secondery As Byte,
                                         ByVal MessageCommand As Byte, ByVal MessageVersion As Byte,
                                         ByVal TotalMessageSize As UShort,
                                         ByVal MessageOffset As UShort,
                                         ByVal MessageType As Byte) As Boolean
        SyncLock Me

        End SyncLock
        Return True

    End Function
    '--------------------- RPC QUEUE PROPERTIES ---------------------
    Private m_intUnitTypeForRPCQueue As Byte
    Private m_intRNPForRPCQueue As Byte
    Private m_intBigEndianForRPCQueue As Byte
    Private _Response As New List(Of Byte)
    ''' <summary>
    ''' Byte positions in a raw request frame, matching what BuildMessageHeader writes as labelled
    ''' by PrintRequest: link control at 5, then header byte k at 6 + k (request type at 8, slave at
    ''' 10, version 11, command low byte 12, direction 13, block size 16).
    ''' </summary>
    Private Enum RPCQueueBufferParser
        LinkControl = 5
        RequestType = 8
        SlaveID = 10
        MessageVersion = 11
        MessageCommand = 12
        DataDirection = 13
        BlockSize = 16

    End Enum

    Private EXTRA_DATA_FOR_RPC_QUEUE_PING_COMMAND As Byte = &H2
    ''' <summary>
    ''' Command 0 is the protocol version request that Ping and PingCommunicator also send.
    ''' </summary>
    Private Function IsPingCommand(ByVal command As Byte) As Boolean
        Return command = 0
    End Function

    ''' <summary>
    ''' Sends a request frame built by the caller unchanged and returns the answer bytes;
    ''' CalculateBlockSize still derives the expected data length from TotalMessageSize with address
    ''' 0, not from the request's block-size byte.
    ''' </summary>
    Public Function ReadMessage(ByVal Request() As Byte, ByRef conv_buf() As Byte, ByVal TotalMessageSize As UShort) As Boolean
        SyncLock Me
            _OutBuffer.Clear()
            _OutBuffer.AddRange(Request)
            _Response.Clear()
            ' Slave, command and version come from positions 10, 12 and 11; link control, request
            ' type and the history flag stay as the previous call left them.
            _ReadMessage(Request(10), Request(12), TotalMessageSize, 0, Request(11), False, False)
            Dim response As Boolean = False
            If _Status.Answer = 2 Then

                ' Ping answers get the unit type and big-endian flag captured from the header by
                ' CheckReceivedHeader put in front of the data.
                If IsPingCommand(Request(12)) Then
                    _Response.Add(m_intUnitTypeForRPCQueue)
                    _Response.Add(m_intBigEndianForRPCQueue)
                End If
                _Response.AddRange(_InBuffer)

                ' New Byte(Count) gives Count + 1 bytes, so a trailing zero follows. Example: ping
                ' prefix 2 bytes plus a 2-byte data buffer makes Count 4 and conv_buf 5 bytes.
                conv_buf = New Byte(_Response.Count) {}
                Array.Copy(_Response.ToArray(), 0, conv_buf, 0, _Response.Count)
                response = True
            Else
                response = False
            End If
            Return response
        End SyncLock

    End Function

    ''' <summary>
    ''' Clears the abort flag; until then every read ends immediately.
    ''' </summary>
    Public Sub ResumeProtoclProcess()
        Log("RESUME PROCESS !!!!!", True, False, True)
        m_boolAbortProcess = False
    End Sub
    ''' <summary>
    ''' Not locked, so another thread can call it during a read; the read loop checks the flag on
    ''' each pass, while _TransmitMessage does not check it.
    ''' </summary>
    Public Sub AbortProtoclProcess()
        Log("ABORT PROCESS REQUEST DETECTED!!!!!", True, False, True)
        m_boolAbortProcess = True
    End Sub

    ''' <summary>
    ''' Asks slave 0 for its protocol version; a data byte of 7 turns off the configured EOT
    ''' sending, which changes CheckIfEOTSHouldBeIgnored for every later answer.
    ''' </summary>
    Private Sub PingCommunicator()


        m_boolReadDB = False

        Dim TableNum As Byte = 0
        Dim TableVersion As Byte = 1
        Dim TableType As Byte = 0
        Dim TableSize As Byte = 0


        _RequestType = Request_Type.ReqProtocolVersion

        SetLinkControl(0)


        ' Same positional mapping as Ping: command 0, size 1, address 0, version 0, giving one
        ' data byte in _InBuffer(0).
        _ReadMessage(0, TableNum, TableVersion, TableType, TableSize, False)

        If _Status.Answer = 2 Then
            If _InBuffer(0) = 7 Then
                m_objConfig.SendEOT = False
                Log("SET PROTOCOL TO AVOID SENDING EOT", True, False, True)
            Else
                Log("SET PROTOCOL TO SEND!!!!! EOT", True, False, True)
                m_objConfig.SendEOT = True
            End If
        End If


    End Sub
    ''' <summary>
    ''' Polls one state per pass until Idle: wait for quiet input, send the header after the request
    ''' delay, read and check the 6-byte answer, read and check each data block, and repeat per
    ''' block until the size is used up. Restart and the attempt limit handle timeouts and bad
    ''' checksums; CreateMessage False sends _OutBuffer as the caller left it.
    ''' </summary>
    Private Sub _ReadMessage(ByVal SlaveID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As ULong,
                            ByVal DataAddress As ULong, ByVal MessageVersion As Byte, Optional ByVal ReloadConfig As Boolean = False, Optional ByVal CreateMessage As Boolean = True) 'Read

        ' Appears in the exception log; "RPC SERVER" also makes ReadData log each receive.
        _TargetPlatform = "LOCAL"
        If (Not CreateMessage) Then
            _TargetPlatform = "RPC SERVER"
        End If
        If (ReloadConfig) Then
            LoadConfig()
        End If
        ' A new exchange always starts from Start, whatever state the last one ended in.
        _CommReceiveState = Comm_State.Start

        _SlaveID = SlaveID
        _MessageCommand = MessageCommand

        _MessageVersion = MessageVersion
        _MessageSize = TotalMessageSize
        _DataAddress = DataAddress
        _DataDirection = Data_Direction.RQUEST_DATA_FROM_CONTROLLER

        _Attempt = 0
        _BusyAttempt = 1

        ' Reloaded for every exchange, which also undoes the raise to 5 made by DataChecksum
        ' during an earlier exchange.
        _MaxAttempt = IIf(m_objConfig.RcvMaxAttempt = 0, 3, m_objConfig.RcvMaxAttempt)

        _Status.Answer = 0
        m_boolChecksumErrorAccur = False
        m_boolSendEOF = True
        ' One byte longer than the requested size; history offsets below are computed from this
        ' length.
        _conv_buf = New Byte(TotalMessageSize) {}
        Try

            While _CommReceiveState <> Comm_State.Idle
                _SavedStateForLog = _CommReceiveState

                ' Idle has no case of its own, so the Select falls to Case Else, which still sends
                ' an EOT before the loop ends.
                If AbortProcess() Then
                    _CommReceiveState = Comm_State.Idle
                End If

                Select Case _CommReceiveState

                    Case Comm_State.Start
                        ' Attempts are counted at SendRequest, so reaching the limit here ends the
                        ' exchange through CommError.
                        If _Attempt >= _MaxAttempt Then

                            _CommReceiveState = Comm_State.CommError
                        Else

                            ' InputBufferEmpty flushes pending bytes and returns False, so the
                            ' state moves on only on a later pass that finds no bytes.
                            If InputBufferEmpty() Then
                                _CommReceiveState = _NEXT_STATE()
                            End If
                        End If

                    Case Comm_State.SendRequest
                        ' The stopwatch must have been started again (Restart, IsError, MoveState
                        ' functions, end of an exchange) for a request to go; after Reset it reads
                        ' 0 until started.
                        If m_objStopwatch.ElapsedMilliseconds > m_objConfig.DelayRequestInMiliSeconds Then
                            m_objStopwatch.Stop()
                            m_objStopwatch.Reset()

                            ' A busy answer from the previous try counts as a busy attempt, so
                            ' busy retries do not use up _MaxAttempt.
                            If _Status.Answer <> 127 Then
                                _Attempt += 1

                            Else
                                Log("Busy Attempt (" & _BusyAttempt & ")", True, True, True)
                                _BusyAttempt += 1
                            End If


                            _Status.Answer = 0

                            ' Block size is recomputed for every request from the remaining size
                            ' and address.
                            CalculateBlockSize()
                            ' Raw requests from the queue overload are sent as they are, never
                            ' rebuilt.
                            If (CreateMessage) Then
                                BuildMessageHeader()
                            End If


                            ' The answer header is 6 bytes; the buffer gets 7 elements but Receive
                            ' is asked for 6.
                            _ExpectedBytesToRead = 6
                            _WaitTimeForMessage = SetMessageTimeOut(_OutBuffer.Count, _ExpectedBytesToRead)
                            _InBuffer = New Byte(_ExpectedBytesToRead) {}

                            System.Threading.Thread.Sleep(6)

                            If m_objConfig.LogRequestSent Then Log("===========> Send Request", True, False, True)
                            SendData()
                            _CommReceiveState = _NEXT_STATE()

                        Else

                        End If

                    ' Moves on once the transporter reports its output buffer empty, then starts
                    ' the answer timeout.
                    Case Comm_State.SendingRequest
                        If OutputBufferEmpty() Then
                            _CommReceiveState = _NEXT_STATE()
                            StrechTimer()
                        End If

                    Case Comm_State.WaitForAnswer
                        If DoneReceivMessage(_ExpectedBytesToRead) Then
                            ReadData()
                            _CommReceiveState = _NEXT_STATE()
                        ElseIf TimerExpire("HEADER") Then
                            _Status.Answer = 119
                            _CommReceiveState = Comm_State.Restart
                        Else
                            System.Threading.Thread.Sleep(1)
                        End If

                    Case Comm_State.CheckAnswer

                        ' CheckReceivedHeader chooses the next state; the lines after it run in
                        ' every case and prepare the data buffer, e.g. a 128-byte block expects
                        ' 129 bytes with the checksum.
                        CheckReceivedHeader()
                        Array.Clear(_InBuffer, 0, _InBuffer.Length)
                        _ExpectedBytesToRead = _BlockSize + 1
                        _WaitTimeForMessage = SetMessageTimeOut(0, _ExpectedBytesToRead)
                        _InBuffer = New Byte(_ExpectedBytesToRead - 1) {}

                        StrechTimer()

                    Case Comm_State.SendReceiveMessage

                        If DoneReceivMessage(_ExpectedBytesToRead) Then
                            ReadData()
                            _CommReceiveState = _NEXT_STATE()
                        ElseIf TimerExpire("DATA") Then
                            _Status.Answer = 119
                            _CommReceiveState = Comm_State.Restart
                        Else
                            ' DB reads skip progress events; other waits report bytes seen so far.
                            If Not m_boolReadDB Then
                                RaiseEvent BytesReceived(m_intReceiveByte)
                            End If

                            System.Threading.Thread.Sleep(1)

                        End If

                    Case Comm_State.CheckMessage

                        If m_objConfig.PrintResponse Then PrintBuffer(_InBuffer.Length)

                        ' The block's checksum is the byte at index _BlockSize; on failure
                        ' DataChecksum sets Restart and answer 125, and the block is not stored.
                        If DataChecksum(_InBuffer, _BlockSize, _InBuffer(_BlockSize), DATA_CHECK) Then

                            Try
                                ' DB blocks go to the start of _conv_buf, history blocks after the
                                ' bytes of the read before them; other reads place each block at its
                                ' running address.
                                If _RequestType = Request_Type.ReqDbFile Then
                                    Array.Copy(_InBuffer, 0, _conv_buf, 0, _BlockSize)
                                ElseIf _IsHistoryRequest = True Then
                                    Array.Copy(_InBuffer, 0, _conv_buf, _conv_buf.Length - 1 - CLng(_MessageSize), _BlockSize)
                                Else
                                    Array.Copy(_InBuffer, 0, _conv_buf, CLng(_DataAddress), _BlockSize)
                                End If

                            Catch ex As Exception

                            End Try
                            _CommReceiveState = _NEXT_STATE()
                        End If

                    ' Trace with size 300, offset 0, block limit 128: blocks of 128 at 0, 44 at
                    ' 128 and 128 at 172, leaving 0 bytes after the third.
                    Case Comm_State.EndMessage
                        _Attempt = 0
                        Try
                            _MessageSize -= _BlockSize
                        Catch ex As Exception

                        End Try

                        _DataAddress += _BlockSize
                        ' DB reads end after their first block whatever size remains.
                        If (_MessageSize) And (_RequestType <> Request_Type.ReqDbFile) Then
                            _CommReceiveState = _NEXT_STATE()
                        Else
                            _Status.Answer = 2
                            SendEOT()
                            _CommReceiveState = Comm_State.Idle
                        End If

                    Case Comm_State.Restart

                        ' Read retries send no EOT before starting over. The stopwatch restarts,
                        ' so SendRequest can go ahead after the configured delay.
                        ' A caller's raw request stays in _OutBuffer so the retry sends it again.
                        If CreateMessage Then SendEOT(True)
                        _CommReceiveState = Comm_State.Start
                        m_objStopwatch.Start()


                    ' Reached after a header from the wrong unit or a bad header checksum: drains
                    ' the rest of the answer or waits out the timeout, then retries.
                    Case Comm_State.CommErrorIgnore

                        If DoneReceivMessage(_ExpectedBytesToRead) Then
                            ReadData()
                            _CommReceiveState = Comm_State.Restart
                        ElseIf TimerExpire("DATA") Then
                            _CommReceiveState = Comm_State.Restart
                        End If

                        If m_boolChecksumErrorAccur Then
                            _Status.Answer = 128
                            m_strMessage = "CHECKSUM FAILURE"
                        End If

                        ' The error event fires only when this retry is the last allowed one or a
                        ' checksum failure set answer 128.
                        If _CommReceiveState = Comm_State.Restart And (_Attempt >= _MaxAttempt Or _Status.Answer = 128) Then
                            If m_strMessage = "CHECKSUM FAILURE" Then
                                m_strMessage = "TIMEOUT FAILURE"
                            End If
                            RaiseErrorEvent(_Status.Answer, m_strMessage)
                        End If

                    ' Waits on passes until input is flushed before the closing EOT; the error
                    ' event is raised on each of those passes while its condition holds.
                    Case Comm_State.CommError
                        If InputBufferEmpty() Then
                            SendEOT()
                            _CommReceiveState = Comm_State.Idle
                        End If

                        m_strMessage = ""
                        If m_boolChecksumErrorAccur Then
                            _Status.Answer = 128
                            m_strMessage = "CHECKSUM FAILURE"
                        End If


                        If _Attempt >= _MaxAttempt Or _Status.Answer = 128 Then
                            If m_strMessage = "CHECKSUM FAILURE" Then
                                m_strMessage = "TIMEOUT FAILURE"
                            End If
                            RaiseErrorEvent(_Status.Answer, m_strMessage)
                        End If

                    ' Covers Idle reached through an abort and any state without its own case.
                    Case Else

                        SendEOT()

                        _CommReceiveState = Comm_State.Idle

                End Select

                ' Ends the loop after the current pass when set.
                If _Stop Then
                    _CommReceiveState = Comm_State.Idle
                End If

            End While

            ' Restarts the stopwatch so the next request's delay counts from the end of this
            ' exchange.
            m_objStopwatch.Start()

        Catch ex As Exception
            m_objStopwatch.Start()
            Log(_TargetPlatform & vbCrLf & ex.ToString, True, True)
        End Try


    End Sub

    Private _TargetPlatform As String
    Private _conv_buf As Byte()
    ''' <summary>
    ''' Same state sequence as _ReadMessage, but the PC sends each data block and waits for a 6-byte
    ''' acknowledgement. It uses the transmit attempt limit, sends MAC on Restart, has no request
    ''' delay and no abort check.
    ''' </summary>
    Private Sub _TransmitMessage(ByVal conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Short, ByVal TotalMessageSize As UShort,
                                    ByVal MessageOffset As UShort, ByVal MessageVersion As Byte)

        _CommReceiveState = Comm_State.Start

        _SlaveID = ControllerID
        _MessageCommand = MessageCommand

        _MessageVersion = MessageVersion
        _MessageSize = TotalMessageSize
        _DataAddress = MessageOffset
        _DataDirection = Data_Direction.UPDATE_CONTROLLER_DATA

        _Attempt = 0
        _BusyAttempt = 1

        ' A configured 0 means 3 attempts, as for reads.
        _MaxAttempt = IIf(m_objConfig.TrsMaxAttempt = 0, 3, m_objConfig.TrsMaxAttempt)


        _Status.Answer = 0
        m_boolSendEOF = True
        m_boolChecksumErrorAccur = False
        Try

            While _CommReceiveState <> Comm_State.Idle
                _SavedStateForLog = _CommReceiveState

                Select Case _CommReceiveState

                    Case Comm_State.Start

                        If _Attempt >= _MaxAttempt Then
                            Log("Rich max attempt (" & _MaxAttempt & ")", True, True, True)
                            _CommReceiveState = Comm_State.CommError

                        Else

                            If InputBufferEmpty() Then
                                _CommReceiveState = _NEXT_STATE()
                            End If
                        End If


                    Case Comm_State.SendRequest

                        ' Busy answers do not use up attempts, as in reads.
                        If _Status.Answer <> 127 Then
                            _Attempt += 1


                        Else
                            Log("Busy Attempt (" & _BusyAttempt & ")", True, True, True)
                            _BusyAttempt += 1
                        End If

                        _Status.Answer = 0

                        CalculateBlockSize()
                        BuildMessageHeader()
                        _ExpectedBytesToRead = 6
                        _WaitTimeForMessage = SetMessageTimeOut(_OutBuffer.Count, _ExpectedBytesToRead)
                        ' Sized for the 6-byte header answer to this request.
                        _InBuffer = New Byte(_ExpectedBytesToRead) {}


                        System.Threading.Thread.Sleep(6)
                        SendData()

                        _CommReceiveState = _NEXT_STATE()

                    Case Comm_State.SendingRequest
                        If OutputBufferEmpty() Then
                            _CommReceiveState = _NEXT_STATE()
                            StrechTimer()
                        End If

                    Case Comm_State.WaitForAnswer
                        If DoneReceivMessage(_ExpectedBytesToRead) Then
                            ReadData()

                            _CommReceiveState = _NEXT_STATE()

                        ElseIf TimerExpire("HEADER") Then
                            Log("TimerExpire (timeout: " & _WaitTimeForMessage & ")", True, True, True)
                            _Status.Answer = 119
                            _CommReceiveState = Comm_State.Restart


                        End If

                    Case Comm_State.CheckAnswer

                        CheckReceivedHeader()

                        'Clear msg buffer for next state
                        Array.Clear(_InBuffer, 0, _InBuffer.Length)
                    ' Builds the data frame for the current block: the bytes followed by one
                    ' checksum byte.
                    Case Comm_State.SendReceiveMessage

                        _OutBuffer.Clear()
                        _UtilityBuffer = New Byte(_BlockSize) {}
                        ' For these two host process names every block comes from index 0 of
                        ' conv_buf; otherwise it comes from the running controller address.
                        If Process.GetCurrentProcess.ProcessName = "VelvonoNet" Or Process.GetCurrentProcess.ProcessName = "FarmNet" Then
                            Array.Copy(conv_buf, 0, _UtilityBuffer, 0, _BlockSize)
                        Else
                            Array.Copy(conv_buf, CLng(_DataAddress), _UtilityBuffer, 0, _BlockSize)
                        End If

                        ' The last element is still 0 when the sum runs, so the checksum equals
                        ' the data sum's low byte; e.g. data 200, 100 gives 300 And 255 = 44.
                        _UtilityBuffer(_BlockSize) = GetLowerByte(CreateChecksum(_UtilityBuffer, _UtilityBuffer.Length))
                        _OutBuffer.AddRange(_UtilityBuffer)

                        If m_objConfig.PrintTransmit Then PrintTransmit()

                        _ExpectedBytesToRead = 6
                        ' Allows 1000 ms more than the computed timeout for the acknowledgement of
                        ' a data block.
                        _WaitTimeForMessage = 1000 + SetMessageTimeOut(_OutBuffer.Count, _ExpectedBytesToRead)
                        _InBuffer = New Byte(_ExpectedBytesToRead) {}

                        System.Threading.Thread.Sleep(6)
                        SendData()

                        _CommReceiveState = _NEXT_STATE()
                        StrechTimer()

                    ' The acknowledgement is a 6-byte header; CheckReceivedHeader picks the next
                    ' state from its answer code.
                    Case Comm_State.CheckMessage
                        If DoneReceivMessage(_ExpectedBytesToRead) Then
                            ReadData()
                            CheckReceivedHeader()

                        ElseIf TimerExpire("DATA") Then
                            Log("TimerExpire (timeout: " & _WaitTimeForMessage & ")", True, True, True)
                            _Status.Answer = 119
                            _CommReceiveState = Comm_State.Restart

                        Else
                            RaiseEvent BytesReceived(m_intReceiveByte)
                            System.Threading.Thread.Sleep(1)
                        End If

                    ' Attempts reset after each acknowledged block; the exchange ends with answer
                    ' 2 once nothing remains to send.
                    Case Comm_State.EndMessage
                        _Attempt = 0
                        _MessageSize -= _BlockSize
                        _DataAddress += _BlockSize
                        If _MessageSize Then
                            ' Remaining bytes equal to the block just sent mark the last-block
                            ' flag.
                            If (_MessageSize - _BlockSize) = 0 Then
                                _IsLastBlockForTransmit = True
                            End If
                            _CommReceiveState = _NEXT_STATE()
                        Else
                            _Status.Answer = 2
                            SendEOT()
                            _CommReceiveState = Comm_State.Idle

                        End If

                    ' Write retries send MAC instead of the skipped EOT used on reads, then start
                    ' again from Start.
                    Case Comm_State.Restart

                        SendMAC()
                        _CommReceiveState = Comm_State.Start

                    Case Comm_State.CommErrorIgnore
                        ' Waits for the rest of the answer or its timeout, then retries; Start
                        ' flushes the input.
                        If DoneReceivMessage(_ExpectedBytesToRead) OrElse TimerExpire("DATA") Then
                            _CommReceiveState = Comm_State.Restart
                        Else
                            System.Threading.Thread.Sleep(1)
                        End If

                    ' Waits until input is flushed, then sends the closing EOT, as in reads.
                    Case Comm_State.CommError
                        If InputBufferEmpty() Then
                            SendEOT()
                            _CommReceiveState = Comm_State.Idle
                        End If

                        m_strMessage = ""
                        If m_boolChecksumErrorAccur Then
                            _Status.Answer = 128
                            m_strMessage = "CHECKSUM FAILURE"
                        End If

                        If _Attempt >= _MaxAttempt Or _Status.Answer = 128 Then
                            If m_strMessage = "CHECKSUM FAILURE" Then
                                m_strMessage = "TIMEOUT FAILURE"
                            End If
                            RaiseErrorEvent(_Status.Answer, m_strMessage)
                        End If

                    Case Else

                        SendEOT()

                        _CommReceiveState = Comm_State.Idle

                End Select

                If _Stop Then
                    _CommReceiveState = Comm_State.Idle
                End If

            End While

        Catch ex As Exception
            Log(ex.ToString, True, True)
        End Try


    End Sub
    ''' <summary>
    ''' Exceptions from the transporter are logged and the state machine carries on, relying on its
    ''' answer timeout.
    ''' </summary>
    Private Sub SendData()
        Try

            _Transporter.Send(_OutBuffer.ToArray)

        Catch ex As Exception
            Log(ex.ToString, True, True)
        End Try
    End Sub

    Private Sub ReadData()
        Try


            ' Reads the expected count into _InBuffer; its length was set by the state that
            ' prepared the wait.
            _Transporter.Receive(_InBuffer, _ExpectedBytesToRead)


            If _TargetPlatform = "RPC SERVER" Then
                Log("in ReadData: recieved " & _InBuffer.Length, True, False, True)
            End If

        Catch ex As Exception
            Log(ex.ToString, True, True)
        End Try
    End Sub
#Region "Answer Handling"
    ''' <summary>
    ''' Slave 0 means the DCM link, any other slave the RCU link.
    ''' </summary>
    Private Sub SetLinkControl(SlaveID As Byte)
        _LinkControl = LinkControl.RCU
        If SlaveID = 0 Then
            _LinkControl = LinkControl.DCM
        End If
    End Sub

    Private Function AbortProcess() As Boolean
        Return m_boolAbortProcess
    End Function
    ''' <summary>
    ''' Stores the pending count so BytesReceived can report it even when not enough bytes have
    ''' arrived.
    ''' </summary>
    Private Function DoneReceivMessage(MessageSize As Integer) As Boolean
        m_intReceiveByte = _Transporter.BytesToRead
        Log("in DoneReceivMessage: (m_intReceiveByte: " & m_intReceiveByte & " MessageSize: " & MessageSize & ")", True)
        If m_intReceiveByte < MessageSize Then
            Return False
        Else
            Log("in DoneReceivMessage: return true", True)
            Return True
        End If

    End Function
    ''' <summary>
    ''' True only when nothing is pending; otherwise flushes the input and returns False so the
    ''' caller checks again on its next pass.
    ''' </summary>
    Private Function InputBufferEmpty() As Boolean
        If _Transporter.BytesToRead <> 0 Then

            _Transporter.EmptyInputBuffer()
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' True only when the output buffer is empty; otherwise calls EmptyOutputBuffer and returns
    ''' False for a later check.
    ''' </summary>
    Private Function OutputBufferEmpty() As Boolean


        If Not _Transporter.OutputBufferIsEmpty() Then

            _Transporter.EmptyOutputBuffer()
            Return False
        Else
            Return True
        End If


    End Function

    'OFFSET
    Private Sub BuildMessageHeader()

        Dim MessageHeaderLength As Short = 0

        Dim CheckSum As Byte = 0

        ' Eleven header bytes: address bits 16-23, command high byte, request type, 0, slave,
        ' version, command low byte, data direction, address low byte, address bits 8-15 and block
        ' size.
        _UtilityBuffer = New Byte(10) {}
        Try

            _UtilityBuffer(0) = GetLowerByte(_DataAddress >> 16)
            _UtilityBuffer(1) = _MessageCommand >> 8
            _UtilityBuffer(2) = _RequestType
            _UtilityBuffer(3) = 0
            _UtilityBuffer(4) = _SlaveID
            _UtilityBuffer(5) = _MessageVersion
            _UtilityBuffer(6) = _MessageCommand And 255
            _UtilityBuffer(7) = _DataDirection
            _UtilityBuffer(8) = GetLowerByte(_DataAddress)
            _UtilityBuffer(9) = GetLowerByte(_DataAddress >> 8)
            _UtilityBuffer(10) = _BlockSize


        Catch ex As Exception
            Log(ex.ToString, True, True)
        End Try


        Try
            ' The checksum covers the eleven header bytes plus the link control byte, not the
            ' prefix; e.g. bytes summing to 300 with a link control value of 20 give 320 And 255 =
            ' 64.
            CheckSum = GetLowerByte(CreateChecksum(_UtilityBuffer, _UtilityBuffer.Length) + _LinkControl)
            _OutBuffer.Clear()

            ' Frame order is _FF, _ATTE, link control, the header bytes, then the checksum.
            _OutBuffer.AddRange(_FF)
            _OutBuffer.AddRange(_ATTE)
            _OutBuffer.Add(_LinkControl)
            _OutBuffer.AddRange(_UtilityBuffer)
            _OutBuffer.Add(CheckSum)

            If m_objConfig.PringRequest Then PrintRequest(_OutBuffer.Count)
        Catch ex As Exception
            Log(ex.ToString, True, True)
        End Try


    End Sub


    ''' <summary>
    ''' _OutBuffer is cleared in every case; touch mode and SkipEOT never send, and a False
    ''' m_boolSendEOF skips one EOT and re-arms it.
    ''' </summary>
    Private Sub SendEOT(Optional SkipEOT As Boolean = False)
        _OutBuffer.Clear()
        If m_boolIsTouch Then

        ElseIf SkipEOT Then


        Else

            If Not m_boolSendEOF Then
                m_boolSendEOF = True
            Else
                _OutBuffer.AddRange(_EOT)
                SendData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the _MAC frame; _TransmitMessage's Restart uses it before retrying.
    ''' </summary>
    Private Sub SendMAC()
        _OutBuffer.Clear()
        _OutBuffer.AddRange(_MAC)
        SendData()
    End Sub

    'OFFSET
    Private Sub CheckReceivedHeader()
        ' Header layout per PrintBuffer: unit, type with endian bit, table version, table type,
        ' answer, checksum over the first five bytes; a bad checksum leaves the state choice to
        ' DataChecksum.
        Try

            If DataChecksum(_InBuffer, 5, _InBuffer(5), HEADER_CHECK) Then
                _Status.Answer = _InBuffer(4) And 127 ' we ignore the highest bit, we are alway big Endian below)

                ' Bit 128 is the big-endian flag, the low 7 bits the unit type.
                _Status.Endian = _InBuffer(1) And 128
                _Status.UnitType = _InBuffer(1) And 127

                _Status.UnitSubType = _InBuffer(2)
                ' Kept for the queue overload of ReadMessage, which puts them in front of ping
                ' answers.
                m_intUnitTypeForRPCQueue = _Status.UnitType
                m_intBigEndianForRPCQueue = IIf(_Status.Endian = 128, 1, 0)

                ' A different unit number is accepted only when the type byte is 127; otherwise
                ' the answer is drained and retried.
                If _InBuffer(0) <> _SlaveID And _InBuffer(1) <> 127 Then
                    _CommReceiveState = Comm_State.CommErrorIgnore
                    Log("NACK ID", True, True)
                    PrintBuffer(0)
                Else

                    ' Order matters: error codes first, then codes that proceed, restart or start
                    ' over; the first match sets the state.
                    CheckIfEOTSHouldBeIgnored(_Status.Answer)

                    If IsError(_Status.Answer) = True Then Exit Sub
                    If MoveToNextState(_Status.Answer) = True Then Exit Sub

                    If MoveStateToRestart(_Status.Answer) = True Then Exit Sub

                    If MoveStateToStart(_Status.Answer) = True Then Exit Sub

                    ' Any code none of the lists knows becomes &H70, listed as NackUnknown, so
                    ' IsError sends the exchange to CommError.
                    _Status.Answer = &H70
                    If IsError(_Status.Answer) = True Then Exit Sub

                End If

            End If

        Catch ex As Exception
            ' Any exception while decoding the header ends the exchange through CommError.
            _CommReceiveState = Comm_State.CommError
            Log("Exception:" & ex.ToString, True, True)
        End Try

    End Sub

    Private Sub CheckIfEOTSHouldBeIgnored(ReceivedAnswer As Byte)
        ' Each header re-arms EOT sending before deciding whether to suppress the next one.
        m_boolSendEOF = True
        If m_objConfig.SendEOT Then Exit Sub

        ' Suppression applies only to answers whose type byte is &H7F and whose code is in
        ' _CommunicatorIgnorEOT.
        If _InBuffer(1) = &H7F Then
            If _CommunicatorIgnorEOT.Contains(ReceivedAnswer) Then


                Log("[DO NOT SEND EOT] , [Code return from controller:" & ReceivedAnswer & "] , [Code description: " & _CommunicatorIgnorEOTStr(_CommunicatorIgnorEOT.IndexOf(ReceivedAnswer)) & "]", True, True)


                m_boolSendEOF = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns True only after raising an error and moving to CommError; codes not in _ErrorsList
    ''' return False with the state unchanged.
    ''' </summary>
    Private Function IsError(ReceivedAnswer As Byte) As Boolean

        Try

            ' Reset on every call, so it reflects only the header just checked.
            m_boolIgnoreChecksum = False

            If Not _ErrorsList.Contains(ReceivedAnswer) Then
                Return False
            End If

            ' &H80 does not stop the exchange: it sets the ignore flag, steps to the next state
            ' and returns False.
            If ReceivedAnswer = &H80 Then

                m_boolIgnoreChecksum = True

                _CommReceiveState = _NEXT_STATE()

                Log("[Code return from controller:" & ReceivedAnswer & " - Checksum Header is IGNORE] , [Code description: " & m_objError.ErrorDescription & "]", True, True)

                Return False
            End If

            ' Raised before logging so m_objError.ErrorDescription holds this code's text when the
            ' log reads it.
            RaiseErrorEvent(ReceivedAnswer, _ErrorsListStr(_ErrorsList.IndexOf(ReceivedAnswer)))

            _CommReceiveState = Comm_State.CommError

            If m_objConfig.LogEran Then
                Log(m_objError.ErrorDescription, True, True)
            Else
                Log("[Move State To CommError! ] , [Code return from controller:" & ReceivedAnswer & "] , [Code description: " & m_objError.ErrorDescription & "]", True, True)
            End If

            ' Restarts the stopwatch so the next read request waits the configured delay.
            m_objStopwatch.Start()

            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Answer codes in _NextStateAnswers step to the next state; any exception is treated as no
    ''' match.
    ''' </summary>
    Private Function MoveToNextState(ByVal ReciveivedAnswer As Byte) As Boolean
        Try

            If Not _NextStateAnswers.Contains(ReciveivedAnswer) Then
                Return False
            End If

            _CommReceiveState = _NEXT_STATE()
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' NackBlock and NackHeader answers raise an error and retry through Restart, which skips EOT
    ''' on reads and sends MAC on writes.
    ''' </summary>
    Private Function MoveStateToRestart(ByVal ReceivedAnswer As Byte) As Boolean
        Try

            Dim RestartAnswer As List(Of Byte) = New List(Of Byte)(New Byte() {&H7D, &H7E})
            Dim RestartAnswerStr As String() = {"CommNack.NackBlock", "CommNack.NackHeader"}

            If Not RestartAnswer.Contains(ReceivedAnswer) Then
                Return False
            End If

            RaiseErrorEvent(ReceivedAnswer, RestartAnswerStr(RestartAnswer.IndexOf(ReceivedAnswer)))
            _CommReceiveState = Comm_State.Restart

            If m_objConfig.LogEran Then
                Log(m_objError.ErrorDescription, True, True)
            Else
                Log("[Move State To Restart! ] , [Code return from controller:" & ReceivedAnswer & "] , [Code description: " & m_objError.ErrorDescription & "]", True, True)
            End If

            m_objStopwatch.Start()

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Busy and NackTimeout answers go straight back to Start without an EOT or MAC; a busy answer
    ''' then counts as a busy attempt at SendRequest.
    ''' </summary>
    Private Function MoveStateToStart(ByVal ReceivedAnswer As Byte) As Boolean
        Try

            Dim MoveStateToStartAnswer As List(Of Byte) = New List(Of Byte)(New Byte() {&H7F, &H77})
            Dim MoveStateToStartAnswerStr As String() = {"CommNack.NackBusy", "CommNack.NackTimeout"}

            If Not MoveStateToStartAnswer.Contains(ReceivedAnswer) Then
                Return False
            End If

            RaiseErrorEvent(ReceivedAnswer, MoveStateToStartAnswerStr(MoveStateToStartAnswer.IndexOf(ReceivedAnswer)))
            _CommReceiveState = Comm_State.Start

            If Not m_objConfig.LogEran Then
                Log("Move State To Start! ] , [Code return from controller:" & ReceivedAnswer & "] , [Code description: " & m_objError.ErrorDescription & "]", True, True)
            End If

            m_objStopwatch.Start()

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' ProtocolState is the state at the moment of raising, so it can already be a state chosen
    ''' during this header check.
    ''' </summary>
    Private Sub RaiseErrorEvent(ErrorCode As Integer, ErrorDescription As String)
        m_objError.Attempt = _Attempt
        m_objError.ProtocolState = _CommReceiveState.ToString
        m_objError.ErrorCode = ErrorCode
        m_objError.ErrorDescription = ErrorDescription
        RaiseEvent RNPError(m_objError)
    End Sub

#End Region

    ''' <summary>
    ''' Steps to the Comm_State value one higher, so the order of that enum's members defines the
    ''' sequence of both state machines.
    ''' </summary>
    Private Function _NEXT_STATE() As Comm_State
        Return _CommReceiveState + 1
    End Function

    Private Sub StrechTimer()
        _StartTime = CurrentTimeInMiliSecond()
    End Sub
    ''' <summary>
    ''' Raises a -999 error event on expiry except in CommErrorIgnore, where the timeout is part of
    ''' draining a failed answer.
    ''' </summary>
    Private Function TimerExpire(Optional ByVal WaitFor As String = "DATA") As Boolean

        If CurrentTimeInMiliSecond() - _StartTime >= _WaitTimeForMessage Then
            _WaitingForMsg = WaitFor
            If _CommReceiveState <> Comm_State.CommErrorIgnore Then
                RaiseErrorEvent(-999, "Timeout Waiting for " & WaitFor)
                Log("Timeout Waiting for " & WaitFor, True, True)
            End If

            Return True
        End If


        Return False


    End Function
    Private Function CurrentTimeInMiliSecond() As Long

        ' Milliseconds from the monotonic high-resolution timer, read once.
        CurrentTimeInMiliSecond = Stopwatch.GetTimestamp() * 1000 \ Stopwatch.Frequency

    End Function
    ''' <summary>
    ''' At or past the size, or for DB reads, the block is the remaining size; otherwise size minus
    ''' address; both capped at the defined size. With size 300, address 128 and limit 128: 300 -
    ''' 128 = 172, capped to 128.
    ''' </summary>
    Private Sub CalculateBlockSize()
        If _MessageSize <= _DataAddress Or _RequestType = Request_Type.ReqDbFile Then 'Read\Write to Controller
            _BlockSize = _MessageSize

            If _BlockSize > _DefinedBlockSize Then _BlockSize = _DefinedBlockSize

        Else 'Read\Write from PC
            _BlockSize = _MessageSize - _DataAddress

            If _BlockSize > _DefinedBlockSize Then _BlockSize = _DefinedBlockSize
        End If


    End Sub

    ''' <summary>
    ''' Keeps the low 8 bits, e.g. 320 gives 64; also stores the result in m_intCalcChecksumLowByte,
    ''' which DataChecksum logs.
    ''' </summary>
    Private Function GetLowerByte(ByVal value_to_cut As Integer) As Byte

        m_intCalcChecksumLowByte = 0

        m_intCalcChecksumLowByte = (value_to_cut) And &HFF

        Return m_intCalcChecksumLowByte

    End Function

    ''' <summary>
    ''' Sums the first DataSize bytes into an Integer and also leaves the sum in m_intCalcChecksum
    ''' for DataChecksum.
    ''' </summary>
    Private Function CreateChecksum(ByVal InputBuffer() As Byte, ByVal DataSize As Integer) As UInt16
        m_intCalcChecksum = 0

        For i = 0 To DataSize - 1
            m_intCalcChecksum = m_intCalcChecksum + InputBuffer(i)
        Next


        Return m_intCalcChecksum

    End Function

    ''' <summary>
    ''' Compares the low byte of the sum with the reference byte; e.g. bytes 200 and 100 sum to 300,
    ''' whose low byte 44 must match. On failure it picks the recovery state itself.
    ''' </summary>
    Private Function DataChecksum(ByVal InputBuffer() As Byte, ByVal DataSize As Integer, ByVal RefCheckSum As Byte, Optional ByVal HeaderOrDataCheck As String = HEADER_CHECK) As Boolean

        CreateChecksum(InputBuffer, DataSize)

        'The byte low part of High translate to add the higher bits - CALC VALUE 1
        If GetLowerByte(m_intCalcChecksum) = RefCheckSum Then
            Return True
        Else

            RaiseErrorEvent(128, HeaderOrDataCheck & " DataChecksum Failed")

            ' 126 marks a bad header checksum; a bad data checksum becomes 125 and retries through
            ' Restart at once.
            _Status.Answer = 126
            If HeaderOrDataCheck = DATA_CHECK Then
                _Status.Answer = 125
                _CommReceiveState = Comm_State.Restart
            Else
                DataSize = 0

                ' A bad header means a data block may still follow, so the wait is sized for a
                ' block plus its checksum before CommErrorIgnore drains it.
                _ExpectedBytesToRead = _BlockSize + 1
                _WaitTimeForMessage = SetMessageTimeOut(0, _ExpectedBytesToRead)

                _CommReceiveState = Comm_State.CommErrorIgnore
            End If

            If m_objConfig.LogEran Then
                Log("CHECKSUM", True, True)
            Else
                Log(" {" & HeaderOrDataCheck & "} DataChecksum Failed {Calc checksum=" & m_intCalcChecksum & ", Calc Check lower byte:" & m_intCalcChecksumLowByte & ", REF Checksum=" & RefCheckSum & "}", True, True)
            End If

            ' The attempt limit rises to 5 until the next exchange reloads it.
            _MaxAttempt = 5
            m_boolChecksumErrorAccur = True
            System.Threading.Thread.Sleep(250)


            ' The 250 ms pause lets the rest of a bad answer arrive before the flush, so the retry
            ' starts on empty input.
            _Transporter.EmptyInputBuffer()
            Return False

        End If

    End Function
#Region "Sleep"

    ''' <summary>
    ''' Returns the value before incrementing it.
    ''' </summary>
    Private Function increase(ByRef number As Integer) As Integer
        increase = number
        number = number + 1
    End Function

    ''' <summary>
    ''' Two line times for request plus answer (at the link baud rate and at 9600) plus 1030 ms, the
    ''' transporter delay and the table delay. Example at 9600 baud, 18 + 6 bytes: 25 + 530 + 25 +
    ''' 500 = 1080, plus 3500 and 0 gives 4580 ms.
    ''' </summary>
    Private Function SetMessageTimeOut(ByVal SizeOfOutMessage As Integer, ByVal SizeOfInMessage As Integer) As Integer

        m_intTimeout = DataTerminalTimeout(_LocalBaudRate, SizeOfOutMessage + SizeOfInMessage)

        m_intTimeout += 500
        m_intTimeout += 30

        m_intTimeout += DataTerminalTimeout(9600, SizeOfOutMessage + SizeOfInMessage)
        m_intTimeout += 500

        Return (m_intTimeout + _TransporterDelayTime + m_intTableDelay)

    End Function

    ''' <summary>
    ''' Counts 10 bits per byte; e.g. 24 bytes at 9600 baud take 240 / 9600 * 1000 = 25 ms.
    ''' </summary>
    Private Function DataTerminalTimeout(ByVal BaudRate As Integer, ByVal DataSize As Integer) As Integer

        Return (DataSize * 10) / BaudRate * 1000

    End Function
#End Region

    ''' <summary>
    ''' Counts consecutive calls for the same command and restarts at 1 when the command changes;
    ''' the static is seeded with the first command seen, so that first call already returns 2.
    ''' </summary>
    Private Function GetBlockNumber() As Integer

        Static LastMessageCommand As Integer = _MessageCommand

        If LastMessageCommand = _MessageCommand Then
            m_intBlocksCounter += 1
        Else
            m_intBlocksCounter = 1
            LastMessageCommand = _MessageCommand
        End If

        Return m_intBlocksCounter

    End Function
    ''' <summary>
    ''' Writes to the debug output and, for errors or LogAll, appends to RNP_Logger.log; other
    ''' messages repeated within the same state are dropped.
    ''' </summary>
    Private Sub Log(Optional ByVal msg As String = "", Optional ByVal AddDetails As Boolean = True, Optional ByVal IsError As Boolean = False, Optional ByVal LogAll As Boolean = False)

        Try


            Dim Message As String = "[" & Now & ":" & Now.Millisecond.ToString & "],[STATE:" & _SavedStateForLog.ToString & "] , [COMMAND:" & _MessageCommand & "] , [UNIT:" & _SlaveID & "] , [Attempt:" & _Attempt & "]"
            Dim ErrorStr As String = "[ERROR: " & msg & "] , "

            Dim SlaveID As Short = _SlaveID
            ' The short form labels lines by house, uses house 0 for answers with type byte 127,
            ' and reduces any timeout message to TIMEOUT.
            If m_objConfig.LogEran Then
                Try


                    ' Reading _InBuffer fails before any exchange has allocated it; the message is
                    ' then dropped.
                    If _InBuffer(1) = 127 Then
                        SlaveID = 0
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try

                Message = "[HOUSE:" & SlaveID & "]"


                If msg.ToLower.Contains("timeout") Then
                    msg = "TIMEOUT"
                End If
            End If


            ' Without LogAll, a non-error message is dropped when the state equals the one last
            ' logged.
            If Not LogAll Then
                If _LastSavedStateForLog = _SavedStateForLog And Not IsError Then
                    Exit Sub
                End If
            End If

            _LastSavedStateForLog = _SavedStateForLog
            If Not AddDetails Then
                Message = ""
            End If

            msg = " , [" & msg & "]"
            If IsError Then
                msg = "[ERROR]->" & Message & msg


            Else
                msg = "[ INFO]->" & Message & msg

            End If


            If _LogToDebug Then
                Debug.WriteLine(msg)
            End If

            ' Only errors and LogAll messages reach the file, and only while writing to disk is
            ' enabled.
            If _WriteToLog And (IsError Or LogAll) Then My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger.log", msg & vbCrLf, True)

        Catch ex As Exception
            ' Logging failures are rethrown to the caller, where the state machines' outer Try
            ' catches them.
            Throw New Exception(ex.ToString)
        End Try



    End Sub


    ''' <summary>
    ''' DataSize 0 prints the six header bytes under their labels; a positive size dumps that many
    ''' bytes of _InBuffer. It writes to the file even when disk logging is off.
    ''' </summary>
    Private Sub PrintBuffer(ByVal DataSize As Integer)
        Dim _HeaderOrDataArray As String = ""
        Dim HeaderOrDataArray As String = ""


        Dim HeaderStr As String() = {"Unit Number", "Controller Type", "Table Version", "Table Type", "Answer", "Header Checksum"}

        Dim Message As String = "[STATE:" & _SavedStateForLog.ToString & "] , [COMMAND:" & _MessageCommand & "] , [UNIT:" & _SlaveID & "] , [Attempt:" & _Attempt & "] , [" & Now & ":" & Now.Millisecond.ToString & "]"

        ' The short log form skips buffer dumps.
        If m_objConfig.LogEran Then Exit Sub

        If DataSize > 0 Then

            HeaderOrDataArray = vbCrLf
            For i = 0 To DataSize - 1

                _HeaderOrDataArray = _HeaderOrDataArray & String.Format("{0,-15}", _InBuffer(i))

                If i Mod 8 = 0 Then
                    HeaderOrDataArray = HeaderOrDataArray & String.Format("{0}{2,-15}{1}", vbTab, vbCrLf, _HeaderOrDataArray)
                    _HeaderOrDataArray = ""
                End If

            Next
        Else
            HeaderOrDataArray = String.Format("{6}{7}{0,-15}{1,-15}{2,-15}{3,-15}{4,-15}{5,-15}{6}", HeaderStr(0), HeaderStr(1), HeaderStr(2), HeaderStr(3), HeaderStr(4), HeaderStr(5), vbCrLf, vbTab)
            HeaderOrDataArray = HeaderOrDataArray & String.Format("{7}{0,-15}{1,-15}{2,-15}{3,-15}{4,-15}{5,-15}{6}", _InBuffer(0), _InBuffer(1), _InBuffer(2), _InBuffer(3), _InBuffer(4), _InBuffer(5), vbCrLf, vbTab)

        End If

        HeaderOrDataArray = "[ INFO]->" & Message & HeaderOrDataArray

        My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger.log", HeaderOrDataArray & vbCrLf, True)

    End Sub

    ''' <summary>
    ''' Dumps the whole data frame being sent, checksum byte included, straight to the log file.
    ''' </summary>
    Private Sub PrintTransmit()

        Dim HeaderOrDataArray As String = vbCrLf & "DATA SENT START ==>" & vbCrLf


        Dim _HeaderOrDataArray As String = ""


        Dim Message As String = "[STATE:" & _SavedStateForLog.ToString & "] , [COMMAND:" & _MessageCommand & "] , [UNIT:" & _SlaveID & "] , [Attempt:" & _Attempt & "] , [" & Now & ":" & Now.Millisecond.ToString & "]"

        HeaderOrDataArray &= Message & vbCrLf

        If _OutBuffer.Count > 0 Then

            For i = 0 To _OutBuffer.Count - 1

                _HeaderOrDataArray = _HeaderOrDataArray & String.Format("{0,-15}", _OutBuffer(i))

                If i Mod 8 = 0 Then
                    HeaderOrDataArray = HeaderOrDataArray & String.Format("{0}{2,-15}{1}", vbTab, vbCrLf, _HeaderOrDataArray)
                    _HeaderOrDataArray = ""
                End If

            Next
        End If

        HeaderOrDataArray &= vbCrLf & "DATA SENT END ==>" & vbCrLf


        My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger.log", HeaderOrDataArray & vbCrLf, True)

    End Sub

    ''' <summary>
    ''' Lines up each byte of _OutBuffer under its field label in 19-character columns.
    ''' </summary>
    Private Sub PrintRequest(ByVal DataSize As Integer)
        Dim Message As String = vbCrLf & "[REQUEST START]->" & vbCrLf
        Dim Header() As String = {"FF", "A", "T", "T", "E", "Link Control", "Data Address >> 16", "MessageCommand >> 8", "Request Type", "Slave I",
                                  "Unit #", "Command Version", "Command Number", "Data Direction", "Data Address", "Data Address >> 8", "Block Size", "Header Checksum"}


        Message &= "[" & Now & ":" & Now.Millisecond.ToString & "][STATE:" & _SavedStateForLog.ToString & "] , [COMMAND:" & _MessageCommand & "] , [UNIT:" & _SlaveID & "] , [Attempt:" & _Attempt & "]" & vbCrLf

        For i = 0 To Header.Length - 1
            Message &= String.Format("{0,-19}| ", Header(i))
        Next

        Message &= vbCrLf
        For i = 0 To _OutBuffer.Count - 1
            Message &= String.Format("{0,-19}| ", _OutBuffer(i))
        Next

        Message &= vbCrLf & "[REQUEST END]" & vbCrLf

        My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger.log", Message, True)
    End Sub

    ''' <summary>
    ''' Archives the previous log first, so each session starts a fresh file beginning with the
    ''' banner.
    ''' </summary>
    Private Sub StartRNPLogger()

        SaveOldLogs()

        My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger.log", BuildHeader() & vbCrLf, True)

    End Sub

    ''' <summary>
    ''' Builds the session banner row by row from parallel lists of column widths, labels and
    ''' values, framed by star lines.
    ''' </summary>
    Private Function BuildHeader() As String
        Dim FinalHeader As String

        Dim HeaderLine As String = New String("*", 86)
        HeaderLine = String.Format("{0}{1}{0}{1}", HeaderLine, vbCrLf)

        Dim WorkingMode As String
        Dim AssemblyVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' Major, then Minor and Revision as two digits each; a non-zero Build adds a Build suffix.
        Dim Version As String = String.Format("{0:0}", AssemblyVersion.Major) & "." & String.Format("{0:00}", AssemblyVersion.Minor) & "." & String.Format("{0:00}", AssemblyVersion.Revision)

        WorkingMode = "NET"
        If m_boolIsTouch Then WorkingMode = "TOUCH"

        If AssemblyVersion.Build > 0 Then Version = Version & " Build " & String.Format("{0:00}", AssemblyVersion.Build.ToString)

        Dim RowLine As String = New String("*", 12)
        Dim HeaderUnderLine As String = New String("-", 45)

        ' All five lists are read at the same index per row and must keep the same count.
        Dim FielLocation As List(Of Integer) = New List(Of Integer)(New Integer() {(20), (20), (32), (74), (29), (29), (29), (29), (29), (29), (29)})
        Dim FieldAlign As List(Of Integer) = New List(Of Integer)(New Integer() {(54), (54), (42), (0), (21), (21), (21), (21), (21), (21), (21)})
        Dim FieldAlign2 As List(Of Integer) = New List(Of Integer)(New Integer() {(0), (0), (0), (0), (24), (24), (24), (24), (24), (24), (24)})

        Dim FieldName As List(Of String) = New List(Of String)(New String() {"START NEW RNP SESSION AT: " & Now.ToString, HeaderUnderLine, "Communication Details", "",
                                                                                "CONNECTION TYPE:", "SELECTED PORT:", "PORT BAUD RATE:", "DEVICE TIME OUT:", "DEFINED BLOCK SIZE:", "DLL VERSION:", "WORKING MODE:"})

        Dim FieldValue As List(Of String) = New List(Of String)(New String() {"", "", "", "", m_strConnectionType.ToString, m_strWorkingPort, m_intWorkingBaudRate.ToString, _TransporterDelayTime.ToString, _DefinedBlockSize.ToString, Version, WorkingMode})

        FinalHeader = HeaderLine
        For i = 0 To FielLocation.Count - 1 'Header
            FinalHeader = FinalHeader & String.Format("{0,-" & FielLocation(i) & "}{1,-" & FieldAlign(i) & "}{2,-" & FieldAlign2(i) & "}{0}{3}", RowLine, FieldName(i), FieldValue(i), vbCrLf)
        Next

        FinalHeader = FinalHeader & HeaderLine

        Return FinalHeader
    End Function


    ''' <summary>
    ''' Moves an existing log into the Archive folder under a timestamped name, overwriting a
    ''' same-named file; failures go to RNP_Logger1.log.
    ''' </summary>
    Private Sub SaveOldLogs()

        Try

            If My.Computer.FileSystem.FileExists(_LoggerPath & "\RNP_Logger.log") Then
                Dim tempCopyOfOldLogFile As String = Now

                tempCopyOfOldLogFile = tempCopyOfOldLogFile.Replace("/", "_").Replace(" ", "_").Replace(":", "_")
                My.Computer.FileSystem.MoveFile(_LoggerPath & "\RNP_Logger.log", _LoggerPath & "\Archive\RNP_Logger_" & tempCopyOfOldLogFile & ".log", True)

            End If

        Catch ex As Exception
            My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger1.log", "SaveOldLogs" & vbCrLf & ex.ToString, True)
        End Try

    End Sub

    Private Function LoggerFileToBig() As Boolean

        Try

            If Not My.Computer.FileSystem.FileExists(_LoggerPath & "\RNP_Logger.log") Then Return False

            Dim RNPLogFile As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(_LoggerPath & "\RNP_Logger.log")

            ' A log of 500000 bytes or more is due for archiving.
            If RNPLogFile.Length >= 500000 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger1.log", "LoggerFileToBig" & vbCrLf & ex.ToString, True)
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Moves without overwrite; if that fails the current log is deleted instead, and True is
    ''' returned either way.
    ''' </summary>
    Private Function MoveLoggerFileToArchive() As Boolean

        Try

            Dim tempCopyOfOldLogFile As String = Now.ToString.Replace(":", "_").Replace("\", "_").Replace(" ", "_").Replace(",", "_").Replace(";", "_").Replace("/", "_").Replace("-", "_")


            My.Computer.FileSystem.MoveFile(My.Computer.FileSystem.GetFileInfo(_LoggerPath & "\RNP_Logger.log").FullName, _LoggerPath & "\Archive\RNP_Logger_" & tempCopyOfOldLogFile & ".Log")

            Return True

        Catch ex As Exception

            My.Computer.FileSystem.WriteAllText(_LoggerPath & "\RNP_Logger1.log", "MoveLoggerFileToArchive" & vbCrLf & ex.ToString, True)
            My.Computer.FileSystem.DeleteFile(_LoggerPath & "\RNP_Logger.log")

            Return True

        End Try

    End Function
    Private Sub LoadConfig()

        Log("Check Config", True, False, True)
        ' Every "Logs" in the logger path becomes "Setting"; a path without it is used unchanged.
        m_objConfig.LoadExistConfig(_LoggerPath.Replace("Logs", "Setting"))

    End Sub

    ''' <summary>
    ''' These three are read only by BuildHeader for the banner.
    ''' </summary>
    Private m_strConnectionType As String

    Private m_strWorkingPort As String

    Private m_intWorkingBaudRate As String

End Class
