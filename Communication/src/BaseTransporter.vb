''' <summary>
''' Abstract class used as base for any transport layer implementation
''' </summary>
Partial Public MustInherit Class BaseTransport
    Implements ITransport


    ''' <summary>
    ''' CONNECTED and PORT_OPEN are both 0, so the two separate enums share numeric values.
    ''' </summary>
    Public Enum Connection_Status
        CONNECTED = 0
        DISCONNECTED
    End Enum
    Public Enum Port_Status
        PORT_OPEN = 0
        PORT_CLOSE
    End Enum

    ''' <summary>
    ''' Define the different type of events that can be raised by the transport layer
    ''' </summary>
    Protected Enum TransportEvents
        ''' <summary>
        ''' The first four members have the same values, 0 to 3, as the matching CommunicationEvents
        ''' members, so either enum can be passed as the Integer event code.
        ''' </summary>
        ConnectionProcessComplete
        DisonnectionProcessComplete
        RequestToDisconnectCommunication
        ConnectionShutDown
    End Enum

    ''' <summary>
    ''' used for holding the errors that might occured
    ''' </summary>
    Protected Enum TransporterErrorsCodes

        ''' <summary>
        ''' For TE_ComPortNotExist (1) through TE_ConnectionAbortedByUser (16), adding
        ''' CE_TRANSPORTER_ERROR_CODES_START (12) gives the CommunicationErrorCodes member with the
        ''' same name. For example, 1 + 12 = 13 = CE_ComPortNotExist. TE_General (17) plus 12 gives
        ''' 29, which is CE_InternetDeviceOffline. Adding or moving a member in either list shifts
        ''' this correspondence.
        ''' </summary>
        TE_None

        ''' <summary>Selected COM port not exists</summary>
        TE_ComPortNotExist

        ''' <summary>Selected COM port already open</summary>
        TE_ComPortAlreadyOpen

        ''' <summary>Modem failed to init</summary>
        TE_ModemFailedToInit

        ''' <summary>Modem failaed connection due to no carriar</summary>
        TE_ModemConnectionFailedDueToNoCarriar

        ''' <summary>Modem not connected dut too line busy</summary>
        TE_ModemConnectionFailedDueToBusy

        ''' <summary>Modem failed to connect becaue no dial tone exist</summary>
        TE_ModemConnectionFailedDueToNoDialTone

        ''' <summary>Modem dialing failed and got not answer</summary>
        TE_ModemConnectionFailedDueToNoAnswer

        ''' <summary>Moden failed connection due to time out</summary>
        TE_ModemConnectionFailedDueToTimeout

        ''' <summary>Moden failed to hung up</summary>
        TE_ModemHungupFailed

        ''' <summary>The code of other error returned from the Modem Dll </summary>
        TE_ModemGeneralError

        ''' <summary>Access denied last to open the port</summary>
        TE_ModemPortAccessDenied


        ''' <summary>Failed to connect to the server due to time out</summary>
        TE_InternetTimeOut

        ''' <summary>Interrupt in connectio with the server</summary>
        TE_InternetSocketClose

        ''' <summary>There is other connection already exist, thus this one faild </summary>
        TE_InternetOtherConnectionExist

        ''' <summary>The setup parameters for connecting the device are not valid, for example is invalid phone number, or customer adrees</summary>
        TE_InvalidConnectionSetupParameters

        ''' <summary>Indictes that the process of connection abort by user</summary>
        TE_ConnectionAbortedByUser

        ''' <summary>Indicate general error</summary>
        TE_General
    End Enum

    ' hold the viedo\audio interface manual event 
    Protected m_objManualResetEvent As System.Threading.ManualResetEvent

    ' hold temp message received from the other side.
    Protected m_byteArrayInputBuffer As Byte()

    ''' Holds the transport events handlers requested
    Protected Structure ConsumersEventsHandlers

        ''' holds the type of requested event 
        Public EventRequested As TransportEvents

        ''' <summary>
        ''' Holds the consumer event handler 
        ''' </summary>
        Public EventsHandler As Action(Of Object)
    End Structure

    ''' <summary>
    ''' List hold all consumers that are waiting on events sent by the transport layer
    ''' </summary>
    Protected m_objConsumersEventsHandlers As New List(Of ConsumersEventsHandlers)

    ''' <summary>
    ''' Holds the logger path
    ''' </summary>
    Protected m_strLoggerPath As String

    ''' <summary>
    ''' Holds the communication error information
    ''' </summary>
    Protected m_enumErrorCode As TransporterErrorsCodes

    ''' <summary>
    ''' FIFI for holding received data
    ''' </summary>
    Protected m_objFifo As New Queue

    ''' <summary>
    ''' hold the time dise begining of connthe otion untile the comunication is established
    ''' </summary>
    Protected m_intWaitTimeForEstablishConnection As Integer = 1000 * 60 * 1.5


    ''' <summary>
    ''' One minute in milisecend
    ''' </summary>
    Public Const ONE_MINUTE As Integer = 60000

    ''' <summary>
    ''' Two minute in milisecend
    ''' </summary>
    Public Const TWO_MINUTE As Integer = 120000

    ''' <summary>
    ''' Three minute in milisecend
    ''' </summary>
    Public Const THREE_MINUTE As Integer = 180000

    ''' <summary>
    ''' Holds the transporter name
    ''' </summary>
    Protected m_strTransporterName As String

    ''' <summary>
    ''' Holds the header of the log file
    ''' </summary>
    Private m_strLogHeader As String

    ''' <summary>
    ''' used for connecting the communication process while setting all the connection
    ''' required parameters.
    ''' </summary>
    Public MustOverride Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000,
                                         Optional ByVal _PortName As String = "COM1",
                                         Optional ByVal _BaudRate As Integer = 9600,
                                         Optional ByVal _HandShake As IO.Ports.Handshake = IO.Ports.Handshake.None,
                                         Optional ByVal _PhoneNumber As String = "",
                                         Optional ByVal _IChipSerialNumber As String = "",
                                         Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024,
                                         Optional ByVal _InternetAccountName As String = "",
                                         Optional ByVal _InternetAccountPassword As String = "",
                                         Optional ByVal _ServerURL As String = "",
                                         Optional ByVal _ServerAccessPortNumber As Integer = -1,
                                         Optional ByVal isTouch As Boolean = False) As Boolean Implements ITransport.Connect

    ''' <summary>
    ''' used for disconnecting the communication process 
    ''' </summary>
    Public MustOverride Function Disconnect() As Boolean Implements ITransport.Disconnect

    ''' <summary>
    ''' Used for receiving data from the communication layer.
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function Receive(ByRef Data As Byte(), ByVal NumberOfBytesToRead As Integer) As Boolean _
        Implements ITransport.Receive

    ''' <summary>
    ''' Used for tsending data via the communication layer
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function Send(ByVal Data As Byte()) As Boolean Implements ITransport.Send

    ''' <summary>
    ''' Return indication how many bytes are stored in the inptu buffer
    ''' </summary>
    ''' <returns>number of byter in input buffer</returns>
    Public MustOverride Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean Implements ITransport.DoneReceiveMessage

    ''' <summary>
    ''' Doe we want this in the interface?
    ''' </summary>
    Public Overridable ReadOnly Property ConnectionStatus() As Integer Implements ITransport.ConnectionStatus
        Get
            ' The base reports 0, which is both PORT_OPEN and CONNECTED, until a subclass
            ' overrides it.
            Return CType(Port_Status.PORT_OPEN, Integer)
        End Get
    End Property

    Default Public Overridable ReadOnly Property PortStatus(ByVal PortName As String) As Integer Implements ITransport.PortStatus
        Get
            ' PortName is not consulted; the base reports 0 for any name.
            Dim status As Port_Status = Port_Status.PORT_OPEN
            Return CType(status, Integer)
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As Integer Implements ITransport.ErrorCode
        Get
            ' Returns the raw TE value, not a CommunicationErrorCodes value; TE_None is 0.
            Return m_enumErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Used for raising an transporter event.
    ''' </summary>
    ''' <param name="TransportEvent">hold the control event code.</param>
    ''' <param name="EventParam"></param>
    ''' <remarks></remarks>
    Protected Sub RaiseTransportEvent(ByVal TransportEvent As Integer,
                                          Optional ByVal EventParam1 As Boolean = True,
                                          Optional ByVal EventParam2 As Integer = 0,
                                          Optional ByVal eventParam3 As String = "",
                                          Optional ByVal Data As Object = Nothing)

        ' Handlers run synchronously, in registration order, on the raising thread. A handler that
        ' registers a subscription during this loop changes the list, and For Each then throws. An
        ' exception from any handler stops the remaining handlers and reaches the caller.
        For Each Consumer In m_objConsumersEventsHandlers

            ' CType does not range-check, so any Integer matches subscriptions registered with the
            ' same Integer. This includes 4, from CommunicationEvents.InvalidConnectionSetup.
            If Consumer.EventRequested = CType(TransportEvent, TransportEvents) Then

                ' A handler receives either the boxed Boolean EventParam1, which defaults to True,
                ' or Data, so it must check the type of its argument.
                If Data Is Nothing Then
                    Consumer.EventsHandler.Invoke(EventParam1)
                Else
                    Consumer.EventsHandler.Invoke(Data)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Port initlization is owned by the transporer, 
    ''' Optional parameter since at Serial ports
    ''' </summary>
    Protected Overridable Function OpenPort(Optional ByVal PortName As String = "", Optional ByVal BaudRate As Integer = Nothing) As Boolean
        ' The base reports success without opening anything; a BaudRate of Nothing arrives as 0.
        Return True
    End Function

    ''' <summary>
    ''' Clean the input and output layers
    ''' IChineModem.EmptyCommunicationLayers calls this method
    ''' </summary>
    Protected Overridable Sub EmptyPortBuffers()

    End Sub

    ''' <summary>
    ''' Done receiving message
    ''' </summary>
    Protected Overridable Function ReceiveExpectedByteComplete(ByVal ExpectedNumberOfByte As Integer) As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Receive data over transport layer, each transport roprietary
    ''' </summary>
    Protected Overridable Function ReceiveData(ByRef Data As Byte(), ByVal NumberOfBytesToRead As Integer) As Boolean

        ' The base leaves Data unchanged and reports success, so a transporter that reads must
        ' override this.
        Return True
    End Function

    ''' <summary>
    ''' Send data over transport layer, each transport propriatary
    ''' </summary>
    ''' <param name="Data"></param>
    Protected Overridable Function SendData(ByVal Data As Byte()) As Boolean

        Return True
    End Function

    Protected Function CurrentTimeInMilisecends() As Long

        ' Returns the current local time as a count of milliseconds, read from a single clock
        ' sample. The count does not restart at midnight, so intervals measured across it stay
        ' correct.
        Return Now.Ticks \ TimeSpan.TicksPerMillisecond

    End Function

    ''' <summary>
    ''' Initialise the log file
    ''' </summary>
    ''' <param name="PortName"></param>
    ''' <param name="BaudRate"></param>
    ''' <param name="IPAddress"></param>
    ''' <param name="IPPortNumber"></param>
    ''' <param name="TargetDevice"></param>
    Protected Sub StartLog(Optional ByVal PortName As String = "",
                           Optional ByVal BaudRate As Integer = Nothing,
                           Optional ByVal IPAddress As String = "",
                           Optional ByVal IPPortNumber As Integer = Nothing,
                           Optional ByVal TargetDevice As String = "")

        Dim LogHeader As String = New String("*"c, 86)
        ' Two lines of 86 asterisks open each session block.
        LogHeader = String.Format("{0}{1}{0}{1}", LogHeader, vbCrLf)

        Dim separator As String = New String("*"c, 12)

        Dim lineSeparator As String = New String("-"c, 45)

        ' The four lists are read by the same index, so each must keep ten entries; a shorter list
        ' throws ArgumentOutOfRangeException.
        Dim columLength1 As New List(Of Integer)(New Integer() {20, 20, 32, 74, 29, 29, 29, 29, 29, 29})

        Dim columLength2 As New List(Of Integer)(New Integer() {54, 54, 42, 0, 21, 21, 21, 21, 21, 21})

        Dim columLength3 As New List(Of Integer)(New Integer() {0, 0, 0, 0, 24, 24, 24, 24, 24, 24})

        Dim header1 As New List(Of String)(New String() {"START NEW RNP SESSION AT: " & Now.ToString, lineSeparator,
                               "Communication Details", "",
                              "CONNECTION TYPE:", "SELECTED PORT:",
                              "PORT BAUD RATE:", "TARGET DEVICE:", "IP:", "IP PORT:"})

        ' m_strTransporterName, IPAddress and TargetDevice must not be Nothing here, because
        ' calling Replace or ToString on Nothing throws. Every "[" and every "]," pair is removed,
        ' but a lone "]" stays. Numbers that were omitted print as 0.
        Dim header2 As New List(Of String)(New String() {"", "", "", "", m_strTransporterName.Replace("[", "").Replace("],", ""),
                               PortName, BaudRate.ToString, TargetDevice.ToString, IPAddress.ToString, CStr(IPPortNumber)})

        Dim logText As String = LogHeader

        'add header
        For i As Integer = 0 To columLength1.Count - 1

            ' Each row is the 12-star separator left-aligned in columLength1, then header1 padded
            ' to columLength2, header2 padded to columLength3, and the separator again. Row 4, for
            ' example, is 12 stars and 17 spaces, "CONNECTION TYPE:" padded to 21, the transporter
            ' name padded to 24, then 12 stars. Padding never truncates, so a longer value pushes
            ' the closing separator to the right.
            logText &= String.Format("{0,-" & columLength1(i) & "}{1,-" & columLength2(i) & "}{2,-" & columLength3(i) & "}{0}{3}", separator, header1(i), header2(i), vbCrLf)

        Next

        ' The header holds the latest session block, and it is written again after every rotation.
        m_strLogHeader = logText

        ' With IsHeader True, the block is written without the message-type and date prefix.
        Log(m_strLogHeader, True, True)

    End Sub

    Protected Sub Log(ByVal msg As String, Optional ByVal IsError As Boolean = True, Optional ByVal IsHeader As Boolean = False)

        ' Every failure in the size check, the rotation or the write is swallowed, so logging
        ' never raises an exception to the caller.
        Try

            ' The size check runs before each write, so the file can exceed 5,000,000 bytes by at
            ' most one message before it is cleared.
            If LoggerFileToBig() Then
                MoveLoggerFileToArchive()
            End If

            Dim header As String = "[INFO MSG] "
            Dim dateHeader As String = "[Date: " & My.Computer.Clock.LocalTime & "]"
            ' IsError defaults to True, so a call that omits it is tagged as an error.
            If IsError Then header = "[ERROR MSG] "
            If IsHeader = False Then
                ' No space separates the date bracket from the message, as in "[INFO MSG] [Date:
                ' ...]text".
                msg = header & dateHeader & msg
            End If
            ' Append mode creates the file when it is missing. The path is built by plain
            ' concatenation, so m_strLoggerPath must end with a separator. If it is Nothing, the
            ' bare file name is used, relative to the current directory.
            My.Computer.FileSystem.WriteAllText(m_strLoggerPath & "Transporter.log", msg & vbCrLf, True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Indication if the size of the logger record file is big
    ''' </summary>
    ''' <returns></returns>
    Private Function LoggerFileToBig() As Boolean

        ' A missing file counts as small, so the first write simply creates it.
        If My.Computer.FileSystem.FileExists(m_strLoggerPath & "Transporter.log") = False Then
            Return False
        Else
            Dim file As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(m_strLoggerPath & "Transporter.log")
            ' The threshold is 5,000,000 bytes; a file of exactly that size counts as too big.
            If file.Length < 5000000 Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Deletes the logger file and starts it again with the log header.
    ''' </summary>
    Private Function MoveLoggerFileToArchive() As Boolean

        Try
            ' The old file is deleted, not copied, so its contents are lost.
            My.Computer.FileSystem.DeleteFile(m_strLoggerPath & "Transporter.log")
            ' Log calls back into this method only when the file is large. The file was just
            ' deleted, so this nested call writes the header without recursing further.
            Log(m_strLogHeader, True, True)
            Return True
        Catch ex As Exception
            ' If deletion fails, Log goes on appending to the old file and tries to clear it again
            ' on the next write.
            Return False
        End Try
    End Function

    Public Overridable Sub ClosePort() Implements ITransport.ClosePort

    End Sub

    'get\return port name and baudrate to make sure the possible transporters are in use, for the serial transpoter masked
    Public Overridable Sub GetPropertiesOfPortInUse(ByRef PortName As String, ByRef PortBaudRate As Integer) Implements ITransport.GetPropertiesOfPortInUse

    End Sub

    '<summary>
    ' just at moden.....transport the code.......
    '<\summary>
    Public Overridable Function OutputBufferIsEmpty() As Boolean Implements ITransport.OutputBufferIsEmpty
        Return True
    End Function

    Public Overridable Function BytesToRead() As Integer Implements ITransport.BytesToRead
        ' The base reports no pending input; a transporter with a real port must override this.
        Return 0
    End Function

    Public Overridable Sub EmptyInputBuffer() Implements ITransport.EmptyInputBuffer

    End Sub

    Public Overridable Sub EmptyOutputBuffer() Implements ITransport.EmptyOutputBuffer

    End Sub

    Public Sub TransportEventsRegisterRequest(ByVal ConsumerEventHandler As System.Action(Of Object),
                                         ByVal RequestedEvent As Integer) Implements ITransport.TransportEventsRegisterRequest
        '' control events handler 
        Dim ConsumerHandler As New ConsumersEventsHandlers
        ' CType does not range-check, so an Integer with no named member is stored and matched as
        ' given.
        ConsumerHandler.EventRequested = CType(RequestedEvent, TransportEvents)
        ConsumerHandler.EventsHandler = ConsumerEventHandler
        If EventHandlerExist(ConsumerHandler) = False Then

            m_objConsumersEventsHandlers.Add(ConsumerHandler)

        End If
    End Sub

    ''' <summary>
    ''' True when the same handler is already registered for the same event, so that it is not
    ''' added twice.
    ''' </summary>
    Private Function EventHandlerExist(ByVal ConsumerHandler As ConsumersEventsHandlers) As Boolean
        Return m_objConsumersEventsHandlers.Exists(Function(item) item.EventRequested = ConsumerHandler.EventRequested AndAlso [Delegate].Equals(item.EventsHandler, ConsumerHandler.EventsHandler))
    End Function
End Class
