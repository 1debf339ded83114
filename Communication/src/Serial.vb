Imports System.IO.ports
Imports DalnoMex

''' <summary>
''' Serial transport over SerialPort. Bytes from DataReceived are copied into m_objFifo, and Receive
''' takes them from there.
''' </summary>
Friend Class Serial : Inherits BaseTransport
    Friend Enum SerialType As Byte
        WindowsSerialPort = 0
        VelvonoSerialPort = 1
    End Enum

    Const THRESHOLD As Integer = 1
    Dim m_strPortName As String
    Dim m_intBaudRate As Integer
    ''' <summary>
    ''' A VB array bound is its upper index, so this buffer holds 257 bytes. That is the most read
    ''' per DataReceived event.
    ''' </summary>
    Dim m_tempBuffe(256) As Byte
    Dim m_BytesToRead As Integer
    Dim m_enumSelectedSerialType As SerialType
    Dim m_isTouch As Boolean

    Private WithEvents m_objWindowsSerialPort As SerialPort
    ''' <summary>
    ''' This field is never assigned in this class. With that type selected, Device returns Nothing
    ''' and the members that check Device return early.
    ''' </summary>
    Private WithEvents m_objVelvonoSerialPort As SerialPort

    Public Sub New()
        m_objWindowsSerialPort = New SerialPort
        m_enumSelectedSerialType = SerialType.WindowsSerialPort
    End Sub

    Public Sub New(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String)
        m_strPortName = _PortName
        m_intBaudRate = _BaudRate
        m_strLoggerPath = _LoggerPath
        m_objWindowsSerialPort = New SerialPort

        m_strTransporterName = "[Serial],"
        m_enumSelectedSerialType = SerialType.WindowsSerialPort

    End Sub

    Public Sub New(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String, ByVal SelectedSerialType As SerialType)
        m_strPortName = _PortName
        m_intBaudRate = _BaudRate
        m_strLoggerPath = _LoggerPath

        m_strTransporterName = "[Serial],"
        m_enumSelectedSerialType = SelectedSerialType
        If m_enumSelectedSerialType = SerialType.WindowsSerialPort Then
            m_objWindowsSerialPort = New SerialPort
        Else
        End If
    End Sub

    ''' <summary>
    ''' An empty name means any open port. A given name must match the open port's name. Only the
    ''' Windows port is checked.
    ''' </summary>
    Public Overrides ReadOnly Property PortStatus(ByVal PortName As String) As Integer
        Get
            Dim enumPortStatus As Port_Status = Port_Status.PORT_CLOSE
            If m_objWindowsSerialPort IsNot Nothing AndAlso m_objWindowsSerialPort.IsOpen = True Then
                If PortName <> "" Then  'check if the specific port is open
                    If PortName = m_objWindowsSerialPort.PortName Then
                        enumPortStatus = Port_Status.PORT_OPEN
                    End If
                Else
                    enumPortStatus = Port_Status.PORT_OPEN
                End If
            End If
            Return enumPortStatus
        End Get
    End Property

    ''' <summary>
    ''' Returns Object, so calls made through Device are late-bound and resolved at run time.
    ''' </summary>
    Private ReadOnly Property Device() As Object
        Get
            Try
                If m_enumSelectedSerialType = SerialType.WindowsSerialPort Then
                    Return m_objWindowsSerialPort
                Else
                    Return m_objVelvonoSerialPort
                End If
            Catch ex As Exception
                Log("[Device],[" & ex.ToString & "]", True, False)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Opens the serial port on the Windows System
    ''' </summary>
    ''' <returns>Boolean. True if successful otherwise false.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function OpenPort(Optional ByVal portName As String = "", Optional ByVal baudRate As Integer = Nothing) As Boolean
        If Device Is Nothing Then
            Return False
        End If
        ' An open port is kept when no name is given, or when both name and baud match. Otherwise
        ' it is closed and reopened with the new settings.
        If Device.IsOpen = True Then
            If portName = "" Then
                Return True
            ElseIf portName = Device.PortName And baudRate = Device.BaudRate Then
                Return True
            End If
            Device.Close()
        End If

        If portName <> "" Then
            Device.PortName = portName
        End If
        ' Nothing for an Integer is 0, so 0 falls back to m_intBaudRate.
        Device.BaudRate = IIf(baudRate = Nothing, m_intBaudRate, baudRate)

' In touch mode, a port found open is closed and opened again, and other failures except
' IOException close the port and retry once a second until the connect's wait time has passed. A
' missing port never retries.
        Dim dtmReOpenUntil As Date = Date.Now.AddMilliseconds(m_intWaitTimeForEstablishConnection)
ReOpen:
        Try
            Device.Open()
            Return True
        Catch ex As System.IO.IOException
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortNotExist
            Log(String.Format("[OpenPort],[{0}]", ex.ToString), True, False)
            Return False
        Catch ex As System.InvalidOperationException 'if the port already open
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortAlreadyOpen
            Device.Close()
            Log(String.Format("[OpenPort],[{0}]", ex.ToString), True, False)
            If m_isTouch = True Then
                GoTo ReOpen
            End If
            Return False
        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortAlreadyOpen
            Log(String.Format("[OpenPort],[{0}]", ex.ToString), True, False)
            Device.Close()
            If m_isTouch = True AndAlso Date.Now < dtmReOpenUntil Then
                Threading.Thread.Sleep(1000)
                GoTo ReOpen
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closes the serial port if it is open.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClosePort()
        Try
            If Device Is Nothing Then
                Exit Sub
            End If
            ' Closes only when PortStatus reports the port open.
            If PortStatus("") = Port_Status.PORT_OPEN Then 'if the port open.
                Device.Close()
            End If

        Catch ex As Exception
            Log("[ClosePort],[" & ex.ToString & "]", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears and resets the serial buffers
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub EmptyPortBuffers()
        If Device Is Nothing Then
            Exit Sub
        End If
        ' Discarding drops unread replies and unsent bytes in the driver. Bytes already in
        ' m_objFifo are kept.
        Device.DiscardInBuffer()
        Device.DiscardOutBuffer()
    End Sub

    ''' <summary>
    ''' Checks to see if a minimum number of bytes (TotalBytesExpected) are available to read then returns the complete message
    ''' </summary>
    ''' <param name="ExpectedNumberOfByte">Specifies the length of the receive buffer to check for</param>
    ''' <returns>True if enough data, otherwise False</returns>
    ''' <remarks></remarks>
    Protected Overrides Function ReceiveExpectedByteComplete(ByVal ExpectedNumberOfByte As Integer) As Boolean
        If Device Is Nothing Then
            Return False
        End If
        ' Counts bytes still in the driver buffer, not in m_objFifo. Bytes that DataReceived has
        ' already moved to the queue are not counted here.
        Dim intBytesToRead As Integer = Device.BytesToRead
        If intBytesToRead < ExpectedNumberOfByte Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Tries to read the number of bytes specified by NumberOfBytes.  If that number of bytes is not available, no data is returned in the buffer  it will always returns the amount that is requested other wise it will fail
    ''' </summary>
    ''' <param name="Data">Data buffer</param>
    ''' <param name="NumberOfBytesToRead">The length of the expected receive buffer to read</param>
    ''' <returns>Boolean.  True if successful, otherwise false.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function ReceiveData(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
        Try
            If Device Is Nothing Then
                Return False
            End If
            ' Returns True only when Read reports the full requested count.
            Return (Device.Read(Data, 0, NumberOfBytesToRead) = NumberOfBytesToRead)
        Catch ex As Exception
            Log("[ReceiveData],[" & ex.ToString & "]", True, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the Data() to the remote device
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Function SendData(ByVal Data() As Byte) As Boolean
        Try
            If Device Is Nothing Then
                Return False
            End If
            ' Pending input is discarded before writing, so any reply bytes still in the driver
            ' buffer must be read before sending.
            Me.EmptyPortBuffers()
            Device.Write(Data, 0, Data.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' True under Mono, whose SerialPort does not raise DataReceived.
    Private Shared ReadOnly m_boolNoDataReceivedEvent As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    ''' <summary>
    ''' event handler for when data is received by the serial port
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles m_objWindowsSerialPort.DataReceived
        ' SerialPort raises this event on a secondary thread, so m_objFifo is filled while the
        ' caller may be in Receive or BytesToRead.
        Me.ReadDataFromBufer()
    End Sub

    ''' <summary>
    ''' Reads data from the device's receive data buffer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadDataFromBufer()
        If Device Is Nothing Then
            Exit Sub
        End If
        Try
            m_BytesToRead = Device.BytesToRead
            If m_BytesToRead <> 0 Then
                ' Anything beyond 257 bytes stays in the driver buffer for a later read.
                If m_BytesToRead > m_tempBuffe.Length Then
                    m_BytesToRead = m_tempBuffe.Length ' If we receive big data the try to read data that fit to the intByteToRead
                End If

                Try
                    m_BytesToRead = Device.Read(m_tempBuffe, 0, m_BytesToRead)
                Catch ex As Exception
                    Log("[ReadDataFromBufer],[" & ex.ToString & "]", True, False)
                    m_BytesToRead = 0
                End Try

                For i As Integer = 0 To m_BytesToRead - 1
                    Me.m_objFifo.Enqueue(m_tempBuffe(i))
                Next
            End If
        Catch ex As Exception
            Log("[ReadDataFromBufer],[" & ex.ToString & "]", True, False)
        End Try

    End Sub

#Region "Overrides"

    ''' <summary>
    ''' Establishes a serial connection using the System.IO.Ports.SerialPort object
    ''' </summary>
    ''' <param name="_PortName">Com port name for the serial connection, example: COM1</param>
    ''' <param name="_BaudRate">The BaudRate for the serial connection.  Standard values: 9600 Default, 19200, 38400, 57600, 115200</param>
    ''' <param name="_HandShake">See System.IO.Ports.Handshake for more information</param>
    ''' <param name="_IChipSerialNumber">IChip Serial number. this is relevant only in case of IP comm.</param>
    ''' <param name="_InternetAccountPassword">account password for the connection, if null the value retrieve from the Database.</param>
    ''' <returns>Boolean. True if communication established, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, _
                                      Optional ByVal _PortName As String = "COM1", Optional ByVal _BaudRate As Integer = 9600, _
                                      Optional ByVal _HandShake As Handshake = Handshake.None, _
                                      Optional ByVal _PhoneNumber As String = "", _
                                      Optional ByVal _IChipSerialNumber As String = "", _
                                      Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, _
                                      Optional ByVal _InternetAccountName As String = "", _
                                      Optional ByVal _InternetAccountPassword As String = "", _
                                      Optional ByVal _ServerURL As String = "", _
                                      Optional ByVal _ServerAccessPortNumber As Integer = -1, Optional ByVal isTouch As Boolean = False) As Boolean

        ' Both must be set before OpenPort, because they control the open retry.
        m_isTouch = isTouch
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection
        Me.OpenPort(_PortName, _BaudRate)

        ' Success is judged by the port state, not by the OpenPort result. ConnectionProcessComplete is raised in
        ' both cases with that result.
        If Me.PortStatus("") = Port_Status.PORT_OPEN Then
            RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, True, 0, "", Nothing)
            Return True
        Else
            ' The start log is written only on a failed connect.
            StartLog(_PortName, _BaudRate, "", 0, "")
            RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, False, 0, "", Nothing)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Disconnects the serial connection and returns the value sent
    ''' </summary>
    ''' <returns>True if the port is closed, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Disconnect() As Boolean
        If Device Is Nothing Then
            Return False
        End If
        Dim flag As Boolean = True
        Me.ClosePort()
        ' The result is the closed state after ClosePort, and the same value is sent with
        ' DisonnectionProcessComplete.
        flag = (PortStatus("") = Port_Status.PORT_CLOSE)
        RaiseTransportEvent(TransportEvents.DisonnectionProcessComplete, flag, 0, "", Nothing)
        Return flag
    End Function

    ''' <summary>
    ''' Copies number of bytes specified by NumberOfBytesToRead from the Serial Fifo
    ''' </summary>
    ''' <param name="Data">Data buffer</param>
    ''' <param name="NumberOfBytesToRead">The length of the expected receive buffer to read, which is determined from the message</param>
    ''' <returns>Boolean.  True if successful, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Receive(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
        Try
            If Device Is Nothing Then
                Return False
            End If

            ' Check BytesToRead first. Any exception, including Data being shorter than
            ' NumberOfBytesToRead, returns False, and bytes already dequeued are not put back.
            For i As Integer = 0 To NumberOfBytesToRead - 1
                Data(i) = CByte(Me.m_objFifo.Dequeue)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the Data to the serial port
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function Send(ByVal Data() As Byte) As Boolean
        Try
            If Device Is Nothing Then
                Return False
            End If

            ' Unread input in the driver is discarded before each send. Queued bytes in m_objFifo
            ' are kept.
            Me.EmptyPortBuffers()
            Device.Write(Data, 0, Data.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks to see if a minimum number of bytes (NumberOfBytes) are available to read the NumberOfBytes can be different then NumberOfBytesToRead because the top layers can request differnt amount of buytes the the one that he actualy receives.
    ''' </summary>
    ''' <param name="MessageSize">Specifies the length of the receive buffer to check for</param>
    ''' <returns>True if m_objFifo or the driver buffer holds at least MessageSize bytes</returns>
    ''' <remarks></remarks>
    Public Overrides Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean
        ' Bytes already moved to m_objFifo count as received, as do bytes still in the driver buffer.
        Return Me.BytesToRead() >= MessageSize OrElse Me.ReceiveExpectedByteComplete(MessageSize)
    End Function

    ''' <summary>
    ''' Returns the number bytes in the serial Fifo
    ''' </summary>
    ''' <returns>Returns the length of the serial Fifo</returns>
    ''' <remarks></remarks>
    Public Overrides Function BytesToRead() As Integer
        If Device Is Nothing Then
            Return 0
        End If
        ' Mono's SerialPort raises no DataReceived, so there the driver is read here, as that event
        ' would read it.
        If m_boolNoDataReceivedEvent Then Me.ReadDataFromBufer()
        Return Me.m_objFifo.Count
    End Function

    ''' <summary>
    ''' Clear the serial buffers
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EmptyInputBuffer()
        If Device Is Nothing Then
            Exit Sub
        End If
        Try
            ' Clears both the driver input and the bytes already queued for Receive.
            Device.DiscardInBuffer()
            Me.m_objFifo.Clear()
        Catch ex As Exception
            Utilities.WriteErrorToFile("Serial", "EmptyInputBuffer", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Clear the serial port output buffer
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EmptyOutputBuffer()
        If Device Is Nothing Then
            Exit Sub
        End If
        Device.DiscardOutBuffer()
    End Sub

#End Region

End Class
