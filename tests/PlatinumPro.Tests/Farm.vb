Imports System.Diagnostics
Imports System.Threading
Imports RNBLEngine

''' <summary>
''' One Platinum Pro (house 1, type 20, sub type 4 in its version: virtual type 1104) on the controller
''' stand-in (stubs/ControllerSimulator, one folder a unit, one file a command) over a socat
''' pseudo-terminal pair, scanned by RNBLEngine's engine as its host starts it. Its folder and pty names are
''' its own, so that it does not meet the engine tests' farm.
''' </summary>
Public Class Farm
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "platinum_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Engine As clsRNBLEngine
    Private ReadOnly m_ready As New ManualResetEvent(False)
    Private m_socat, m_simulator As Process

    ' Passwords (18):
    ' owner 1111, user 1 1234, the others none; the security user (266) it logs in as. House dimensions
    ' (67): three lengths and the area, Singles. The time (93): minutes since midnight, a Single (14:35),
    ' and the tables read with it: the date (92: day, month, year - 2000, day of week), growth day 42 (11),
    ' flock number (13) and new-flock flag (94). The menus' signatures (267), read before the web cache. The
    ' foggers' humidity band (158), a Single. The active
    ' alarms (7): alarm 12 on day 5 at 14:05, then an empty slot. The daily history property (339):
    ' database and table signatures, then the last record index, 3; the humidity history (84) holds
    ' records 1 to 3 (growth day, index, average, minimum, maximum in tenths of a percent).
    ' The device groups (records of group ID, most devices and device type): outputs (33) radiant
    ' high 3 (2 relays), tunnel fans 5 (2 relays), curtain open 11 and close 12 (1 relay each), light
    ' dimmer 50 (1 analog output); inputs (35) temperature 53 (2 analog inputs), potentiometer 62 (1)
    ' and silo 17 (4 scales). The system configuration (14) names the relay card and an analog input
    ' card of 16 channels from channel 32 in slot 3.
    ' The IO map (28, 23-byte records): group 3's device numbered 1 (a relay) on channel 5 of the
    ' relay card in slot 2; temperature sensors 1 and 2 on channels 32 and 33 of the analog input
    ' card.
    ' The tables the controller holds (command, bytes); a table's length is its command size, and the
    ' engine moves a small table as one 16-byte block.
    Public Shared Function Tables() As Dictionary(Of Integer, Byte())
        Return New Dictionary(Of Integer, Byte()) From {
            {4, New Byte() {0, &H50, &H8F, &H5D, 1, &H50, &H8F, &H5D, 2, &H50, &H8F, &H5D, 3, &H50, &H8F, &H5D}},
            {14, New Byte() {0, 0, 0, 0, CARD_KIND.RELAY_CARD, 1, 0, 2, 32, 0, 0, 32, 0, 0, 0, CARD_KIND.ANALOG_IN_CARD, 1, 0, 3, 16, 0, 0}.Concat(New Byte(1001) {}).ToArray()},
            {33, Groups({3, 2, OutputDeviceTypeIs.IS_RELAY}, {5, 2, OutputDeviceTypeIs.IS_RELAY}, {11, 1, OutputDeviceTypeIs.IS_RELAY}, {12, 1, OutputDeviceTypeIs.IS_RELAY}, {50, 1, OutputDeviceTypeIs.IS_ANALOG_OUT})},
            {35, Groups({53, 2, InputDeviceTypeIs.IS_ANALOG_IN}, {62, 1, InputDeviceTypeIs.IS_ANALOG_IN}, {17, 4, InputDeviceTypeIs.IS_SCALE})}, {144, New Byte(1023) {}}, {43, New Byte(1023) {}},
            {261, New Byte(47) {}.Concat(BitConverter.GetBytes(CShort(42))).Concat(New Byte(973) {}).ToArray()}, {267, New Byte(1023) {}},
            {18, New Byte() {&H57, 4, &HD2, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0}}, {266, New Byte(15) {}},
            {3, New Byte(15) {}},
            {67, {100.0F, 80.0F, 12.0F, 0.0F}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()},
            {158, BitConverter.GetBytes(2.5F).Concat(New Byte(11) {}).ToArray()},
            {28, Device(New DeviceID With {.GroupID = 3, .DeviceNumber = 1, .IOType = DeviceIOType.Relay}, 5, 2, CARD_KIND.RELAY_CARD).Concat(
                 Device(New DeviceID With {.GroupID = 53, .IOType = DeviceIOType.AnalogInput}, 32, 3, CARD_KIND.ANALOG_IN_CARD)).Concat(
                 Device(New DeviceID With {.GroupID = 53, .DeviceNumber = 1, .IOType = DeviceIOType.AnalogInput}, 33, 3, CARD_KIND.ANALOG_IN_CARD)).ToArray()},
            {93, BitConverter.GetBytes(CSng(14 * 60 + 35)).Concat(New Byte(11) {}).ToArray()}, {92, New Byte() {15, 12, 26, 2}.Concat(New Byte(11) {}).ToArray()}, {11, New Byte() {42, 0}.Concat(New Byte(13) {}).ToArray()}, {13, New Byte(15) {}}, {94, New Byte(15) {}},
            {7, New Short() {12, 1, 5, (14 << 11) Or (5 << 5), 0, 0, 0, 0}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()},
            {339, New Integer() {&H5D8F5000, &H5D8F5100, 3}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()},
            {84, Enumerable.Range(1, 3).SelectMany(Function(n) New Short() {CShort(n), CShort(n), CShort(500 + 10 * n), CShort(400), CShort(600)}).SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()}}
    End Function

    ' A group definitions table: 5-byte records, then empty ones up to 1 KB.
    Protected Shared Function Groups(ParamArray records()() As Integer) As Byte()
        Return records.SelectMany(Function(r) BitConverter.GetBytes(CShort(r(0))).Concat(BitConverter.GetBytes(CShort(r(1)))).Concat({CByte(r(2))})).Concat(New Byte(1023 - 5 * records.Length) {}).ToArray()
    End Function

    ' An IO map record: the device, its channel and card slot, card and box 0, then the relay card
    ' type, normally-closed flag, card kind and the analog output's volts, all 0 but the kind.
    Protected Shared Function Device(id As DeviceID, channel As Short, slot As Short, kind As CARD_KIND) As Byte()
        Return BitConverter.GetBytes(id.v).Concat(New Short() {channel, slot, 0, 0}.SelectMany(Function(v) BitConverter.GetBytes(v))).Concat(New Byte() {0, 0, kind}).Concat(New Byte(7) {}).ToArray()
    End Function

    Public ReadOnly Property Unit As String
        Get
            Return Path.Combine(Folder, "farm", "1")
        End Get
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ' A farm whose controller holds the given tables besides (or instead of) the common ones.
    Protected Sub New(tables As Dictionary(Of Integer, Byte()))
        Directory.CreateDirectory(Unit)
        File.WriteAllText(Path.Combine(Unit, "unit.txt"), "20 0 0 5")
        ' Version (command 1): UInt16 sub type << 8 | memory version (4, 11), UInt32 major << 16 | minor << 8 | revision (8.1.0).
        File.WriteAllBytes(Path.Combine(Unit, "1.bin"), BitConverter.GetBytes(CUShort(4 << 8 Or 11)).Concat(BitConverter.GetBytes(CUInt(8 << 16 Or 1 << 8))).ToArray())
        For Each t In Farm.Tables().Concat(If(tables, New Dictionary(Of Integer, Byte())))
            File.WriteAllBytes(Path.Combine(Unit, t.Key & ".bin"), t.Value)
        Next
        Try
            Dim host As String = Path.Combine(Folder, "ttyPlatinumHost"), device As String = Path.Combine(Folder, "ttyPlatinum")
            m_socat = Process.Start(New ProcessStartInfo("socat", $"pty,raw,echo=0,link={host} pty,raw,echo=0,link={device}") With {.UseShellExecute = False})
            For i = 1 To 100
                If File.Exists(host) AndAlso File.Exists(device) Then Exit For
                Thread.Sleep(50)
            Next
            Dim simulator As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ControllerSimulator.exe")
            m_simulator = Process.Start(New ProcessStartInfo("mono", $"""{simulator}"" ""{device}"" ""{Path.Combine(Folder, "farm")}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim started As New ManualResetEvent(False)
            AddHandler m_simulator.OutputDataReceived, Sub(s, e) started.Set()
            m_simulator.BeginOutputReadLine()
            started.WaitOne(10000)

            Dim gui As New GUIConfig With {.FarmName = "Farm", .WorkingFolder = Path.Combine(Folder, "work"), .COM_PORT = host, .Baudrate = 9600,
                .MaxSiteControllers = 1, .CommunicationType = eCommType.SerialPort, .AppSettingsDictionary = New Dictionary(Of String, String),
                .GlobalFolderAvailbleForWritingFiles = Path.Combine(Folder, "global")}
            Engine = New clsRNBLEngine(eInterfaceConfiguration.Unique, gui, New List(Of Integer) From {1})
            AddHandler Engine.OnSiteControllersReady, Sub(s, d) m_ready.Set()
            Engine.InitializeFarm(New List(Of Integer) From {1})
            If Not m_ready.WaitOne(60000) Then Throw New TimeoutException("The engine did not get ready.")
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Public Function Table(command As Integer) As Byte()
        Return File.ReadAllBytes(Path.Combine(Unit, command & ".bin"))
    End Function

    ' GetTable by menu id, as the web site calls it; Nothing when no answer came.
    Public Function GetTable(menu As Integer, ByRef result As eRNBLResult) As DataSet
        Dim data As DataSet = Nothing, got As eRNBLResult = eRNBLResult.API_NULL_RESULT
        Dim done As New ManualResetEvent(False)
        Engine.GetTable(New GetTableCallArguments(Guid.NewGuid().ToString(), "test", 1, 0, menu, 1,
            Sub(res, h, r, m, id, ds)
                got = res
                data = ds
                done.Set()
            End Sub, True))
        Assert.True(done.WaitOne(60000), "no GetTable callback for " & menu)
        result = got
        Return data
    End Function

    ' GetTable by menu id, which must answer with success.
    Public Function Read(menu As Integer) As DataSet
        Dim result As eRNBLResult
        Dim data As DataSet = GetTable(menu, result)
        Assert.Equal(eRNBLResult.API_SUCCESS, result)
        Return data
    End Function

    ' A column of the data rows, as text.
    Public Shared Function Values(data As DataSet, column As Integer) As String()
        Return data.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r(column).ToString).ToArray()
    End Function

    ' The table the controller holds for a command, from its next request on.
    Public Sub Write(command As Integer, data As Byte())
        File.WriteAllBytes(Path.Combine(Unit, command & ".bin"), data)
    End Sub

    Public Function Save(menu As Integer, data As DataSet) As eRNBLResult
        Dim saved As eRNBLResult = eRNBLResult.API_NULL_RESULT
        Dim done As New ManualResetEvent(False)
        Engine.Save(New SaveCallArguments(Guid.NewGuid().ToString(), "test", 1, 0, menu, data, 1,
            Sub(res, h, r, m, id)
                saved = res
                done.Set()
            End Sub))
        Assert.True(done.WaitOne(60000), "no Save callback for " & menu)
        Return saved
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Shut down and disposed as the gateway (DalraZoCore) does.
            Engine?.Shutdown()
            Engine?.Dispose()
        Catch
        End Try
        For Each p In {m_simulator, m_socat}
            If p IsNot Nothing AndAlso Not p.HasExited Then
                Try
                    p.Kill()
                Catch ex As ComponentModel.Win32Exception ' it ended by itself meanwhile
                Catch ex As InvalidOperationException
                End Try
                p.WaitForExit()
            End If
        Next
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
