Imports System.Diagnostics
Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' A socat pseudo-terminal pair with the controller stand-in (stubs/ControllerSimulator) on one
''' end and an open SerialPort on the other, started for the tests and stopped after them.
''' </summary>
Public Class ControllerLine
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "rnp_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly FarmFolder As String = Path.Combine(Folder, "farm")
    Public Port As SerialPort
    Private m_socat As Process
    Private m_simulator As Process

    ' The farm (layout in stubs/ControllerSimulator/Farm.cs): unit 0, type 127, is the communicator
    ' and holds command 3 (Command9's first 20 bytes); unit 1, type 20, sub-type 3, little endian,
    ' protocol 5, holds command 5 (300 bytes), 6 (200 zero bytes) and 9 (64 bytes); unit 2, type 40,
    ' big endian, protocol 6, holds none.
    Public Shared ReadOnly Command5 As Byte() = Enumerable.Range(0, 300).Select(Function(i) CByte((i * 7 + 1) Mod 256)).ToArray()
    Public Shared ReadOnly Command9 As Byte() = Enumerable.Range(0, 64).Select(Function(i) CByte(200 - i)).ToArray()

    Public Sub New()
        Directory.CreateDirectory(Folder)
        WriteUnit(0, "127 0 0 7", 3, Command9.Take(20).ToArray())
        WriteUnit(1, "20 3 0 5", 5, Command5)
        File.WriteAllBytes(Path.Combine(FarmFolder, "1", "6.bin"), New Byte(199) {})
        File.WriteAllBytes(Path.Combine(FarmFolder, "1", "9.bin"), Command9)
        WriteUnit(2, "40 0 1 6", 0, Nothing)
        Try
            Start()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Start()
        Dim host As String = Path.Combine(Folder, "ttyHost")
        Dim device As String = Path.Combine(Folder, "ttyController")
        m_socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", host, device)) With {.UseShellExecute = False})
        For i = 1 To 100
            If File.Exists(host) AndAlso File.Exists(device) Then Exit For
            Thread.Sleep(50)
        Next
        Dim simulator As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe")
        m_simulator = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", simulator, device, FarmFolder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Its first line, "ready", says the stand-in has its end open; later lines are drained.
        Dim ready As New ManualResetEvent(False)
        AddHandler m_simulator.OutputDataReceived, Sub(sender, e) ready.Set()
        m_simulator.BeginOutputReadLine()
        ready.WaitOne(10000)
        Port = New SerialPort(host, 9600)
        Port.Open()
    End Sub

    Private Sub WriteUnit(unit As Byte, attributes As String, command As Integer, table As Byte())
        Dim unitFolder As String = Path.Combine(FarmFolder, unit.ToString())
        Directory.CreateDirectory(unitFolder)
        File.WriteAllText(Path.Combine(unitFolder, "unit.txt"), attributes)
        If table IsNot Nothing Then File.WriteAllBytes(Path.Combine(unitFolder, command & ".bin"), table)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Port IsNot Nothing Then Port.Close()
        For Each started As Process In {m_simulator, m_socat}
            If started IsNot Nothing AndAlso Not started.HasExited Then
                Try
                    started.Kill()
                Catch ex As ComponentModel.Win32Exception ' it ended by itself meanwhile
                Catch ex As InvalidOperationException
                End Try
                started.WaitForExit()
            End If
        Next
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' The transporter members clsRNP binds late (Send, Receive, BytesToRead, EmptyInputBuffer,
''' OutputBufferIsEmpty, EmptyOutputBuffer), over a SerialPort as Communication's Serial does.
''' </summary>
Public Class SerialLine
    Private ReadOnly m_port As SerialPort
    ''' <summary>What was sent; how many sends the line loses; which receive (from 1) has its last byte spoilt.</summary>
    Public ReadOnly Sent As New List(Of Byte())
    Public DropSends As Integer
    Public SpoilReceive As Integer
    Private m_intReceives As Integer

    Public Sub New(port As SerialPort)
        m_port = port
    End Sub

    Public Function Send(data As Byte()) As Boolean
        Sent.Add(data)
        If DropSends > 0 Then
            DropSends -= 1
            Return True
        End If
        m_port.DiscardInBuffer()
        m_port.Write(data, 0, data.Length)
        Return True
    End Function

    Public Function Receive(ByRef data As Byte(), count As Integer) As Boolean
        Dim read As Integer = 0
        While read < count
            read += m_port.Read(data, read, count - read)
        End While
        m_intReceives += 1
        If m_intReceives = SpoilReceive Then data(count - 1) = CByte(data(count - 1) Xor &HFF)
        Return True
    End Function

    Public Function BytesToRead() As Integer
        Return m_port.BytesToRead
    End Function

    Public Sub EmptyInputBuffer()
        m_port.DiscardInBuffer()
    End Sub

    Public Function OutputBufferIsEmpty() As Boolean
        Return m_port.BytesToWrite = 0
    End Function

    Public Sub EmptyOutputBuffer()
        m_port.DiscardOutBuffer()
    End Sub
End Class
