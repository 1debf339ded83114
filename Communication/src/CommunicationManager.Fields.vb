Option Explicit On
Imports system.io.ports
Imports galnenix

Partial Public Class CommunicationManager
#Region "Private Members"

    ''' <summary>
    ''' The folder of the running application, default folder for the log files
    ''' </summary>
    ''' <remarks></remarks>
    Public m_strLoggerPath As String = My.Application.Info.DirectoryPath

    ''' <summary>
    ''' The logger path which requested by the consumer
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LoggerPath As String

    ''' <summary>
    ''' Holds the consumer's events handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objConsumersEventsHandlers As List(Of ConsumersEventsHandlers) = New List(Of ConsumersEventsHandlers)

    'declare external event manager which raise the error events
    Private m_objExternalEventManager As dalnomex.clsEventsManager

    ''' <summary>
    ''' Represent the general error which occure in communcation component object
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objCommunicationError As CommunicarionErrorInfo

    ''' <summary>
    ''' Holds the communication actions which are registered to the transporter events
    ''' </summary>
    ''' <remarks></remarks>
    Private m_listObjActions As List(Of CommunicationAction) = New List(Of CommunicationAction)

    ''' <summary>
    ''' Mention if the demo mode is on, it mean that the application run without transport to physical hardware device.
    ''' 
    '''</summary>
    ''' <remarks></remarks>
    Private m_boolDemoMode As Boolean

#Region "multiport adapter Members"

    ''' <summary>
    ''' Folder passed to the multiport adapter protocols when they are created.
    ''' </summary>
    Dim m_strProtocolInboxFolder As String

    Dim m_strProtocolOutboxFolder As String

    Dim m_strProtocolCompleteFolder As String

    Dim m_strProtocolErrorFolder As String

    ''' <summary>
    ''' Passed only to the VelvonoNet protocol; set from the constructor argument.
    ''' </summary>
    Private m_boolIsTouch As Boolean = False
#End Region

#Region "Protocol Members"
    ''' <summary>
    ''' Requested communcation protocol, can be other protocol the VelvonoNEt protocl, but by default it's set
    ''' to  VelvonoNet protocol
    ''' </summary>
    ''' <remarks></remarks>
    Private m_enumRequestedProtocol As Protocols

    ''' <summary>
    ''' Stroes the block size of block of data which sends from thr protocol layer to
    ''' The transport layer
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intProtocolBlockSize As Integer = 255

    ''' <summary>
    ''' Represents the protocol object
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objProtocol As Object = Nothing

#End Region

#Region "Transporter Members"

    ''' <summary>
    ''' Hold reference to the external transporter, olways check if the transporter is null before using it
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_objTransporter As ITransport

    ''' <summary>
    ''' Factory which creates the transporter objects
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objTansporterFactory As TransporterFactory

    ''' <summary>
    ''' The requestee BaudRate value for thr serial transmitor and transceiver
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intTransporterBaudrate As Integer = 9600

    ''' <summary>
    ''' The requested HAndshake protocol vale implemeted by the serial trasnmitter and
    ''' transceiver.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_enumTransporterHandshake As Handshake = Handshake.None

    ''' <summary>
    ''' Weather the trasnsporter is simple serial transporter, mobile communication via ICH2050
    ''' Router connected to the physical serial port, or network adapter device via TCP/IP network layer.
    ''' 
    ''' In case of the transporter is other simple communicaitn media the value of the parameter will be MobileCommunication
    ''' 
    ''' In case of network appliance connevtion the parameter holds NetworkAdapter information
    ''' </summary>
    ''' <remarks></remarks>
    Private m_enumTransporter As TransportersType = TransportersType.None

    ''' <summary>
    ''' Some port necessary to delay among operation because its can't manage 
    ''' too mach operation together in the short time (100 - 300 milisec) 
    ''' and raise the failure event in that time.
    ''' That value preventing that behaviour by put delay time off by milisecound
    ''' 
    ''' All the values for the ports related messages
    ''' </summary>
    ''' <remarks></remarks>

    Private m_intTransporterDelayTime As Integer = 3500

    ''' <summary>
    ''' Hold the connection status with communication drivers
    ''' Its official set by the external transport, but could changed by the user this happened by logic error
    ''' or by the internal logic of the application.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intConnectionStatus As BaseTransport.Connection_Status = BaseTransport.Connection_Status.DISCONNECTED

    ''' <summary>
    ''' Time to wait for establish connection with external device or PhoneNUmber 
    ''' The default time is 90 seconds, The setter can be used for change that value.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intWaitTimeForEstablishConnection As Integer = 90000

#Region "Serial Port Members"

    ''' <summary>
    ''' Allow access to the current port in use weather it's com port or two phone device available with the port
    ''' 
    ''' Based on logout that value assign by the com connect method implemeted by the transporter component
    ''' </summary>
    ''' <remarks></remarks>
    Private m_strPortInUse As String = ""

    ''' <summary>
    ''' Allow access to the current baud rate in use weather it's com port or two phone device available with the port
    ''' 
    ''' Its set by the connect method
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intPortInUseBaudRate As Integer = 0

    ''' <summary>
    ''' Allow access to the notmal requested port, weather it's com port or two phone device available with the port
    ''' 
    ''' Its set by the connect method
    ''' </summary>
    ''' <remarks></remarks>
    Private m_strRequestedPort As String = ""

    ''' <summary>
    ''' Allow access to the notmal requested baud rate weather it's com port or two phone device available with the port
    ''' 
    ''' Its set by the connect method
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intRequestedPortBaudRate As Integer = 0

#End Region

#Region "ICH2050 Mobile Members"
    ''' <summary>
    ''' Allow access to the requested serial chip number that use for serial chip over mobile communcation
    ''' </summary>
    ''' <remarks></remarks>
    Private m_strIChipSerialNumber As String

#End Region

#Region "Internet Members"
    ''' <summary>
    ''' Despite the name this holds an Integer buffer size, 1024 by default in the constructor and
    ''' Connect.
    ''' </summary>
    Private m_strTCPClientReceiveBufferSize As Integer
    Private m_strInternetAccountName As String
    Private m_strInternetAccountPassword As String
    ''' <summary>
    ''' Stored with the account name and password and passed to transporter creation and Connect.
    ''' </summary>
    Private m_strServerURL As String
#End Region

#End Region

#Region "Misc members"
    ''' <summary>
    ''' Indexed by the TransportersType value, so it must hold an entry for every value used. Six
    ''' entries cover values 0 to 5, with 3500 at indexes 2 and 3.
    ''' </summary>
    Private m_arrayIntDefaultTransporterDelayTime As Integer() = {0, 0, 3500, 3500, 0, 0}
    ''' <summary>
    ''' True until the parameterized constructor finishes; SetError ignores errors while it is True.
    ''' </summary>
    Private m_boolInitObject As Boolean = True
    ''' <summary>
    ''' Receives -1 from the default constructor and Connect arguments.
    ''' </summary>
    Private m_intServerAccessPortNumber As Integer

#End Region

#Region "Message Assembly Members"
    ''' <summary>
    ''' Nothing until components are built; disposed and replaced when they are built again.
    ''' </summary>
    Private m_objMessageAssembly As MessageAssembly
#End Region

#End Region

End Class
