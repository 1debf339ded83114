Imports System.Diagnostics
Imports System.Threading
Imports Communication

''' <summary>
''' A table read and written the way the engine joins it: through Communication's message assembly and GalneNix's
''' RNP to the controller stand-in (stubs/ControllerSimulator) on a socat pseudo-terminal pair.
''' Unit 1 holds command 93 as {5, 0, 250, 255}.
''' </summary>
Public Class SerialLineTests
    Implements IDisposable

    Private ReadOnly m_strFolder As String = Path.Combine(Path.GetTempPath(), "solnolio_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_strFarm As String = Path.Combine(m_strFolder, "farm")
    Private ReadOnly m_strHostPty As String = Path.Combine(m_strFolder, "ttyHost")
    Private ReadOnly m_lstProcesses As New List(Of Process)
    Private m_objManager As CommunicationManager

    Public Sub New()
        Try
            Start()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Start()
        Directory.CreateDirectory(Path.Combine(m_strFarm, "1"))
        File.WriteAllText(Path.Combine(m_strFarm, "1", "unit.txt"), "20 3 0 5")
        File.WriteAllBytes(Path.Combine(m_strFarm, "1", "93.bin"), New Byte() {5, 0, 250, 255})
        Dim strDevice As String = Path.Combine(m_strFolder, "ttyController")
        m_lstProcesses.Add(Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", m_strHostPty, strDevice)) With {.UseShellExecute = False}))
        For i = 1 To 100
            If File.Exists(m_strHostPty) AndAlso File.Exists(strDevice) Then Exit For
            Thread.Sleep(50)
        Next
        Dim objSimulator = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe"), strDevice, m_strFarm)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        m_lstProcesses.Add(objSimulator)
        Dim objReady As New ManualResetEvent(False)
        AddHandler objSimulator.OutputDataReceived, Sub(sender, e) objReady.Set()
        objSimulator.BeginOutputReadLine()
        objReady.WaitOne(10000)

        Dim strBox As String = Path.Combine(m_strFolder, "box") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strBox)
        Dim enumError As CommunicationErrorCodes
        m_objManager = New CommunicationManager(Protocols.GalneNix, TransportersType.Serial, 200, Sub(o)
                                                                                                  End Sub, Sub(o)
                                                                                                           End Sub, Sub(o)
                                                                                                                    End Sub,
                                                New clsEventsManager(), strBox, strBox, strBox, strBox, strBox, enumError, Nothing, 128, 5000, m_strHostPty, 9600)
        m_objManager.Connect(5000, m_strHostPty, 9600)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_objManager IsNot Nothing Then m_objManager.CloseCommunicationPort()
        For Each objStarted As Process In m_lstProcesses
            If Not objStarted.HasExited Then
                Try
                    objStarted.Kill()
                Catch ex As ComponentModel.Win32Exception ' it ended by itself meanwhile
                Catch ex As InvalidOperationException
                End Try
                objStarted.WaitForExit()
            End If
        Next
        Directory.Delete(m_strFolder, True)
    End Sub

    Private Function NewTable() As TwoValuesTable
        Dim objPrefs As New TablesPreferencesInitiator(m_objManager.MessageAssembly)
        objPrefs.EventManager = New clsEventsManager
        objPrefs.ControllerCommandsSet = XElement.Parse("<Version_1><Command_93><ID>93</ID><Size>4</Size><Version>1</Version></Command_93></Version_1>")
        Dim objTable As New TwoValuesTable
        objTable.DeviceID = 1
        objTable.InitializeTable(objPrefs)
        Return objTable
    End Function

    <Fact>
    Public Sub ATableIsReadAndWrittenOverTheSerialLine()
        Dim objTable = NewTable()

        Assert.True(objTable.ReadData(1))
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Assert.Equal(5S, objTable.First)
        Assert.Equal(-6S, objTable.Second)

        objTable.Second = 300
        objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objTable.TransmitData(1))
        Assert.Equal(New Byte() {5, 0, 44, 1}, File.ReadAllBytes(Path.Combine(m_strFarm, "1", "93.bin")))

        ' A command the unit does not hold is refused (NackAdd).
        objTable.TableCmd = 94
        Assert.False(objTable.ReadData(1))
    End Sub

End Class
