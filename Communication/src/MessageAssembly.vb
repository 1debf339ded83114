' Passes read and transmit requests from callers to a protocol object held as Object. Byte-buffer
' messages are called late-bound, and XElement messages go through a VelvonoNetAPI cast. Byte
' buffers keep their payload from index 1, and index 0 is left untouched. Each read or transmit
' takes the instance lock, skips the protocol call while an abort or disconnect is pending, logs
' failures and stores the last protocol error for GetProtocolError. Byte-count events from the
' protocol object go through ProgressBarUpdater, which uses the per-block byte table built by
' CalculateBlockSizeAndByteToRead or ReadHistoryMessage. Dispose detaches the handlers the
' constructor attached.
Imports GalneNix
Imports DalnoMex
Imports System.Threading
Imports RN_MultiCommPortAdapter

''' <summary>
''' Wraps a protocol object that is either VelvonoNetAPI or clsRNP, and serializes reads and
''' transmits on one lock per instance. Abort, disconnect, freeze and byte-count events arrive
''' without that lock, so they can change flags while a call is running.
''' </summary>
Public Class MessageAssembly
    Implements IDisposable

    'Class-level Declarations
    Private Const PROGRESS_BAR_1 = 0
    Private Const PROGRESS_BAR_2 = 1
    Private Const WAIT_TIME_FOR_ABORT = 5000

    ''' <summary>
    ''' Raised by the disconnect-request handler outside the instance lock, after the disconnect
    ''' flag has been set.
    ''' </summary>
    Public Event ReadWritePrecessStoped()


    Private m_intTotalTablesBytes As Int32 'The table total byte


    ''' <summary>
    ''' Upper limit of bytes per block; the constructor stores 255 when given 256, and
    ''' CalculateBlockSizeAndByteToRead divides this by the record length.
    ''' </summary>
    Private m_intProtocolBlockSize As Int32
    ''' <summary>
    ''' Whole records per block times record length, e.g. 25 records of 10 bytes in a 255-byte block
    ''' give 250; this is also the stride between block offsets.
    ''' </summary>
    Private m_intCalculatedBlockSize As Int32
    ''' <summary>
    ''' Block count for m_intMessageSize, rounded up, e.g. 600 bytes at 250 per block give 3.
    ''' </summary>
    Private m_intNofMessageBlocks As Int32
    Private m_intNofRecordsInBlock As Int32
    ''' <summary>
    ''' Set by each read and transmit from its size argument and by GetBlocksData;
    ''' CalculateBlockSizeAndByteToRead splits this many bytes into blocks.
    ''' </summary>
    Private m_intMessageSize As Int32
    Private m_intRecordLength As Int32

    ''' <summary>
    ''' Expected bytes per block, indexed by block; ReceiveDataFromProtocol passes the entry at
    ''' _CurrentBlock to ProgressBarUpdater as the reference value, and ReadHistoryMessage replaces
    ''' it with a one-element table.
    ''' </summary>
    Private m_intArrayBytesToRead() As Int32
    Private _EventsFireIntervals As Int32
    Private _ProtocolObj As Object
    ''' <summary>
    ''' Keeps the object the constructor attached handlers to, so Dispose detaches from that object
    ''' even after the ProtocolObj property has replaced _ProtocolObj.
    ''' </summary>
    Private _HandlerProtocolObj As Object
    Private _Offset As Int32
    Private _EventManager As clsEventsManager
    ''' <summary>
    ''' Set by the event manager's abort event without the lock; the ReadMessage, ReadHistoryMessage
    ''' and TransmitMessage calls clear it on entry, so an abort from an earlier operation doesn't
    ''' stop them.
    ''' </summary>
    Private _AbortTableRead As Boolean = False
    ''' <summary>
    ''' One flag per block; only the final block laid out by CalculateBlockSizeAndByteToRead is
    ''' marked True.
    ''' </summary>
    Private _EndOfDataToSendIndicator() As Boolean
    ''' <summary>
    ''' Index into m_intArrayBytesToRead used by ReceiveDataFromProtocol; ReadHistoryMessage sets it
    ''' to 0.
    ''' </summary>
    Private _CurrentBlock As Integer = 0

    Private _ReceivedByteAccumulator As Int32()

    ''' <summary>
    ''' Set by the user disconnect event and cleared only by ResumeCommunication; while True, the
    ''' read and transmit methods that check it skip the protocol call.
    ''' </summary>
    Private m_boolRequestToDisconnect As Boolean = False
    Private m_boolReadWriteOpInProcess As Boolean = False
    Private m_longStartTime As Long
    Private m_boolDemoMode As Boolean
    Private m_objSimulator As New clsCommunicationSimulator
    ''' <summary>
    ''' While True, byte-count events are ignored; toggled by the event manager's freeze and resume
    ''' events.
    ''' </summary>
    Private m_boolFreezeRNPBytesReceiveEventHandler As Boolean = False
    ''' <summary>
    ''' Running byte total for table reads: reset by GetNumberOfRecoredsInBlock, increased by
    ''' ReadDBMessage and ReadHistoryMessage, and passed by ReadDBMessage to ProgressBarUpdater.
    ''' </summary>
    Private m_intDBTableReceivedByte As Long
    ''' <summary>
    ''' True only during a byte-buffer ReadMessage called with IsReadAlarm; byte-count events are
    ''' dropped while it is set.
    ''' </summary>
    Private m_boolIsReadAlarm As Boolean

    'This boolean used to accumulate bytes of the responses according to the way PIC responses.
    Private m_boolAccumulateByte As Boolean
    ''' <summary>
    ''' Progress count: added to when m_boolAccumulateByte is True, otherwise overwritten by each
    ''' event's count.
    ''' </summary>
    Private m_intBytesReceived As Int32
    ''' <summary>
    ''' Keeps the value from the last recorded failure; successful calls don't reset it, so
    ''' GetProtocolError reports the most recent failure.
    ''' </summary>
    Private m_enumProtocolError As ProtocolError = ProtocolError.NackNoError
    ''' <summary>
    ''' Cleared and rebuilt on each CalculateBlockSizeAndByteToRead call; GetBlocksData hands out a
    ''' copy.
    ''' </summary>
    Private m_listObjBlockAttribute As New List(Of CommunicationBlockAttribute)
    Private m_structBlockAttribute As CommunicationBlockAttribute
    ''' <summary>
    ''' Serializes the read, transmit, command-size and block-layout methods; Ping,
    ''' GetProtocolError, the event handlers and the properties don't take it.
    ''' </summary>
    Private m_objSyncLock As New Object

    Private disposedValue As Boolean


    ''' <summary>
    ''' Attaches no handlers and holds no protocol object or event manager; calls into the protocol
    ''' object fail inside their Try blocks until ProtocolObj is set, and Dispose skips handler
    ''' removal because the event manager is Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the protocol object twice (one copy for later calls, one for Dispose), maps the block
    ''' size and subscribes to the event manager and the protocol object's byte and error events.
    ''' </summary>
    Public Sub New(ByVal ProtocolObj As Object, ByVal ProtocolBlockSize As Int32,
                   EventManagerObj As clsEventsManager,
                   DemoMode As Boolean)
        _ProtocolObj = ProtocolObj
        _HandlerProtocolObj = ProtocolObj
        _EventManager = EventManagerObj
        ' A block size of 256 is stored as 255; every other value is kept as given.
        m_intProtocolBlockSize = IIf(ProtocolBlockSize = 256, 255, ProtocolBlockSize)
        m_boolDemoMode = DemoMode

        'Register event processors.
        AddHandler EventManagerObj.AbortControllerTableReading, AddressOf AbortTableRead

        ' Only an object whose runtime type is exactly VelvonoNetAPI takes this branch. Any other
        ' object takes the clsRNP branch, where a failed cast is swallowed and no byte or error
        ' handlers are attached.
        If _ProtocolObj.GetType Is GetType(VelvonoNetAPI) Then
            Try
                AddHandler DirectCast(_ProtocolObj, VelvonoNetAPI).BytesReceived, AddressOf ReceiveDataFromProtocol
                AddHandler DirectCast(_ProtocolObj, VelvonoNetAPI).RNPError, AddressOf ReceiveErrorFromProtocol

            Catch ex As Exception

            End Try
        Else
            Try
                AddHandler DirectCast(_ProtocolObj, clsRNP).BytesReceived, AddressOf ReceiveDataFromProtocol
                AddHandler DirectCast(_ProtocolObj, clsRNP).RNPError, AddressOf ReceiveErrorFromProtocol
            Catch ex As Exception

            End Try

        End If

        ' The disconnect and freeze/resume handlers are attached after the protocol branch,
        ' whichever protocol type was given.
        AddHandler EventManagerObj.DisconnectRequestByUser, AddressOf AbortTableReadDueToDisconnectRequest
        AddHandler EventManagerObj.FreezeRNPBytesReceiveEventHandler, AddressOf FreezeRNPBytesReceiveEventHandler
        AddHandler EventManagerObj.ResumeRNPBytesReceiveEventHandler, AddressOf ResumeRNPBytesReceiveEventHandler
    End Sub

    ''' <summary>
    ''' Sets the table byte total that ReadDBMessage and ReadMainScreen cap at 20000; ReadDBMessage
    ''' passes it to ProgressBarUpdater as the reference.
    ''' </summary>
    Public WriteOnly Property TotalTablesBytes As Int32
        Set(value As Int32)
            m_intTotalTablesBytes = value
        End Set
    End Property

    ''' <summary>
    ''' A value set here is used by later block calculations as given; the 256-to-255 mapping
    ''' happens only in the constructor.
    ''' </summary>
    Public Property ProtocolBlockSize As Int32
        Get
            Return m_intProtocolBlockSize
        End Get
        Set(value As Int32)
            m_intProtocolBlockSize = value
        End Set
    End Property

    Public Property EventsFireIntervals As Int32
        Get
            Return _EventsFireIntervals
        End Get
        Set(value As Int32)
            _EventsFireIntervals = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the object used for calls; byte and error handlers stay on the object given to the
    ''' constructor.
    ''' </summary>
    Public Property ProtocolObj As Object
        Get
            Return _ProtocolObj
        End Get
        Set(value As Object)
            _ProtocolObj = value
        End Set
    End Property

    Private Sub ResumeRNPBytesReceiveEventHandler()
        m_boolFreezeRNPBytesReceiveEventHandler = False
    End Sub

    ''' <summary>
    ''' Called through the event manager without the lock, so it can silence progress events in the
    ''' middle of a read.
    ''' </summary>
    Private Sub FreezeRNPBytesReceiveEventHandler()
        m_boolFreezeRNPBytesReceiveEventHandler = True
    End Sub

    ''' <summary>
    ''' Runs on the event manager's thread without the lock. It logs, sets the disconnect flag that
    ''' blocks later reads and transmits until ResumeCommunication, stamps the time, then raises
    ''' ReadWritePrecessStoped.
    ''' </summary>
    Private Sub AbortTableReadDueToDisconnectRequest()
        Utilities.WriteLoggerFile("MessageAssembly",
                                  "AbortTableReadDueToDisconnectRequest",
                                  0,
                                  0,
                                  "Receive AbortTableReadDueToDisconnectRequest",
                                  0,
                                  True,
                                  False,
                                  "",
                                  False,
                                  True,
                                  "")

        m_boolRequestToDisconnect = True
        m_longStartTime = CurrentTimeInMiliSecond()
        RaiseEvent ReadWritePrecessStoped()

    End Sub

    ''' <summary>
    ''' Receives each byte count the protocol object reports and drops it during alarm reads or
    ''' while frozen. Otherwise it passes the count to ProgressBarUpdater for bar 0, using the
    ''' current block's expected size. It runs without the lock, so it sees whatever layout the
    ''' running call has set up; exceptions such as an out-of-range _CurrentBlock are logged and not
    ''' rethrown.
    ''' </summary>
    Private Sub ReceiveDataFromProtocol(ByVal BytesReceived As Int32)
        If m_boolIsReadAlarm Then Exit Sub
        If m_boolFreezeRNPBytesReceiveEventHandler = True Then Exit Sub

        Dim intProgressBarIndex As Integer = 0

        Try


            ' The table is Nothing until a block layout or history read has built it, and again
            ' after Dispose, so events in those periods update nothing.
            If m_intArrayBytesToRead IsNot Nothing Then
                ProgressBarUpdater(intProgressBarIndex, BytesReceived, m_intArrayBytesToRead(_CurrentBlock))

            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("MessageAssembly", "ReceiveDataFromProtocol", 0, 0, _
                                       ex.ToString, 0, False, "", Nothing, Nothing, Nothing)

        End Try


    End Sub

    ''' <summary>
    ''' Forwards the protocol's error object to the event manager, then stores its ErrorDescription,
    ''' read late-bound, in Utilities.ProtocolError.
    ''' </summary>
    Private Sub ReceiveErrorFromProtocol(objProtocolError As Object)
        _EventManager.Raise_Event(clsEventsManager.Events.ProtocolError, objProtocolError, 0, Nothing, 0, "ReceiveErrorFromProtocol")
        Utilities.ProtocolError = objProtocolError.ErrorDescription

    End Sub

    ''' <summary>
    ''' Event-manager callback that sets the abort flag outside the lock; a call already past its
    ''' abort check is not interrupted.
    ''' </summary>
    Private Sub AbortTableRead()
        _AbortTableRead = True

    End Sub

    ''' <summary>
    ''' Lays out a message of m_intMessageSize bytes in blocks that hold whole records. It fills the
    ''' per-block byte table, the end-of-data flags and the block attribute list. With
    ''' CalcRecordPerBlockOnly it computes only the records per block and the calculated block size.
    ''' </summary>
    Private Sub CalculateBlockSizeAndByteToRead(Optional CalcRecordPerBlockOnly As Boolean = False)
        Dim intBlockIndex As Int32
        Dim intBytesLeftToRead As Int32 = m_intMessageSize
        Dim intBytesReadyToRead As Int32

        Try
            m_listObjBlockAttribute.Clear()

            ' A record length of 0 leaves the block list empty and keeps the previous counts and
            ' tables.
            If m_intRecordLength = 0 Then Exit Sub
            ' A record longer than a block is shrunk to one byte less than the block size, e.g.
            ' 600 with a 255-byte block becomes 254, giving one record per block.
            If m_intRecordLength > m_intProtocolBlockSize Then m_intRecordLength = m_intProtocolBlockSize - 1

            ' Integer division, e.g. 255 \ 10 = 25 records, so the calculated block size is 250
            ' and the last 5 bytes of the protocol block go unused.
            m_intNofRecordsInBlock = m_intProtocolBlockSize \ m_intRecordLength
            m_intCalculatedBlockSize = m_intNofRecordsInBlock * m_intRecordLength

            ' GetNumberOfRecoredsInBlock needs only the per-block figures, so it stops here and
            ' the tables and the list stay as they were.
            If CalcRecordPerBlockOnly Then Exit Sub

            m_intNofMessageBlocks = m_intMessageSize \ m_intCalculatedBlockSize
            ' Rounds up: 600 \ 250 = 2, and 2 * 250 = 500 < 600, so 3 blocks.
            If m_intNofMessageBlocks * m_intCalculatedBlockSize < m_intMessageSize Then m_intNofMessageBlocks += 1

            ' The blocks-bar event is raised only when more than one block is needed.
            If m_intNofMessageBlocks > 1 Then
                _EventManager.Raise_Event(clsEventsManager.Events.DisplayBlocksBar, Nothing, 0, Nothing, 0, "CalculateBlockSizeAndByteToRead")
            End If

            ' Size of the final block, what remains after the full blocks, e.g. 600 - 2 * 250 =
            ' 100.
            intBytesReadyToRead = m_intMessageSize - ((m_intNofMessageBlocks - 1) * m_intCalculatedBlockSize)

            ' All three tables are reallocated with one entry per block, discarding their previous
            ' contents.
            ReDim m_intArrayBytesToRead(0 To m_intNofMessageBlocks - 1)
            ReDim _EndOfDataToSendIndicator(0 To m_intNofMessageBlocks - 1)
            ReDim _ReceivedByteAccumulator(0 To m_intNofMessageBlocks - 1)


            'The following codes calculate the exact bytes size to read from the controller and the table block data 
            For intBlockIndex = 0 To m_intNofMessageBlocks - 1
                m_structBlockAttribute = New CommunicationBlockAttribute
                m_structBlockAttribute.BlockNumber = intBlockIndex + 1

                If intBytesLeftToRead > intBytesReadyToRead Then
                    ' Spreads the bytes before the final block evenly over the remaining non-final
                    ' blocks. With 600 bytes, 3 blocks and a final size of 100, block 0 gets (600
                    ' - 100) / 2 = 250 and block 1 gets (350 - 100) / 1 = 250.
                    m_intArrayBytesToRead(intBlockIndex) = (intBytesLeftToRead - intBytesReadyToRead) / (m_intNofMessageBlocks - intBlockIndex - 1)
                    _EndOfDataToSendIndicator(intBlockIndex) = False

                Else 'This is the last block
                    ' Once the remaining bytes no longer exceed the final-block size they form the
                    ' last block, 100 in the example, and its end-of-data flag is True.
                    m_intArrayBytesToRead(intBlockIndex) = intBytesLeftToRead
                    _EndOfDataToSendIndicator(intBlockIndex) = True

                End If
                m_structBlockAttribute.BlockSize = m_intArrayBytesToRead(intBlockIndex)
                ' Offsets step by the calculated block size: 0, 250 and 500 in the example.
                m_structBlockAttribute.BlockOffset = m_intCalculatedBlockSize * intBlockIndex
                m_listObjBlockAttribute.Add(m_structBlockAttribute)
                intBytesLeftToRead = intBytesLeftToRead - m_intArrayBytesToRead(intBlockIndex)
            Next intBlockIndex

            'Calcutate the accumulated ByteReceived array.
            _ReceivedByteAccumulator(0) = 0
            For intBlockIndex = 1 To m_intArrayBytesToRead.Length - 1
                _ReceivedByteAccumulator(intBlockIndex) = _ReceivedByteAccumulator(intBlockIndex - 1) + m_intArrayBytesToRead(intBlockIndex)

            Next

        Catch ex As Exception
            ' Rethrows with the original stack; GetBlocksData catches it and returns Nothing, and
            ' GetNumberOfRecoredsInBlock lets it reach its caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Turns a byte count into an UpdateProgressBar event carrying the bar index and the running
    ''' count. ReferenceValue only gates the update: 0 or 12 return before m_intBytesReceived
    ''' changes. With accumulation on, counts of 100 then 150 send 100 then 250; with it off they
    ''' send 100 then 150. A resulting count of 0 raises nothing.
    ''' </summary>
    Private Sub ProgressBarUpdater(ByVal ProgressBar As Int32, ByVal CalculatedValue As Int32, ByVal ReferenceValue As Int32)
        If ReferenceValue = 12 Then Exit Sub
        Dim objValue(1) As Int32

        If ReferenceValue = 0 Then Exit Sub

        If m_boolAccumulateByte Then
            m_intBytesReceived += CalculatedValue

        Else
            m_intBytesReceived = CalculatedValue

        End If

        ' objValue(0) is the bar index and objValue(1) is the byte count; callers here pass bar
        ' index 0.
        objValue(0) = ProgressBar
        Select Case True
            Case m_intBytesReceived <> 0

                objValue(1) = m_intBytesReceived

            Case Else
                Exit Sub
        End Select

        _EventManager.Raise_Event(clsEventsManager.Events.UpdateProgressBar, objValue, 0, Nothing, 0, "ProgressBarUpdater")

    End Sub

    ''' <summary>
    ''' Milliseconds since midnight from the clock fields, e.g. 01:02:03.004 gives 4 + 3000 + 120000
    ''' + 3600000 = 3723004.
    ''' </summary>
    Private Function CurrentTimeInMiliSecond() As Long
        'Calculate the current time in milisecond.

        Dim longCurrentTime As Long = (Now.Millisecond + Now.Second * 1000) +
                                         (Now.Minute * 60000) +
                                         (Now.Hour * 60 * 60000)
        Return longCurrentTime
    End Function

    ''' <summary>
    ''' Clears only the disconnect flag; an abort flag is left for the next read or transmit to
    ''' clear.
    ''' </summary>
    Public Sub ResumeCommunication()
        m_boolRequestToDisconnect = False
    End Sub

    ''' <summary>
    ''' Reads TotalMessageSize bytes at MessageOffset through the late-bound protocol ReadMessage
    ''' and copies them into conv_buf from index 1. It returns False on abort, disconnect, protocol
    ''' failure or exception, and records the protocol error on failure.
    ''' </summary>
    Public Function ReadMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Int16,
                            ByVal TotalMessageSize As UInt16, ByVal MessageOffset As UInt16, ByVal MessageVersion As Byte, Optional MessageRecordSize As Int32 = 0, Optional IsReadAlarm As Boolean = False, Optional ReloadProtocolConfig As Boolean = False) As Boolean


        SyncLock m_objSyncLock
            _AbortTableRead = False

            Dim _ReadMessage() As Byte
            Dim boolGetData As Boolean
            boolGetData = True
            m_intMessageSize = TotalMessageSize

            ' Set before the read so byte events during an alarm read are dropped; reset to False
            ' after the read below.
            m_boolIsReadAlarm = IsReadAlarm


            Try

                If _AbortTableRead Or m_boolRequestToDisconnect Then
                    Utilities.WriteLoggerFile("MessageAssembly",
                                              "ReadMessage",
                                              ControllerID,
                                              MessageCommand,
                                              String.Format("STOP SENDING DATA DUE TO DISCONNECT REQUEST. Thread id: {0}.", Task.CurrentId.ToString) & m_intNofMessageBlocks & " MessageRecordSize: " & MessageRecordSize,
                                              0,
                                              True,
                                              True,
                                              "",
                                              False,
                                              False,
                                              "")
                    boolGetData = False
                Else
                    ' ReDim with upper bound TotalMessageSize gives TotalMessageSize + 1 bytes,
                    ' and only the first TotalMessageSize are copied out.
                    ReDim _ReadMessage(TotalMessageSize)

                    If _ProtocolObj.ReadMessage(_ReadMessage, ControllerID, MessageCommand, TotalMessageSize, MessageOffset, MessageVersion, ReloadProtocolConfig) = False Then
                        Utilities.WriteErrorToFile("MessageAssembly", "ReadMessage", ControllerID, MessageCommand, _
                                                   "Failed to get data from controller. [MeesageSize:" & TotalMessageSize & ",  Offset:" & MessageOffset.ToString & " BytesToread:" & TotalMessageSize.ToString & "]",
                                                   0, False, "", Nothing, Nothing, Nothing)
                        boolGetData = False

                        ' A protocol object that isn't a clsRNP reports its failure as text: the
                        ' text is parsed as a ProtocolError member name, with NackUnknown when it
                        ' matches none. A clsRNP reports a status that is converted to
                        ' ProtocolError directly.
                        If TypeOf _ProtocolObj Is clsRNP = False Then
                            Dim resultErr As ProtocolError
                            If System.Enum.TryParse(_ProtocolObj.result.result.sErrDescription, resultErr) Then
                                m_enumProtocolError = resultErr
                            Else
                                m_enumProtocolError = ProtocolError.NackUnknown
                            End If

                        Else
                            m_enumProtocolError = CType(_ProtocolObj.RequestStatus, ProtocolError)
                        End If

                    Else
                        ' Payload goes to conv_buf starting at index 1, so conv_buf needs at least
                        ' TotalMessageSize + 1 elements or Array.Copy throws and the Catch returns
                        ' False.
                        Array.Copy(_ReadMessage, 0, conv_buf, 1, TotalMessageSize)

                    End If
                End If
                ' Both flags are cleared on the disconnect path as well as after a read.
                m_boolAccumulateByte = False
                m_boolIsReadAlarm = False
                Return boolGetData

            Catch ex As Exception
                Utilities.WriteErrorToFile("MessageAssembly", "ReadMessage", ControllerID, MessageCommand, _
                                    "{" & ex.ToString & "},[MeesageSize:" & TotalMessageSize & ",  Offset:" & MessageOffset.ToString & " BytesToread:" & TotalMessageSize.ToString & "]",
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' XElement form of ReadMessage. It works only with a VelvonoNetAPI protocol object and stores
    ''' the record length before reading. It returns False without logging on abort or disconnect,
    ''' and it logs and records RequestStatus on a failed read.
    ''' </summary>
    Public Function ReadMessage(ByRef xData As XElement, ByVal ControllerID As Byte, ByVal RoomNumber As Int32, ByVal MessageCommand As Int16, ByVal MessageName As String,
                            Optional ByVal TotalMessageSize As UInt16 = 0, Optional ByVal MessageOffset As UInt16 = 0, Optional ByVal MessageVersion As Byte = 0, Optional MessageRecordSize As Int32 = 0, Optional IsReadAlarm As Boolean = False, Optional ReloadProtocolConfig As Boolean = False) As Boolean


        SyncLock m_objSyncLock
            _AbortTableRead = False
            Dim boolGetData As Boolean

            boolGetData = True
            m_intMessageSize = TotalMessageSize


            Try
                ' With no record size, or when the whole message fits one block, the record length
                ' becomes the message size, e.g. 100 bytes with a 255-byte block gives a record
                ' length of 100.
                If MessageRecordSize = 0 Or m_intMessageSize <= m_intProtocolBlockSize Then
                    MessageRecordSize = m_intMessageSize

                End If
                m_intRecordLength = MessageRecordSize


                If _AbortTableRead Or m_boolRequestToDisconnect Then Return False

                ' DirectCast needs a VelvonoNetAPI. With a clsRNP it throws InvalidCastException,
                ' which the Catch turns into False.
                If DirectCast(_ProtocolObj, VelvonoNetAPI).ReadMessage(xData, ControllerID, RoomNumber, MessageCommand, MessageName, m_intMessageSize, MessageOffset, MessageVersion) = False Then
                    Utilities.WriteErrorToFile("MessageAssembly", "ReadMessage", ControllerID, MessageCommand, _
                                               "Failed to get data from controller. [MeesageSize:" & TotalMessageSize,
                                               0, False, "", Nothing, Nothing, Nothing)
                    boolGetData = False
                    ' RequestStatus is read late-bound and stored as the last protocol error.
                    m_enumProtocolError = _ProtocolObj.RequestStatus

                End If
                m_boolAccumulateByte = False
                m_boolIsReadAlarm = False
                System.Diagnostics.Debug.WriteLine("exited read message as controller '" & ControllerID & "' and message command " & MessageCommand)
                Return boolGetData

            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine("exited read message as controller '" & ControllerID & "' and message command " & MessageCommand)
                Utilities.WriteErrorToFile("MessageAssembly", "ReadMessage", ControllerID, MessageCommand, _
                                    "{" & ex.ToString & "},[MeesageSize:" & TotalMessageSize,
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Asks the protocol object for a command's size data and copies it into conv_buf from index 1,
    ''' like ReadMessage. It makes no abort or disconnect check and stores no protocol error.
    ''' </summary>
    Public Function GetCommandSize(ByRef conv_buf() As Byte, ByVal ControllerID As Byte,
                            ByVal MessageCommand As Int16, ByVal TotalMessageSize As UInt16,
                            ByVal MessageVersion As Byte) As Boolean


        SyncLock m_objSyncLock

            Try
                Dim _ReadMessage(TotalMessageSize) As Byte

                If _ProtocolObj.GetCommandSize(_ReadMessage, ControllerID, MessageCommand, TotalMessageSize, MessageVersion) = False Then
                    Return False

                Else
                    Array.Copy(_ReadMessage, 0, conv_buf, 1, TotalMessageSize)
                    Return True
                End If

            Catch ex As Exception
                Utilities.WriteErrorToFile("MessageAssembly", "ReadMessage", ControllerID, MessageCommand, _
                                    String.Format("{0} [MeesageSize: {1} Block: 1 Offset: 0", ex.ToString, TotalMessageSize),
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

        End SyncLock
    End Function

    ''' <summary>
    ''' Reads one history block of MessageBlockSize bytes. Byte events during the read accumulate
    ''' against MessageTotalSize, so progress covers the whole history rather than this block. In
    ''' demo mode the protocol object isn't called.
    ''' </summary>
    Public Function ReadHistoryMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Int16,
                            ByVal MessageBlockSize As UInt16, ByVal MessageOffset As UInt16, ByVal MessageVersion As Byte, Optional MessageRecordSize As Int32 = 0, Optional MessageTotalSize As Int32 = 0) As Boolean


        SyncLock m_objSyncLock
            _AbortTableRead = False

            Dim intBlockIndex As Int32 = 0
            Dim _ReadMessage() As Byte
            Dim boolGetData As Boolean = True

            m_boolIsReadAlarm = False
            ' Makes byte events during this read add up in m_intBytesReceived, which is zeroed
            ' below; both exit paths set it back to False.
            m_boolAccumulateByte = True
            m_intMessageSize = MessageBlockSize

            Try
                m_intBytesReceived = 0
                m_intRecordLength = MessageRecordSize
                ' A one-block layout: one record per block and a byte table holding only
                ' MessageTotalSize, which ReceiveDataFromProtocol reads at index _CurrentBlock =
                ' 0.
                m_intNofRecordsInBlock = 1
                m_intCalculatedBlockSize = MessageRecordSize
                ReDim m_intArrayBytesToRead(0)
                m_intArrayBytesToRead(0) = MessageTotalSize
                _CurrentBlock = intBlockIndex

                If _AbortTableRead Or m_boolRequestToDisconnect Then
                    Utilities.WriteLoggerFile("MessageAssembly",
                                              "ReadHistoryMessage",
                                              ControllerID,
                                              MessageCommand,
                                              "STOP SENDING DATA DUE TO DISCONNECT REQUEST " & m_intNofMessageBlocks & " MessageRecordSize: " & MessageRecordSize,
                                              0,
                                              True,
                                              True,
                                              "",
                                              False,
                                              False,
                                              "")
                    boolGetData = False
                Else
                    ReDim _ReadMessage(MessageBlockSize)

                    If Not m_boolDemoMode Then
                        ' intBlockIndex is 0 here, so the offset passed is MessageOffset and the
                        ' copy below starts at conv_buf index 1.
                        If _ProtocolObj.ReadMessage(_ReadMessage, ControllerID, MessageCommand, MessageBlockSize, intBlockIndex * m_intCalculatedBlockSize + MessageOffset, MessageVersion) = False Then
                            Utilities.WriteErrorToFile("MessageAssembly", "ReadHistoryMessage", ControllerID, MessageCommand, _
                                                       "Failed to get data from controller. [MeesageSize:" & MessageBlockSize & ", Block: " & (intBlockIndex + 1).ToString & " Offset:" & (intBlockIndex * m_intCalculatedBlockSize).ToString & " BytesToread:" & m_intArrayBytesToRead(intBlockIndex).ToString & "]",
                                                       0, False, "", Nothing, Nothing, Nothing)
                            boolGetData = False
                        End If
                    End If

                    ' Also runs in demo mode, where the buffer is still zero-filled, so
                    ' conv_buf(1) through conv_buf(MessageBlockSize) receive zeros.
                    Array.Copy(_ReadMessage, 0, conv_buf, intBlockIndex * m_intCalculatedBlockSize + 1, MessageBlockSize)
                End If

                ' Added on the abort path as well as after a read.
                m_intDBTableReceivedByte += MessageBlockSize
                m_boolAccumulateByte = False
                Return boolGetData

            Catch ex As Exception
                m_boolAccumulateByte = False
                Utilities.WriteErrorToFile("MessageAssembly", "ReadHistoryMessage", ControllerID, MessageCommand, _
                                    "{" & ex.ToString & "},[MeesageSize:" & MessageBlockSize & ", Block: " & (intBlockIndex + 1).ToString & " Offset:" & (intBlockIndex * m_intCalculatedBlockSize).ToString & " BytesToread:" & m_intArrayBytesToRead(intBlockIndex).ToString & "]",
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Sends TotalMessageSize bytes taken from conv_buf from index 1 through the late-bound
    ''' protocol TransmitMessage. It returns False for command 261, on abort or disconnect, on
    ''' protocol failure or on exception. No protocol error code is recorded here.
    ''' </summary>
    Public Function TransmitMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Int16,
                            ByVal TotalMessageSize As UInt16, ByVal MessageOffset As UInt16, ByVal MessageVersion As Byte, Optional MessageRecordSize As Int32 = 0, Optional SpecialTableDelay As Int32 = 0) As Boolean


        SyncLock m_objSyncLock
            ' Command 261 is refused before any other work: it is logged and False is returned
            ' without clearing the abort flag or calling the protocol object.
            If MessageCommand = 261 Then
                Utilities.WriteLoggerFile("MessageAssembly",
                                          "TransmitMessage",
                                          ControllerID,
                                          MessageCommand,
                                          "DISASTER - This is a DashBoard",
                                          0,
                                          True,
                                          False,
                                          "",
                                          False,
                                          False,
                                          "")
                Return False
            End If

            _AbortTableRead = False

            Dim _TransmitMessage() As Byte
            Dim boolSendData As Boolean = True

            m_boolIsReadAlarm = False
            m_intMessageSize = TotalMessageSize
            m_intBytesReceived = 0
            m_intRecordLength = MessageRecordSize

            Try
                If _AbortTableRead Or m_boolRequestToDisconnect Then
                    boolSendData = False
                Else
                    ReDim _TransmitMessage(TotalMessageSize)
                    ' Mirror of the read layout: conv_buf(1) onward is copied into a zero-based
                    ' buffer of TotalMessageSize + 1 bytes.
                    Array.Copy(conv_buf, 1, _TransmitMessage, 0, TotalMessageSize)

                    ' The True and SpecialTableDelay arguments are passed through late-bound to
                    ' the protocol object's TransmitMessage.
                    If _ProtocolObj.TransmitMessage(_TransmitMessage, ControllerID, MessageCommand, TotalMessageSize, MessageOffset, MessageVersion, True, SpecialTableDelay) = False Then
                        Utilities.WriteErrorToFile("MessageAssembly", "TransmitMessage", ControllerID, MessageCommand, _
                                                   "Failed to get data from controller. [MeesageSize:" & TotalMessageSize & "]",
                                                   0, False, "", Nothing, Nothing, Nothing)
                        boolSendData = False
                    End If
                End If

            Catch ex As Exception
                Utilities.WriteErrorToFile("MessageAssembly", "TransmitMessage", ControllerID, MessageCommand, _
                                    "{" & ex.ToString & "},[MeesageSize:" & TotalMessageSize & "]",
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

            Return boolSendData
        End SyncLock

    End Function

    ''' <summary>
    ''' XElement form of TransmitMessage. It works only with a VelvonoNetAPI protocol object,
    ''' returns False without logging on abort or disconnect, and records RequestStatus when the
    ''' send fails.
    ''' </summary>
    Public Function TransmitMessage(ByRef xData As XElement, ByVal ControllerID As Byte, ByVal RoomNumber As Int32, ByVal MessageCommand As Int16, ByVal MessageName As String,
                            ByVal TotalMessageSize As UInt16, ByVal MessageOffset As UInt16, ByVal MessageVersion As Byte, Optional MessageRecordSize As Int32 = 0, Optional IsReadAlarm As Boolean = False, Optional ReloadProtocolConfig As Boolean = False) As Boolean


        SyncLock m_objSyncLock
            _AbortTableRead = False
            Dim boolSendData As Boolean

            boolSendData = True
            m_intMessageSize = TotalMessageSize


            Try
                If _AbortTableRead Or m_boolRequestToDisconnect Then Return False

                ' This needs a VelvonoNetAPI object. Any other type throws here, and the Catch
                ' returns False.
                If DirectCast(_ProtocolObj, VelvonoNetAPI).TransmitMessage(xData, ControllerID, RoomNumber, MessageCommand, MessageName, m_intMessageSize, MessageOffset, MessageVersion) = False Then
                    Utilities.WriteErrorToFile("clsFTP", "TransmitMessage", ControllerID, MessageCommand, _
                                               "Failed to save data to the controller. [MeesageSize:" & TotalMessageSize,
                                               0, False, "", Nothing, Nothing, Nothing)
                    boolSendData = False
                    m_enumProtocolError = _ProtocolObj.RequestStatus

                End If
                System.Diagnostics.Debug.WriteLine("exited transmit message to the controller '" & ControllerID & "' and message command " & MessageCommand)
                Return boolSendData

            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine("exited transmit message to the controller '" & ControllerID & "' and message command " & MessageCommand)
                Utilities.WriteErrorToFile("clsFTP", "TransmitMessage", ControllerID, MessageCommand, _
                                    "{" & ex.ToString & "},[MeesageSize:" & TotalMessageSize,
                                    0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Reads records from the controller database into conv_buf through the late-bound
    ''' ReadDBMessage, with no index shift. It adds TotalRecoredsToRead to the running total and
    ''' reports that total to ProgressBarUpdater.
    ''' </summary>
    Public Function ReadDBMessage(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Int16,
                            ByVal TotalRecoredsToRead As UInt64, ByVal MasterDBIndex As UInt64, ByVal MessageVersion As Byte) As Boolean


        SyncLock m_objSyncLock
            ' Abort or disconnect returns True here without reading, and the abort flag is not
            ' cleared first.
            If _AbortTableRead Or m_boolRequestToDisconnect Then
                Return True
            End If

            Dim boolGetData As Boolean = True

            ' Caps the total used as the progress reference, e.g. 35000 becomes 20000.
            If m_intTotalTablesBytes >= 20000 Then m_intTotalTablesBytes = 20000
            m_intBytesReceived = 0

            Try
                If _ProtocolObj.ReadDBMessage(conv_buf, ControllerID, MessageCommand, TotalRecoredsToRead, MasterDBIndex, MessageVersion) = False Then
                    Utilities.WriteErrorToFile("MessageAssembly", "ReadDBMessage", ControllerID, MessageCommand, _
                                               "Failed to get data from controller. [MeesageSize:" & TotalRecoredsToRead & ",  MasterDBIndex:" & MasterDBIndex.ToString & "]",
                                               0, False, "", Nothing, Nothing, Nothing)
                    boolGetData = False
                End If

                ' Added after each call, e.g. two calls of 300 after GetNumberOfRecoredsInBlock
                ' bring the total to 600.
                m_intDBTableReceivedByte += TotalRecoredsToRead
                ' CInt converts the Long total; the reference only decides whether
                ' ProgressBarUpdater returns early.
                ProgressBarUpdater(0, CInt(m_intDBTableReceivedByte), m_intTotalTablesBytes)
                Return boolGetData

            Catch ex As Exception
                Utilities.WriteErrorToFile("MessageAssembly", "ReadDBMessage", ControllerID, MessageCommand, _
                                    "Failed to get data from controller. [MeesageSize:" & TotalRecoredsToRead & ",  MasterDBIndex:" & MasterDBIndex.ToString & "]",
                                    0, False, "", Nothing, Nothing, Nothing)
                ' Resets the table total to 0, so later progress updates from this method return
                ' early until TotalTablesBytes or GetNumberOfRecoredsInBlock sets it again.
                m_intTotalTablesBytes = 0
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Reads BytesToRead bytes at MessageOffset directly into conv_buf, with no index shift, and
    ''' records RequestStatus on failure. Abort or disconnect returns True without reading.
    ''' </summary>
    Public Function ReadMainScreen(ByRef conv_buf() As Byte, ByVal ControllerID As Byte, ByVal MessageCommand As Int16,
                            ByVal BytesToRead As UInt16, ByVal MessageOffset As UInt16, ByVal MessageVersion As Byte) As Boolean


        SyncLock m_objSyncLock
            If _AbortTableRead Or m_boolRequestToDisconnect Then
                Return True
            End If

            Dim boolGetData As Boolean = True

            ' The cap is applied as in ReadDBMessage, but this method sends no progress update.
            If m_intTotalTablesBytes >= 20000 Then m_intTotalTablesBytes = 20000
            m_intBytesReceived = 0

            Try
                If _ProtocolObj.ReadMessage(conv_buf, ControllerID, MessageCommand, BytesToRead, MessageOffset, MessageVersion) = False Then
                    Utilities.WriteErrorToFile("MessageAssembly", "ReadMainScreen", ControllerID, MessageCommand, _
                                               "Failed to Controller Main Screen Offset:" & MessageOffset.ToString & " BytesToread:" & BytesToRead.ToString,
                                               0, False, "", Nothing, Nothing, Nothing)
                    boolGetData = False
                    m_enumProtocolError = _ProtocolObj.RequestStatus
                End If

                Return boolGetData

            Catch ex As Exception
                Utilities.WriteErrorToFile("MessageAssembly", "ReadMainScreen", ControllerID, MessageCommand, _
                                    "Failed to Controller Main Screen:" & vbCrLf & ex.ToString,
                                    0, False, "", Nothing, Nothing, Nothing)
                m_intTotalTablesBytes = 0
                Return False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Sets the record length and the table byte total and resets the received-byte counter. It
    ''' then computes the per-block figures only: RecordSize 10 with a 255-byte block gives
    ''' NumerOfRecords = 25 and a return value of 250.
    ''' </summary>
    Public Function GetNumberOfRecoredsInBlock(ByVal RecordSize As Long, ByRef NumerOfRecords As Int32, ByVal TotalRecord As Int32) As Long
        SyncLock m_objSyncLock
            m_intRecordLength = CInt(RecordSize)
            ' The Long product is converted with CInt, which throws OverflowException beyond Int32
            ' range; the exception leaves the SyncLock and reaches the caller.
            m_intTotalTablesBytes = CInt(RecordSize * TotalRecord)
            m_intDBTableReceivedByte = 0
            CalculateBlockSizeAndByteToRead(True)
            NumerOfRecords = m_intNofRecordsInBlock
            Return m_intCalculatedBlockSize
        End SyncLock
    End Function

    ''' <summary>
    ''' Lays out TotalDataSize bytes using the data size as the record length. For 600 bytes and a
    ''' 255-byte block, the record length is shrunk to 254, giving blocks of 254, 254 and 92 at
    ''' offsets 0, 254 and 508. For 100 bytes there is one block of 100 at offset 0. A layout
    ''' exception returns Nothing.
    ''' </summary>
    Public Function GetBlocksData(ByVal TotalDataSize As Int32) As List(Of CommunicationBlockAttribute)
        SyncLock m_objSyncLock
            Try
                m_intRecordLength = TotalDataSize
                m_intMessageSize = TotalDataSize
                CalculateBlockSizeAndByteToRead(False)
                ' Returns a new list so the caller's list is unaffected when the next layout call
                ' clears the shared one.
                Return New List(Of CommunicationBlockAttribute)(m_listObjBlockAttribute)

            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Read without the lock, so it can return a value written by a call still running on another
    ''' thread.
    ''' </summary>
    Public Function GetProtocolError() As ProtocolError
        Return m_enumProtocolError
    End Function

    ''' <summary>
    ''' Forwards to the protocol object's ping late-bound and returns its result through the ByRef
    ''' outputs. It doesn't take the instance lock and may run while a read or transmit holds it.
    ''' Exceptions are logged and give False.
    ''' </summary>
    Public Function Ping(ByVal _ControllerID As Int32, ByRef _ProtocolVersion As Int32, ByRef _ControlleType As Int32, ByRef BigEndian As Boolean) As Boolean
        Dim boolResult As Boolean

        Try
            boolResult = _ProtocolObj.ping(_ControllerID, _ProtocolVersion, _ControlleType, BigEndian)

        Catch ex As Exception
            Utilities.WriteErrorToFile("MessageAssembly", "Ping", 0, 0, _
                                       ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            boolResult = False
        End Try

        Return boolResult
    End Function

    ''' <summary>
    ''' Same as the four-argument Ping, with the controller subtype also returned by reference.
    ''' </summary>
    Public Function Ping(ByVal _ControllerID As Int32, ByRef _ProtocolVersion As Int32, ByRef _ControlleType As Int32, ByRef BigEndian As Boolean, ByRef _ControlleSubType As Int32) As Boolean
        Dim boolResult As Boolean

        Try
            boolResult = _ProtocolObj.ping(_ControllerID, _ProtocolVersion, _ControlleType, BigEndian, _ControlleSubType)

        Catch ex As Exception
            Utilities.WriteErrorToFile("MessageAssembly", "Ping", 0, 0, _
                                       ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            boolResult = False
        End Try

        Return boolResult
    End Function

    ''' <summary>
    ''' On the first call with an event manager present, detaches the handlers in the constructor's
    ''' order of kinds and drops the block tables; the disposing argument isn't consulted.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue AndAlso _EventManager IsNot Nothing Then
            RemoveHandler _EventManager.AbortControllerTableReading, AddressOf AbortTableRead
            If TypeOf _HandlerProtocolObj Is VelvonoNetAPI Then
                RemoveHandler DirectCast(_HandlerProtocolObj, VelvonoNetAPI).BytesReceived, AddressOf ReceiveDataFromProtocol
                RemoveHandler DirectCast(_HandlerProtocolObj, VelvonoNetAPI).RNPError, AddressOf ReceiveErrorFromProtocol
            Else
                RemoveHandler DirectCast(_HandlerProtocolObj, clsRNP).BytesReceived, AddressOf ReceiveDataFromProtocol
                RemoveHandler DirectCast(_HandlerProtocolObj, clsRNP).RNPError, AddressOf ReceiveErrorFromProtocol
            End If
            RemoveHandler _EventManager.DisconnectRequestByUser, AddressOf AbortTableReadDueToDisconnectRequest
            RemoveHandler _EventManager.FreezeRNPBytesReceiveEventHandler, AddressOf FreezeRNPBytesReceiveEventHandler
            RemoveHandler _EventManager.ResumeRNPBytesReceiveEventHandler, AddressOf ResumeRNPBytesReceiveEventHandler
            ' With the tables set to Nothing, byte events arriving late skip the progress update
            ' through the Nothing check in ReceiveDataFromProtocol.
            _ReceivedByteAccumulator = Nothing
            m_intArrayBytesToRead = Nothing
        End If
        ' Set even when no event manager was given, so a second Dispose call does nothing.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
