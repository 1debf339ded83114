Imports galnenix
Imports dalnomex
Imports system.xml.linq
Imports System.IO.Ports


Partial Public Class CommunicationManager

#Region "Constructors"
    ''' <summary>
    ''' Class constructor, basic constructor of communication manager
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Class constructor, establishes the transporter, protocol and message assembly components
    ''' and registers the consumer's event handlers
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal _Protocol As Protocols, ByVal _TransporterType As TransportersType, ByVal _TransporterDelayTime As Integer, _
                   ByVal _ConnectionComplete As Action(Of Object), ByVal _ConnectionShutdown As Action(Of Object), ByVal _DisconnectionComplete As Action(Of Object), _
                   ByVal _objExternalEventManager As clsEventsManager, ByVal _LoggerPath As String, _
                   ByVal _ProtocolInboxFolder As String, ByVal _ProtocolOutboxFolder As String, _
                   ByVal _ProtocolCompleteFolder As String, ByVal _ProtocolErrorFolder As String, _
                   ByRef CommunicationErrorCode As CommunicationErrorCodes, Optional ByVal _LoggerObject As Object = Nothing, _
                   Optional ByVal _ProtocolBlockSize As Integer = 255, Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, _
                   Optional ByVal _PortName As String = "COM1", Optional ByVal _BaudRate As Integer = 9600, _
                   Optional ByVal _HandShake As Handshake = Handshake.None, Optional ByVal _IChipSerialNumber As String = "", _
                   Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, Optional ByVal _InternetAccountName As String = "", _
                   Optional ByVal _InternetAccountPassword As String = "", Optional ByVal _ServerURL As String = "", _
                   Optional ByVal _ServerAccessPortNumber As Integer = -1, Optional ByVal _IsTouch As Boolean = False)

        m_enumRequestedProtocol = _Protocol
        m_boolIsTouch = _IsTouch
        ' The parameterless constructor does not create the factory.
        m_objTansporterFactory = New TransporterFactory
        m_LoggerPath = _LoggerPath
        m_enumTransporter = _TransporterType
        m_objExternalEventManager = _objExternalEventManager
        m_intProtocolBlockSize = _ProtocolBlockSize
        ' Stores the delay only at the index of the chosen transport type; the other entries keep
        ' their defaults.
        m_arrayIntDefaultTransporterDelayTime(m_enumTransporter) = _TransporterDelayTime

        m_strProtocolInboxFolder = _ProtocolInboxFolder
        m_strProtocolOutboxFolder = _ProtocolOutboxFolder
        m_strProtocolCompleteFolder = _ProtocolCompleteFolder
        m_strProtocolErrorFolder = _ProtocolErrorFolder

        'set transporter members
        InitTransporterRelatedMembers(_WaitTimeForEstablishConnection, _PortName, _BaudRate, _HandShake, _
                                      _IChipSerialNumber, _TCPClientReceiveBufferSize, _InternetAccountName, _InternetAccountPassword, _
                                      _ServerURL, _ServerAccessPortNumber)

        'register the internal and the consumer's event handlers
        AddCommunicationAction(AddressOf ConnectionComplete, CommunicationEvents.ConnectionProcessComplete)
        ' Each internal handler is added before the consumer's for the same event, so it comes
        ' first in the list that is later registered with the transporter. The Boolean handlers
        ' are wrapped as Action(Of Object), so the Object argument is converted to Boolean when
        ' invoked.
        AddCommunicationAction(_ConnectionComplete, CommunicationEvents.ConnectionProcessComplete)
        AddCommunicationAction(AddressOf DisconnectionComplete, CommunicationEvents.DisonnectionProcessComplete)
        AddCommunicationAction(_DisconnectionComplete, CommunicationEvents.DisonnectionProcessComplete)
        AddCommunicationAction(AddressOf ConnectionShutdown, CommunicationEvents.ConnectionShutDown)
        AddCommunicationAction(_ConnectionShutdown, CommunicationEvents.ConnectionShutDown)

        ' Errors raised in here are not recorded, because m_boolInitObject is still True until the
        ' end of this constructor.
        EstablishCommunicationComponents()

        ' Reports the outcome to the caller through the ByRef argument.
        CommunicationErrorCode = m_objCommunicationError.ErrorCode
        ' From here on SetError stores and raises errors. Objects made with the parameterless
        ' constructor never clear this flag, so SetError does nothing for them.
        m_boolInitObject = False
    End Sub
#End Region

    ''' <summary>
    ''' Initialize the transporter related members object
    ''' </summary>
    ''' <param name="_WaitTimeForEstablishConnection">timeout for connect process</param>
    ''' <param name="_PortName">name of serial port to use against the serial transporter</param>
    ''' <param name="_BaudRate">baud rate for the specified serial port</param>
    ''' <param name="_HandShake">handshake type for the serial port transmission method: Xon/Xoff hardware</param>
    ''' <remarks></remarks>
    Private Sub InitTransporterRelatedMembers(ByVal _WaitTimeForEstablishConnection As Integer, ByVal _PortName As String, ByVal _BaudRate As Integer, _
                                              ByVal _HandShake As Handshake, ByVal _IChipSerialNumber As String, ByVal _TCPClientReceiveBufferSize As Integer, _
                                              ByVal _InternetAccountName As String, ByVal _InternetAccountPassword As String, ByVal _ServerURL As String)

        ' This overload leaves the server access port number unchanged.
        m_intTransporterBaudrate = _BaudRate
        m_enumTransporterHandshake = _HandShake
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection

        m_strRequestedPort = _PortName
        m_intRequestedPortBaudRate = _BaudRate

        m_strIChipSerialNumber = _IChipSerialNumber
        m_strTCPClientReceiveBufferSize = _TCPClientReceiveBufferSize
        m_strInternetAccountName = _InternetAccountName
        m_strInternetAccountPassword = _InternetAccountPassword
        m_strServerURL = _ServerURL


    End Sub

    ''' <summary>
    ''' Initialize the transporter related members object
    ''' </summary>
    ''' <param name="_WaitTimeForEstablishConnection">timeout for connect process</param>
    ''' <param name="_PortName">name of serial port to use against the serial transporter</param>
    ''' <param name="_BaudRate">baud rate for the specified serial port</param>
    ''' <param name="_HandShake">handshake type for the serial port transmission method: Xon/Xoff hardware</param>
    ''' <remarks></remarks>
    Private Sub InitTransporterRelatedMembers(ByVal _WaitTimeForEstablishConnection As Integer, ByVal _PortName As String, ByVal _BaudRate As Integer, _
                                              ByVal _HandShake As Handshake, ByVal _IChipSerialNumber As String, ByVal _TCPClientReceiveBufferSize As Integer, _
                                              ByVal _InternetAccountName As String, ByVal _InternetAccountPassword As String, ByVal _ServerURL As String, _
                                              ByVal _ServerAccessPortNumber As Integer)

        ' The same baud rate is stored both as the transporter rate and as the requested port
        ' rate.
        m_intTransporterBaudrate = _BaudRate
        m_enumTransporterHandshake = _HandShake
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection

        m_strRequestedPort = _PortName
        m_intRequestedPortBaudRate = _BaudRate

        m_strIChipSerialNumber = _IChipSerialNumber
        m_strTCPClientReceiveBufferSize = _TCPClientReceiveBufferSize
        m_strInternetAccountName = _InternetAccountName
        m_strInternetAccountPassword = _InternetAccountPassword
        m_strServerURL = _ServerURL
        m_intServerAccessPortNumber = _ServerAccessPortNumber


    End Sub

    ''' <summary>
    ''' add communication action object and add it to collection
    ''' 
    ''' The communication action objects used by the communicatin manager for 
    ''' call for the relevant event handlers when the consumer call for the
    ''' connection process
    ''' </summary>
    ''' <param name="_Action">which the method to call when the event called</param>
    ''' <param name="_Event">The event action handlers</param>
    ''' <remarks></remarks>
    Private Sub AddCommunicationAction(ByVal _Action As Action(Of Object), ByVal _Event As CommunicationEvents)

        ' Actions are kept in insertion order. Registering all of them later follows this order,
        ' and adding the same pair twice stores it twice.
        Dim Item = New CommunicationAction
        Item.CommincationEvent = _Event
        Item.EventAction = _Action

        m_listObjActions.Add(Item)

        'reset item structure
        Item = Nothing
    End Sub

    ''' <summary>
    ''' Establish external transporter and protocol objects, register to transporter events,
    ''' and initiate transmitter state machine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EstablishCommunicationComponents()

        'create serial transport
        CreateTransportDevice(m_strRequestedPort, m_intRequestedPortBaudRate, m_enumTransporterHandshake, m_strIChipSerialNumber, m_strTCPClientReceiveBufferSize, m_strInternetAccountName, m_strInternetAccountPassword, m_strServerURL, m_intServerAccessPortNumber)
        ' Stops before handler registration, protocol and message assembly creation when building
        ' the transporter recorded an error.
        If ErrorOnEstablishingConnection() = True Then Exit Sub
        'register to transport events

        If NoErrorOccur() Then
            ' RequestedAction is left as Nothing, so every stored action is registered with its
            ' own event and RequestEvent is ignored.
            RegisterClientCommunicationEventsHandlers(, CommunicationEvents.ConnectionProcessComplete)

        End If

        'create protocol
        If NoErrorOccur() Then
            ' Builds the protocol on top of the transporter just created, so it must come after
            ' transport creation.
            CreateProtocol(m_enumRequestedProtocol, m_LoggerPath, m_intProtocolBlockSize, m_strRequestedPort, m_intRequestedPortBaudRate)
        End If


        If NoErrorOccur() Then
            ' The message assembly wraps the protocol object, so it is created only after the
            ' protocol.
            CreateMessageAssembly()
        End If

        If NoErrorOccur() Then
            ' When the assembly stops its read/write process, the transporter is disconnected.
            ' Each new assembly gets its own subscription.
            AddHandler m_objMessageAssembly.ReadWritePrecessStoped, AddressOf DisconnectConnection
        End If
    End Sub
    ''' <summary>
    ''' This method used for release the unused device after changing the requested device.
    ''' 
    ''' do not make any check in that method like connection status
    ''' because that method only release the device which replace with another one (depend on the logic thet used).
    ''' before release the object must be unregister it from transporter
    ''' 
    ''' </summary>
    ''' <param name="_PortName"></param>
    ''' <param name="_BaudRate"></param>
    ''' <param name="_HandShake"></param>
    ''' <param name="_IChipSerialNumber"></param>
    ''' <param name="_TCPClientReceiveBufferSize"></param>
    ''' <param name="_InternetAccountName"></param>
    ''' <param name="_InternetAccountPassword"></param>
    ''' <param name="_ServerURL"></param>
    ''' <remarks></remarks>
    Private Sub CreateTransportDevice(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _HandShake As Handshake, _
                                      ByVal _IChipSerialNumber As String, ByVal _TCPClientReceiveBufferSize As Integer, _
                                      ByVal _InternetAccountName As String, ByVal _InternetAccountPassword As String, ByVal _ServerURL As String, ByVal _ServerAccessPortNumber As Integer)
        ' Only Serial creates a transporter. Any other type leaves m_objTransporter as it was and
        ' records no error.
        Try

            'create transporter
            Select Case m_enumTransporter
                Case TransportersType.Serial

                    CreateSerialTransporter(_PortName, _BaudRate)

            End Select
        Catch ex As Exception
            SetError("CommunicationManager", "CreateTransportDevice", CommunicationErrorCodes.CE_CreatingTransporter, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the protocol object which is requested
    ''' </summary>
    ''' <param name="_Protocol"></param>
    ''' <param name="_LoggerPath"></param>
    ''' <param name="_ProtocolBlockSize"></param>
    ''' <remarks></remarks>
    Private Sub CreateProtocol(ByVal _Protocol As Protocols, ByVal _LoggerPath As String, ByVal _ProtocolBlockSize As Integer, ByVal _PortName As String, ByVal _BaudRate As Integer)
        Try
            ' A changed protocol type or a missing object clears the current one. Protocol values
            ' with no case below then leave it Nothing.
            If m_enumRequestedProtocol <> _Protocol Or m_objProtocol Is Nothing Then
                m_enumRequestedProtocol = _Protocol
                m_objProtocol = Nothing
            End If

            Select Case _Protocol
                ' This protocol is always recreated, whether or not an object exists.
                Case Protocols.GalneNix
                    If Not m_objProtocol Is Nothing Then m_objProtocol = Nothing
                    m_objProtocol = New clsRNP(_ProtocolBlockSize, m_objTransporter, m_arrayIntDefaultTransporterDelayTime(m_enumTransporter), m_enumTransporter.ToString, _PortName, _BaudRate, _LoggerPath, True, m_boolIsTouch)
                Case Protocols.VelvonoNetMultiPortAdapter
                    ' Both multiport adapters read the delay at index 1, whatever the transport
                    ' type. They differ only in the Boolean argument, which is True for the XML
                    ' variant.
                    m_objProtocol = New RN_MultiCommPortAdapter.VelvonoNetAPI(m_arrayIntDefaultTransporterDelayTime(1), m_strProtocolInboxFolder, m_strProtocolOutboxFolder, _
                                                                            m_strProtocolCompleteFolder, m_strProtocolErrorFolder, _BaudRate, 5, _LoggerPath, False, "")
                Case Protocols.VelvonoNetXMLMultiPortAdapter
                    m_objProtocol = New RN_MultiCommPortAdapter.VelvonoNetAPI(m_arrayIntDefaultTransporterDelayTime(1), m_strProtocolInboxFolder, m_strProtocolOutboxFolder, _
                                                                            m_strProtocolCompleteFolder, m_strProtocolErrorFolder, _BaudRate, 5, _LoggerPath, True, "")
            End Select
        Catch ex As Exception
            SetError("CreateProtocol", "CreateProtocol", CommunicationErrorCodes.CE_CreatingProtocol, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' this method CreateMessageAssembly
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateMessageAssembly()

        ' Disposes the previous assembly before replacing it, so its resources are released and
        ' not left to the old reference.
        If Not m_objMessageAssembly Is Nothing Then
            m_objMessageAssembly.Dispose()
            m_objMessageAssembly = Nothing
        End If
        m_objMessageAssembly = New MessageAssembly(m_objProtocol, m_intProtocolBlockSize, m_objExternalEventManager, m_boolDemoMode)

    End Sub

    ''' <summary>
    ''' Build the communicarion error object and send the error even to the
    ''' external errors manager ()
    ''' </summary>
    ''' <param name="_ModuleName"></param>
    ''' <param name="_FunctionName"></param>
    ''' <param name="_CommunicationErrorInfo"></param>
    ''' <param name="_ErrorDiscription"></param>
    ''' <remarks></remarks>
    Private Sub SetError(ByVal _ModuleName As String, ByVal _FunctionName As String, ByVal _CommunicationErrorInfo As Object, Optional ByVal _ErrorDiscription As String = "")

        ' While the constructor runs, or for objects made without arguments, errors are neither
        ' stored nor raised.
        If m_boolInitObject = True Then Exit Sub

        ' Callers pass either a CommunicarionErrorInfo, which is stored as is, or a
        ' CommunicationErrorCodes value. Nothing would throw at GetType.
        If _CommunicationErrorInfo.GetType.Name = "CommunicarionErrorInfo" Then
            m_objCommunicationError = CType(_CommunicationErrorInfo, CommunicarionErrorInfo)
        Else
            m_objCommunicationError = New CommunicarionErrorInfo("CommunicationManager")
            m_objCommunicationError.ErrorCode = CType(_CommunicationErrorInfo, CommunicationErrorCodes)
            m_objCommunicationError.ErrorDescription = _ErrorDiscription
            m_objCommunicationError.FunctionName = _FunctionName
            m_objCommunicationError.ModuleName = _ModuleName
            ' Stamps the transport type current at the moment of the error.
            m_objCommunicationError.ConnectionType = m_enumTransporter

        End If

        ' Every recorded error is forwarded as an ERR event, so consumers learn of failures here
        ' rather than from exceptions.
        m_objExternalEventManager.Raise_Event(clsEventsManager.Events.ConnectionFailor, m_objCommunicationError)

    End Sub

    ''' <summary>
    ''' Check if error been detected
    ''' </summary>
    ''' <returns>Return TRue or false</returns>
    ''' <remarks></remarks>
    Private Function NoErrorOccur() As Boolean
        If m_objCommunicationError.ErrorCode = CommunicationErrorCodes.CE_None Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Check if the comunication establish succeed
    ''' </summary>
    ''' <returns>True if error occure on establishing communication else False, used for validate the status of the commucation manager</returns>
    ''' <remarks>the check made by error code compare to "NoError" which indicate that no error detected and communication establish succeed</remarks>
    Private Function ErrorOnEstablishingConnection() As Boolean
        If NoErrorOccur() Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Handles the Communication stop process event, stop the communication process because the Protocol state error detected
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisconnectConnection()
        ' Called from the message assembly's stop event, possibly when no transporter was created.
        If m_objTransporter Is Nothing Then Exit Sub
        m_objTransporter.Disconnect()
    End Sub
    ''' <summary>
    ''' The call back method for the OnShutDown event of the transport layer.
    ''' 
    '''This method triggered when the protocol process got cancel request and
    '''the transporter get connection shutdown. 
    ''' 
    '''this event actually means that the port or device invoke 
    ''' that already removed or last port/device operation failed.
    '''
    ''' </summary>
    ''' <param name="ShutdownData"></param>
    ''' <remarks></remarks>
    Private Sub ConnectionShutdown(ByVal ShutdownData As Object)
        ' The transporter's code is shifted into the communication range before the protocol is
        ' aborted, so the error is in place when the abort runs.
        m_objCommunicationError.ErrorCode = SetTransporterError()

        ' The protocol is held as Object, so this call is late bound and fails at run time if the
        ' member is absent.
        m_objProtocol.AbortProtoclProcess()

    End Sub
    ''' <summary>
    ''' The call back method for the OnShutDown event of the transport
    ''' layer. This method called when the transporter has been disconnected from
    ''' his host site because an error occur or became decoupled from
    ''' his interface
    ''' </summary>
    ''' <param name="DisconnectSucceed"></param>
    ''' <remarks></remarks>
    Private Sub DisconnectionComplete(ByVal DisconnectSucceed As Boolean)

        ' A failed disconnection leaves status, port name and baud rate as they were.
        If DisconnectSucceed = True Then
            m_intConnectionStatus = BaseTransport.Connection_Status.DISCONNECTED
            m_strPortInUse = ""
            m_intPortInUseBaudRate = 0

            m_objProtocol.AbortProtoclProcess()

        End If
    End Sub
    ''' <summary>
    ''' The call back method for the OnShutDown event of the transport
    ''' layer. This method called when the transporter is done with 
    ''' the connect communication components process, or the transporter was
    ''' unable to complete the connection establish process and the
    ''' connection state is UNCONNECTED.
    ''' </summary>
    ''' <param name="ConnectSucceed"></param>
    ''' <remarks></remarks>
    Private Sub ConnectionComplete(ByVal ConnectSucceed As Boolean)
        ' A failed connection marks the session disconnected and records the transporter error;
        ' the protocol and message assembly are not resumed.
        If ConnectSucceed = False Then

            m_intConnectionStatus = BaseTransport.Connection_Status.DISCONNECTED
            m_objCommunicationError.ErrorCode = SetTransporterError()

        Else
            m_intConnectionStatus = BaseTransport.Connection_Status.CONNECTED
            ' Only the VelvonoNet protocol is resumed here. The message assembly is resumed for
            ' every protocol.
            If m_enumRequestedProtocol = Protocols.GalneNix Then
                m_objProtocol.ResumeProtoclProcess()
            End If

            m_objMessageAssembly.ResumeCommunication()

        End If

    End Sub
    ''' <summary>
    ''' Set the error number according to the error number range of the transporter
    ''' 
    '''This action required because each transporter type start is own error number,
    '''the transporter error code is shifted into the communication error codes range.
    ''' </summary>
    ''' <returns>the error code of the communication drivers collection</returns>
    ''' <remarks></remarks>
    Private Function SetTransporterError() As CommunicationErrorCodes

        ' Adds 12 to the transporter's own code, for example transporter code 3 becomes 15.
        ' Requires an existing transporter.
        Return CType(m_objTransporter.ErrorCode + 12, CommunicationErrorCodes)
    End Function

    'create transport object

#Region "Transporter"

#Region "seriaL"
    ''' <summary>
    ''' Use the transporter factory for create and object of serial transporter based on the parameters which requested
    ''' by the user.
    ''' 
    ''' After creating the serial transporter object the serial transporter object should register to
    ''' the nesssary events handlers, so the transporter could transfer the events to the relevant methods
    ''' 
    ''' In case of error for create serial transporter the error will send to error manager
    ''' </summary>
    ''' <param name="_PortName">The requested port name to use</param>
    ''' <param name="_BaudRate">The requested baud rate o use</param>
    ''' <remarks></remarks>
    Private Sub CreateSerialTransporter(ByVal _PortName As String, ByVal _BaudRate As Integer)

        Try
            ' The factory may return Nothing without throwing, which is recorded as the same
            ' creation error.
            m_objTransporter = m_objTansporterFactory.CreateSerial(_PortName, _BaudRate, m_LoggerPath)


            If m_objTransporter Is Nothing Then
                SetError("CommunicationManager", "CreateSerialTransporter", CommunicationErrorCodes.CE_CreatingSerialDevice)
            End If

        Catch ex As Exception
            SetError("CommunicationManager", "CreateSerialTransporter", CommunicationErrorCodes.CE_CreatingSerialDevice, ex.ToString)
        End Try

    End Sub


#End Region

#End Region

#Region "Methods for communicate with external transporters"
    ''' <summary>
    ''' Establish the communication with the controller 
    ''' 
    ''' Initiate the transport layer for data transfer communication with 
    ''' the controller and the raise error event if some thing is wrong
    ''' in that process
    ''' </summary>
    ''' <param name="_WaitTimeForEstablishConnection"></param>
    ''' <param name="_PortName"></param>
    ''' <param name="_BaudRate"></param>
    ''' <param name="_HandShake"></param>
    ''' <param name="_PhoneNumber"></param>
    ''' <param name="_IChipSerialNumber"></param>
    ''' <param name="_TCPClientReceiveBufferSize"></param>
    ''' <param name="_InternetAccountName"></param>
    ''' <param name="_InternetAccountPassword"></param>
    ''' <param name="_ServerURL"></param>
    ''' <param name="_OutputConnectFailMessage"></param>
    ''' <param name="_ServerAccessPortNumber"></param>
    ''' <param name="isTouch"></param>
    ''' <remarks></remarks>
    Public Sub Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, Optional ByVal _PortName As String = "COM1", _
                       Optional ByVal _BaudRate As Integer = 9600, Optional ByVal _HandShake As Handshake = Handshake.None, _
                       Optional ByVal _PhoneNumber As String = "", Optional ByVal _IChipSerialNumber As String = "", _
                       Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, Optional ByVal _InternetAccountName As String = "", _
                       Optional ByVal _InternetAccountPassword As String = "", Optional ByVal _ServerURL As String = "", _
                       Optional ByVal _OutputConnectFailMessage As String = "", Optional ByVal _ServerAccessPortNumber As Integer = -1, _
                       Optional ByVal isTouch As Boolean = False)


        Try
            ' Discards any error from an earlier attempt, so the checks below see only errors from
            ' this call.
            m_objCommunicationError = New CommunicarionErrorInfo("CommunicationManager")

            'create transporter related members
            If m_objTransporter Is Nothing Then

                'set transporter members
                InitTransporterRelatedMembers(_WaitTimeForEstablishConnection, _PortName, _BaudRate, _HandShake, _
                                          _IChipSerialNumber, _TCPClientReceiveBufferSize, _InternetAccountName, _InternetAccountPassword, _
                                          _ServerURL, _ServerAccessPortNumber)

                EstablishCommunicationComponents()

            ElseIf m_enumRequestedProtocol = Protocols.VelvonoNetMultiPortAdapter Then 'new way for sending commands to external client
                ' With the multiport adapter the transport is not used again. Every
                ' ConnectionProcessComplete action, internal and consumer, is invoked directly
                ' with True, and port information is not updated.
                For Each action In m_listObjActions
                    If action.CommincationEvent = CommunicationEvents.ConnectionProcessComplete Then action.EventAction.Invoke(True)
                Next
                Exit Sub
            End If

            'connect
            If NoErrorOccur() Then
                ' Port and baud rate are recorded before the transporter connects, not when
                ' connection completes.
                m_strPortInUse = _PortName
                m_intPortInUseBaudRate = _BaudRate
                m_objTransporter.Connect(_WaitTimeForEstablishConnection, _PortName, _BaudRate, _HandShake, _PhoneNumber, _IChipSerialNumber, _TCPClientReceiveBufferSize, _InternetAccountName, _InternetAccountPassword, _ServerURL, _ServerAccessPortNumber, isTouch)
            End If

        Catch ex As Exception
            SetError("CommunicationManager", "Connect", CommunicationErrorCodes.CE_General, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Closes the comm port and disconnect from second device.
    ''' The existing connection will break but the comm port will not be closed and disposed.
    ''' 
    ''' The disconnection event will throw by the transporter after the connection break
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Disconnect()

        ' Only raises the Disconnect event on the external manager; the transporter is not called
        ' here.
        m_objExternalEventManager.Raise_Event(clsEventsManager.Events.Disconnect, Nothing)

    End Sub
    ''' <summary>
    ''' CLoses the physical communication port it disconnect from the controller 
    ''' 
    ''' Should not using that method due to the port release
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseCommunicationPort()
        ' Requires a transporter; call only after one has been created.
        m_objTransporter.ClosePort()
    End Sub

    ''' <summary>
    ''' Register the transporter to the relevant event handlers in the client
    ''' </summary>
    ''' <param name="RequestedAction">The action to register for events, nohting if need all the actions</param>
    ''' <param name="RequestEvent">The event to register in the action or nothing to register all the events for the transporter</param>
    ''' <remarks>this methods especially usable for "client events" there is no need to call this method until connect event arrive</remarks>
    Public Sub RegisterClientCommunicationEventsHandlers(Optional ByVal RequestedAction As System.Action(Of Object) = Nothing, Optional ByVal RequestEvent As CommunicationEvents = CommunicationEvents.ConnectionProcessComplete)
        Try

            If RequestedAction IsNot Nothing Then
                ' Registers just the given action for the given event.
                m_objTransporter.TransportEventsRegisterRequest(RequestedAction, RequestEvent)

            Else
                For Each action In m_listObjActions
                    m_objTransporter.TransportEventsRegisterRequest(action.EventAction, action.CommincationEvent)
                Next

            End If
        Catch ex As Exception
        ' Any failure, including a missing transporter, is recorded as a general communication
        ' error.
        SetError("CommunicationManager", "RegisterClientCommunicationEventsHandlers", CommunicationErrorCodes.CE_General, ex.ToString)
        End Try

    End Sub


#End Region

#Region "VelvonoNet Protocol Clients Methods"
    ''' <summary>
    ''' define house structure and add it to collection
    ''' </summary>
    ''' <param name="XMLResponse">out parameter in, in xml format, the <paramref name="HouseNumbers">house numbers list</paramref></param>
    ''' <param name="CommandName"> in parameter, the command name(e.g. in VelvonoNet protocol "GetHouses"</param>
    ''' <returns>true if command executed successfully else return false</returns>
    ''' <remarks></remarks>
    Public Function GetHouses(ByRef XMLResponse As XElement, ByVal CommandName As String) As Boolean
        Try
            ' Late bound on the protocol object; any exception, including a missing protocol,
            ' yields False, leaving XMLResponse to whatever the protocol set.
            Return m_objProtocol.GetControllers(XMLResponse, CommandName)
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' define house structure and add it to collection
    ''' </summary>
    ''' <param name="XMLResponse">out parameter in, in xml format, the <paramref name="HouseNumbers">house numbers list</paramref></param>
    ''' <param name="CommandName"> in parameter, the command name(e.g. in VelvonoNet protocol "GetHouses"</param>
    ''' <returns>true if command executed successfully else return false</returns>
    ''' <remarks></remarks>
    Public Function GetRooms(ByRef XMLResponse As XElement, ByVal HouseNumber As Integer, ByVal CommandName As String) As Boolean
        Try
            ' Same contract as GetHouses: any exception yields False.
            Return m_objProtocol.GetRooms(XMLResponse, HouseNumber, CommandName)
        Catch ex As Exception
            Return False
        End Try

    End Function


#End Region

End Class
