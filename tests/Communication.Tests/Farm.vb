Imports System.Diagnostics
Imports System.Threading
Imports DalnoMex
Imports GatewayCommService

''' <summary>
''' One simulated farm (layout in stubs/ControllerSimulator/Farm.cs and
''' stubs/GatewayCommService/MultiPortRequests.cs) reached two ways: the controller stand-in on a
''' socat pseudo-terminal pair (RNP), and the gateway stand-in serving the request folders.
''' </summary>
Public Class Farm
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "comm_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly FarmFolder As String = Path.Combine(Folder, "farm")
    Public ReadOnly LogFolder As String = Path.Combine(Folder, "logs") & Path.DirectorySeparatorChar
    Public ReadOnly HostPty As String = Path.Combine(Folder, "ttyHost")
    Public ReadOnly Gateway As GatewayStandIn
    Private m_socat As Process
    Private m_simulator As Process

    ' Unit 1: type 20, sub-type 3, rooms 1 to 3, command 5 (300 bytes), 6 and 7 (200 zero bytes
    ' each, written by the RNP and the request-folder tests). Unit 2: type 40, no tables.
    Public Shared ReadOnly Command5 As Byte() = Enumerable.Range(0, 300).Select(Function(i) CByte((i * 7 + 1) Mod 256)).ToArray()

    Public Sub New()
        WriteUnit(1, "20 3 0 5")
        File.WriteAllText(Path.Combine(FarmFolder, "1", "rooms.txt"), "1 2 3")
        File.WriteAllBytes(Path.Combine(FarmFolder, "1", "5.bin"), Command5)
        File.WriteAllBytes(Path.Combine(FarmFolder, "1", "6.bin"), New Byte(199) {})
        File.WriteAllBytes(Path.Combine(FarmFolder, "1", "7.bin"), New Byte(199) {})
        WriteUnit(2, "40 0 1 6")
        Directory.CreateDirectory(LogFolder)
        File.WriteAllText(Path.Combine(Folder, GatewayStandIn.ConfigFileName),
                          "<gwcm_config><Directories><InboxDir>" & Box("InBox") & "</InboxDir></Directories></gwcm_config>")
        Try
            Gateway = New GatewayStandIn(Folder, FarmFolder)
            Gateway.Start()
            StartControllerLine()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>A request folder of the gateway: InBox, OutBox, Complete or Dumped.</summary>
    Public Function Box(name As String) As String
        Return Path.Combine(Folder, "parser_" & name) & Path.DirectorySeparatorChar
    End Function

    ''' <summary>A manager built as the engine builds it, its request folders in the given folder.</summary>
    Public Function NewManager(protocol As Protocols, transporter As TransportersType, Optional boxes As Func(Of String, String) = Nothing, Optional events As clsEventsManager = Nothing) As CommunicationManager
        boxes = If(boxes, AddressOf Box)
        Dim errorCode As CommunicationErrorCodes
        Return New CommunicationManager(protocol, transporter, 200, Sub(o)
                                                                      End Sub, Sub(o)
                                                                               End Sub, Sub(o)
                                                                                        End Sub,
                                        If(events, New clsEventsManager()), LogFolder, boxes("InBox"), boxes("OutBox"), boxes("Complete"), boxes("Dumped"),
                                        errorCode, Nothing, 128, 5000, HostPty, 9600)
    End Function

    Private Sub StartControllerLine()
        Dim device As String = Path.Combine(Folder, "ttyController")
        m_socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", HostPty, device)) With {.UseShellExecute = False})
        For i = 1 To 100
            If File.Exists(HostPty) AndAlso File.Exists(device) Then Exit For
            Thread.Sleep(50)
        Next
        Dim simulator As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe")
        m_simulator = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", simulator, device, FarmFolder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Its first line, "ready", says the stand-in has its end open; later lines are drained.
        Dim ready As New ManualResetEvent(False)
        AddHandler m_simulator.OutputDataReceived, Sub(sender, e) ready.Set()
        m_simulator.BeginOutputReadLine()
        ready.WaitOne(10000)
    End Sub

    Private Sub WriteUnit(unit As Byte, attributes As String)
        Directory.CreateDirectory(Path.Combine(FarmFolder, unit.ToString()))
        File.WriteAllText(Path.Combine(FarmFolder, unit.ToString(), "unit.txt"), attributes)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Gateway IsNot Nothing Then Gateway.Dispose()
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
