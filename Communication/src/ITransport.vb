''' <summary>
''' Interface definitions of communication layer
'''  
''' </summary>
Public Interface ITransport

    ''' <summary>
    ''' Used for connectin the transporter and setting all the required parameter
    ''' Returns True if connected successfuly, otherwise False.
    ''' </summary>
    Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000,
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
                     Optional ByVal isTouch As Boolean = False) As Boolean

    ''' <summary>
    ''' Used for disconnecting and complete the sesion
    ''' Returns True if disconnected successfuly, otherwise False.
    ''' </summary>
    Function Disconnect() As Boolean


    ''' <summary>
    ''' Used for sending data via the communication layer.
    ''' Returns True if sent, otherewise False.
    ''' </summary>
    Function Send(ByVal Data As Byte()) As Boolean

    ''' <summary>
    ''' Used for receiving data from the communication layer.
    ''' </summary>
    ''' <returns></returns>
    Function Receive(ByRef Data As Byte(), ByVal NumberOfBytesToRead As Integer) As Boolean

    ''' <summary>
    ''' Return indication how many bytes are stored in the inptu buffer
    ''' </summary>
    ''' <returns>number of byter in input buffer</returns>
    Function BytesToRead() As Integer

    ''' <summary>
    ''' Return inidication there is no any data pending to be transporter on the output buffer
    ''' </summary>
    ''' <returns>true if nothing at the output buffer</returns>
    Function OutputBufferIsEmpty() As Boolean

    ''' <summary>
    ''' Empty input buffer
    ''' </summary>
    Sub EmptyInputBuffer()

    ''' <summary>
    ''' Empty output buffer
    ''' </summary>
    Sub EmptyOutputBuffer()

    ''' <summary>
    ''' Indicat\connection status...connected, disconnected
    ''' </summary>
    ReadOnly Property ConnectionStatus() As Integer

    ''' <summary>
    ''' Indicate which port is openp
    ''' </summary>
    ''' <param name="PortName"></param>
    ''' <param name="PortBaudRate"></param>
    Sub GetPropertiesOfPortInUse(ByRef PortName As String, ByRef PortBaudRate As Integer)

    ''' <summary>
    ''' BaseTransport leaves this abstract, so every concrete transporter must implement it.
    ''' </summary>
    Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean

    ''' <summary>
    ''' Used for enabling user of subscription to events.
    ''' </summary>
    ''' <param name="RequestedEvent">hold the event flag.</param>
    ''' <param name="ConsumerEventHandler">hold the event handler. function to handle the spasific event</param>
    ''' <remarks></remarks>
    Sub TransportEventsRegisterRequest(ByVal ConsumerEventHandler As System.Action(Of Object),
                                       ByVal RequestedEvent As Integer)

    ''' <summary>
    ''' This is an Integer rather than CommunicationErrorCodes. BaseTransport returns its
    ''' TransporterErrorsCodes value here, where TE_ComPortNotExist is 1, while CE_ComPortNotExist
    ''' is 13. Comparing the result directly against CommunicationErrorCodes therefore matches a
    ''' different member.
    ''' </summary>
    ReadOnly Property ErrorCode() As Integer

    ''' <summary>The port's Port_Status value; CommunicationManager.PortStatus reads it as the default property.</summary>
    Default ReadOnly Property PortStatus(ByVal PortName As String) As Integer

    ''' <summary>
    ''' Close the transporter port
    ''' </summary>
    Sub ClosePort()

End Interface
