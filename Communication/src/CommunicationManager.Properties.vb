Option Explicit On
Imports system.io.ports
Imports galnenix

Partial Public Class CommunicationManager
    ''' <summary>
    ''' Gets the communication error object which suited to the specific transporter device, 
    ''' Or gets the communication general error if exists after the connect methods is called,
    ''' Not use that property for reading the communication error when error event is thrown.
    ''' </summary>
    ''' <value></value>
    ''' <returns>communication error info object</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommunicationError() As CommunicarionErrorInfo
        Get
            ' Replaced with a new object at each Connect and whenever SetError receives an error
            ' code, so a reference held from earlier keeps its old values.
            Return m_objCommunicationError
        End Get
    End Property

    Public ReadOnly Property MessageAssembly As Object
        Get
            ' Nothing until the communication components are first built; replaced each time they
            ' are built again.
            Return m_objMessageAssembly
        End Get
    End Property
    ''' <summary>
    ''' Set the demo mode when instance of communcation manager start run communicartion without
    ''' physical hardware device connect to
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property SetDemoMode() As Boolean
        Set(ByVal value As Boolean)
            ' Read only when the message assembly is created, so set it before the constructor's
            ' components or a first Connect build one; an existing assembly keeps its mode.
            m_boolDemoMode = value
        End Set
    End Property


    ''' <summary>
    ''' Sets/Gets the block size of data packet which send from protocol layer to transport layer,
    ''' Use setter for replace the default block size which established on start communication process
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProtocolBlockSize() As Integer
        Get
            ' Read when the protocol and message assembly are created; those already created keep
            ' the size they were given.
            Return m_intProtocolBlockSize
        End Get
        Set(ByVal value As Integer)
            m_intProtocolBlockSize = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/Gets communcation device type. This property value will be update internally to 
    ''' the last type that was requested for connection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConnectionType() As TransportersType
        Get
            Return m_enumTransporter
        End Get
        Set(ByVal value As TransportersType)
            ' Does not recreate the transporter; the new type is used the next time components are
            ' built, and also picks the delay array entry.
            m_enumTransporter = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the status of the physical communication port. If the port exists and available for communication
    ''' the status will be Opened, if the port not exists the status will be nonexistent. if the port for some reason
    ''' not available for communication the status will be close, otherwise; indicate unknown error.
    ''' </summary>
    ''' <param name="PortName"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PortStatus(Optional ByVal PortName As String = "") As Integer
        Get
            ' Returns 1 whenever no transporter exists, without looking at the port; otherwise the
            ' transporter's default property is read with the given name.
            If m_objTransporter Is Nothing Then Return 1 Else Return m_objTransporter(PortName)
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the active physical communication port in use
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PortInUse() As String
        Get
            ' Set by Connect before the transporter connects, so it shows the requested port even
            ' while connecting; cleared only after a successful disconnection.
            Return m_strPortInUse
        End Get
    End Property

    ''' <summary>
    ''' Gets the baud rate of the active physical communication port in use
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PortInUseBaudRate() As Integer
        Get
            Return m_intPortInUseBaudRate
        End Get
    End Property

    ''' <summary>
    ''' Sets/Gets the speed, in bits per second, for the active physical communication port
    ''' in use, use the setter for changing transporter baud rate for external transporter
    ''' 
    '''For the external transporters like modem, or wi-fi adapters that work with physical 
    ''' serial ports, use communication port that could be set up 
    '''to the maximum baud rate that communication port could manage, and this property 
    ''' will be use for set the baud rate / speed for the data transfer between the transporter 
    ''' and the communication port
    ''' 
    ''' The value of this property should be identical to the value of the baud rate setting
    ''' for the external transportation modem.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransporterBaudrate() As Integer
        Get
            ' Overwritten with the requested baud rate by the constructor and by a Connect that
            ' creates the transporter.
            Return m_intTransporterBaudrate
        End Get
        Set(ByVal value As Integer)
            m_intTransporterBaudrate = value
        End Set
    End Property


    ''' <summary>
    ''' Gets/Sets a string the specifies communication transporter default transporter time
    ''' to get ready for communication
    ''' 
    '''This value is specific to each transporter type under the same communication channel,
    '''
    '''communication media default delay time to send the firs byte after the controller
    '''established connection.
    '''the communication application use this value for set time delay for begin sending data 
    ''' after the communication component established the communication with the controller
    ''' 
    '''for similar communication media should no be different.
    '''
    '''for cellular media the value should be high while the value for network adapters
    ''' should be lower and every one of them should be unique for each media.
    ''' 
    '''default value for serial media is 0 or as little as possible value while the values
    '''for the rest of the types should be under the communication applications control,
    '''so the communication application should set and maintain that values for optimal
    '''performance.
    '''</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransporterDelayTime(ByVal TransporterDeviceType As TransportersType) As Integer
        Get
            ' Indexes the six-entry delay array by the enum value; a type whose value is outside 0
            ' to 5 throws IndexOutOfRangeException.
            Return m_arrayIntDefaultTransporterDelayTime(TransporterDeviceType)
        End Get
        Set(ByVal value As Integer)
            m_arrayIntDefaultTransporterDelayTime(TransporterDeviceType) = value
        End Set
    End Property


    ''' <summary>
    ''' Gets/Sets the handshaking protocol for serial data transmission, use thoes values
    '''  when the transporter is serial communication media
    ''' 
    '''Use the setter to replace the default parameter for connection with the controller
    '''before the physical communication port, get ready for communication.
    ''' </summary>
    ''' <value>handshake protocol value</value>
    ''' <returns>handshake protocol value</returns>
    ''' <remarks></remarks>
    Public Property TransporterHandshake() As Handshake
        Get
            ' Overwritten by the constructor and by a Connect that creates the transporter;
            ' Connect sends its own handshake argument to the transporter.
            Return m_enumTransporterHandshake
        End Get
        Set(ByVal value As Handshake)
            m_enumTransporterHandshake = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/Gets the status of the communication session with the connected controller.
    ''' you could use the setter for changing the status of the connection before 
    ''' disconnect from the controller or if the connection to the controller lost
    ''' 
    ''' The property Send by communication drivers.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ConnectionStatus() As Integer
        Get
            Return m_intConnectionStatus
        End Get
        Set(ByVal value As Integer)
            ' Holds BaseTransport.Connection_Status values; the internal connect and disconnect
            ' handlers overwrite it when the transporter reports completion.
            m_intConnectionStatus = value
        End Set
    End Property

End Class
