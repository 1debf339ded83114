Imports System.Net
Imports System.IO.Ports

''' <summary>
''' Describ the following parameter for a transport layer:
'''1. Communication port number and
'''2. Communication port baud rate and
'''3. Handshake
'''4. Wait time for modem command
'''5. Wait time for receiving header
'''6. Wait time for receiving data
'''7. Wait time for establish connection
'''8. Stop bit
'''9. Data bit
'''10. RTS Enabled
'''11. DTP Enabled
'''12. Receive bytes threshold 
'''13. Command write time out
'''14. Server IP address
'''15. The access device port number
''' </summary>
Public Class TransportPropertiesSet

    ''' <summary>
    ''' Property Hold a string containing the port name
    ''' </summary>
    Public Property PortName() As String
        Get
            Return _PortName
        End Get
        Set(value As String)
            ' No setter checks its value; any port name, rate, timeout or path is stored exactly
            ' as given.
            _PortName = value
        End Set
    End Property
    Private _PortName As String


    ''' <summary>
    ''' Property Hold intger container the Baudrate used for the communication.
    ''' </summary>
    Public Property BaudRate() As Integer
        Get
            Return _BaudRate
        End Get
        Set(value As Integer)
            _BaudRate = value
        End Set
    End Property
    Private _BaudRate As Integer


    ''' <summary>
    ''' Property Hold integer container that represent the time since the last command
    ''' i.e, time that need to wait before sending another command to the modem port.
    ''' </summary>
    ''' <value></value>
    ''' <returns>int</returns>
    ''' <remarks></remarks>
    Public Property WaitTimeForModemCommand() As Integer
        Get
            Return _WaitTimeForModemCommand
        End Get
        Set(value As Integer)
            _WaitTimeForModemCommand = value
        End Set
    End Property
    Private _WaitTimeForModemCommand As Integer


    ''' <summary>
    ''' Property Hold integer, represent the maximum time to wait until a 
    ''' header is received before time out. the header is the part in the message that describe the type of information 
    ''' i.e a message's part that consist of the attributes and cmmand.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WaitTimeForReceiveHeader() As Integer
        Get
            Return _WaitTimeForReceiveHeader
        End Get
        Set(value As Integer)
            _WaitTimeForReceiveHeader = value
        End Set
    End Property
    Private _WaitTimeForReceiveHeader As Integer

    ''' <summary>
    ''' Property Hold integer, represent the maximum time to wait until a body part of a message is received.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WaitTimeForReceiveData() As Integer
        Get
            Return _WaitTimeForReceiveData
        End Get
        Set(value As Integer)
            _WaitTimeForReceiveData = value
        End Set
    End Property
    Private _WaitTimeForReceiveData As Integer


    ''' <summary>
    ''' Property Hold integer, representing the time is minuts, howmuch time 
    ''' needed to establish connection of the specific transportere 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WaitTimeForEstablishConnection() As Integer
        Get
            Return _WaitTimeForEstablishConnection
        End Get
        Set(value As Integer)
            _WaitTimeForEstablishConnection = value
        End Set
    End Property
    Private _WaitTimeForEstablishConnection As Integer

    ''' <summary>
    ''' Property Hold the Hand Shake Type used for transferring the data.
    ''' </summary>
    Public Property Handshake() As Handshake
        Get
            Return _Handshake
        End Get
        Set(value As Handshake)
            _Handshake = value
        End Set
    End Property
    Private _Handshake As Handshake

    ''' <summary>
    ''' Property Hold the Stop Bit Size Type used for transferring the data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StopBit() As Integer
        Get
            Return _StopBit
        End Get
        Set(value As Integer)
            _StopBit = value
        End Set
    End Property
    Private _StopBit As Integer

    ''' <summary>
    ''' Property Hold the Data Bit Size Type used for transferring the data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataBit() As Integer
        Get
            Return _DataBit
        End Get
        Set(value As Integer)
            _DataBit = value
        End Set
    End Property
    Private _DataBit As Integer

    ''' <summary>
    ''' Property Hold the RTS Enabled Type used for transferring the data.
    ''' </summary>
    Public Property RtsEnabled() As Boolean
        Get
            Return _RtsEnabled
        End Get
        Set(value As Boolean)
            _RtsEnabled = value
        End Set
    End Property
    Private _RtsEnabled As Boolean

    ''' <summary>
    ''' Property Hold the DTP Enabled Type used for transferring the data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DtrEnabled() As Boolean
        Get
            Return _DtrEnabled
        End Get
        Set(value As Boolean)
            _DtrEnabled = value
        End Set
    End Property
    Private _DtrEnabled As Boolean

    ''' <summary>
    ''' Property Hold the Received Bytes Threshold Integer Type used for transferring the data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReceivedBytesThreshold() As Integer
        Get
            Return _ReceivedBytesThreshold
        End Get
        Set(value As Integer)
            _ReceivedBytesThreshold = value
        End Set
    End Property
    Private _ReceivedBytesThreshold As Integer

    ''' <summary>
    ''' Property Hold the Command Write Timeout Integer Type used for transferring the data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommandWriteTimeout() As Integer
        Get
            Return _CommandWriteTimeout
        End Get
        Set(value As Integer)
            _CommandWriteTimeout = value
        End Set
    End Property
    Private _CommandWriteTimeout As Integer

    ''' <summary>
    ''' Property Hold the server IP Address used for transferring the data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ServerIPAddress() As IPAddress
        Get
            Return _ServerIPAddress
        End Get
        Set(value As IPAddress)
            _ServerIPAddress = value
        End Set
    End Property
    Private _ServerIPAddress As IPAddress

    ''' <summary>
    ''' Property Hold the server access port number used for transferring the data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ServerAccessPortNumber() As Integer
        Get
            Return _ServerAccessPortNumber
        End Get
        Set(value As Integer)
            _ServerAccessPortNumber = value
        End Set
    End Property
    Private _ServerAccessPortNumber As Integer

    ''' <summary>
    ''' Property Hold the receive buffer size used for transferring the data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReceiveBufferSize() As Integer
        Get
            Return _ReceiveBufferSize
        End Get
        Set(value As Integer)
            _ReceiveBufferSize = value
        End Set
    End Property
    Private _ReceiveBufferSize As Integer

    ''' <summary>
    ''' Property Hold the indicator if all the recived and transmited muste be logged, for internal use
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogAll() As Boolean
        Get
            Return _LogAll
        End Get
        Set(value As Boolean)
            _LogAll = value
        End Set
    End Property
    Private _LogAll As Boolean

    ''' <summary>
    ''' Property Hold the log path of the data transfer, this parameter used for logging
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LogPath() As String
        Get
            Return _LogPath
        End Get
        Set(value As String)
            _LogPath = value
        End Set
    End Property
    Private _LogPath As String

    ''' <summary>
    ''' default constructo for the component.
    ''' Initializes the items with default vaues.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' With no arguments every setting takes its SetValues default, and LogPath becomes the
        ' application directory with a trailing backslash.
        Me.SetValues()

    End Sub

    ''' <summary>
    ''' Sets the values of the components items
    ''' </summary>
    Public Sub SetValues(Optional ByVal PortName As String = "COM1",
                         Optional ByVal BaudRate As Integer = 9600,
                         Optional ByVal WaitTimeForEstablishConnection As Integer = 3 * 60 * 1000,
                         Optional ByVal WaitTimeForModemCommand As Integer = 1000 * 1,
                         Optional ByVal WaitTimeForReceiveHeader As Integer = 1000 * 2,
                         Optional ByVal WaitTimeForReceiveData As Integer = 1000 * 0.5,
                         Optional ByVal Handshake As Handshake = Handshake.None,
                         Optional ByVal StopBit As Integer = 1,
                         Optional ByVal DataBit As Integer = 8,
                         Optional ByVal RtsEnabled As Boolean = True,
                         Optional ByVal DtrEnable As Boolean = True,
                         Optional ByVal ReceivedBytesThreshold As Integer = 1,
                         Optional ByVal CommandWriteTimeout As Integer = 500,
                         Optional ByVal ReceiveBufferSize As Integer = 1024,
                         Optional ByVal ServerIPAddress As IPAddress = Nothing,
                         Optional ByVal ServerAccessPortNumber As Integer = Nothing,
                         Optional ByVal LogAll As Boolean = True,
                         Optional ByVal LogPath As String = "")

        ' Every field is overwritten here, so calling SetValues again resets each omitted setting
        ' to its default instead of keeping its current value.
        Me._PortName = PortName
        Me._BaudRate = BaudRate
        Me._WaitTimeForModemCommand = WaitTimeForModemCommand
        ' The default 3 * 60 * 1000 stores 180000; no unit conversion happens here, so the value
        ' stays in whatever unit the caller used.
        Me._WaitTimeForEstablishConnection = WaitTimeForEstablishConnection
        Me._WaitTimeForReceiveHeader = WaitTimeForReceiveHeader
        ' The default 1000 * 0.5 is a Double that ends up as the Integer 500.
        Me._WaitTimeForReceiveData = WaitTimeForReceiveData
        Me._Handshake = Handshake
        Me._StopBit = StopBit
        Me._DataBit = DataBit
        Me._RtsEnabled = RtsEnabled
        ' The parameter is named DtrEnable, so a named argument must use that spelling rather than
        ' the property name DtrEnabled.
        Me._DtrEnabled = DtrEnable
        Me._ReceivedBytesThreshold = ReceivedBytesThreshold
        Me._CommandWriteTimeout = CommandWriteTimeout
        ' Defaults to Nothing, so no server address is held until a caller supplies one.
        Me._ServerIPAddress = ServerIPAddress
        ' The Nothing default of an Integer parameter stores 0.
        Me._ServerAccessPortNumber = ServerAccessPortNumber
        Me._ReceiveBufferSize = ReceiveBufferSize
        Me._LogAll = LogAll
        Me._LogPath = LogPath

        ' This runs after the assignment, so it replaces only an empty path. VB string equality
        ' treats Nothing as "", so passing Nothing also gives the application directory.
        If LogPath = "" Then
            ' The trailing backslash lets a file name be joined by plain concatenation; a path
            ' given by the caller is kept as is, and no separator is added to it.
            Me._LogPath = My.Application.Info.DirectoryPath & "\"
        End If
    End Sub

End Class
