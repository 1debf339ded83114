''' <summary>
''' Used for describing parameters used fr connecting thr transporter
''' </summary>
Public Class TransportConnectionParameters
    Public Property PortName() As String
        Get
            Return _PortName
        End Get
        Set(value As String)
            _PortName = value
        End Set
    End Property
    Private _PortName As String


    ''' <summary>
    ''' Holds the phone number 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(value As String)
            _PhoneNumber = value
        End Set
    End Property
    Private _PhoneNumber As String


    ''' <summary>
    ''' Hold the baud rate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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
    ''' Hold the time inteval for establisment in minuets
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
    ''' Property Hold the server IP address
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ServerIPAddress() As String
        Get
            ' Stored as a String and never parsed here, unlike TransportPropertiesSet, which holds
            ' an IPAddress.
            Return _ServerIPAddress
        End Get
        Set(value As String)
            _ServerIPAddress = value
        End Set
    End Property
    Private _ServerIPAddress As String

    ''' <summary>
    ''' Property Hold the server port number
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
    ''' Default constructor.
    ''' Initialises the item with default values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Passes the same values that SetValues would use as defaults: 3 * 60 * 1000 = 180000 and
        ' port 0. The arguments are positional in the order PortName, BaudRate, PhoneNumber, wait
        ' time, ServerIPAddress, port.
        Me.SetValues("COM1",
                       9600, "",
                     3 * 60 * 1000, "", 0)

    End Sub


    ''' <summary>
    ''' Sets the class values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetValues(Optional ByVal PortName As String = "COM1",
                       Optional ByVal BaudRate As Integer = 9600,
                       Optional ByVal PhoneNumber As String = "",
                       Optional ByVal WaitTimeForEstablishConnection As Integer = 3 * 60 * 1000,
                       Optional ByVal ServerIPAddress As String = "",
                       Optional ByVal ServerAccessPortNumber As Integer = Nothing)

        ' All six fields are overwritten, so any argument left out goes back to its default
        ' instead of keeping the current value.
        Me._PortName = PortName
        Me._PhoneNumber = PhoneNumber
        Me._BaudRate = BaudRate
        Me._ServerIPAddress = ServerIPAddress
        ' The Nothing default of an Integer parameter stores 0.
        Me._ServerAccessPortNumber = ServerAccessPortNumber
        Me._WaitTimeForEstablishConnection = WaitTimeForEstablishConnection

    End Sub


End Class
