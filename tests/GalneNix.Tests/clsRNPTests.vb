''' <summary>
''' clsRNP's jobs against the controller stand-in on a socat pseudo-terminal pair.
''' </summary>
Public Class clsRNPTests
    Implements IClassFixture(Of ControllerLine)

    Private ReadOnly m_line As ControllerLine
    Private ReadOnly m_rnp As clsRNP
    Private ReadOnly m_serial As SerialLine
    Private ReadOnly m_errors As New List(Of ProtocolErrorObject)

    Public Sub New(line As ControllerLine)
        m_line = line
        ' 128-byte blocks, 200 ms transporter delay, logs in the test folder.
        m_serial = New SerialLine(line.Port)
        m_rnp = New clsRNP(128, m_serial, 200, "Serial", line.Port.PortName, 9600, line.Folder, True)
        AddHandler m_rnp.RNPError, Sub(e) m_errors.Add(DirectCast(e, ProtocolErrorObject))
    End Sub

    <Fact>
    Public Sub Ping_ReturnsUnitTypeEndianAndProtocol()
        Dim rnpVersion, unitType, subType As Byte
        Dim bigEndian As Boolean
        Assert.True(m_rnp.Ping(2, rnpVersion, unitType, bigEndian, subType))
        Assert.Equal(CByte(40), unitType)
        Assert.True(bigEndian)
        Assert.Equal(CByte(6), rnpVersion)
    End Sub

    <Fact>
    Public Sub ReadMessage_ReadsATableLongerThanABlock()
        Dim buffer(300) As Byte
        Assert.True(m_rnp.ReadMessage(buffer, 1, 5, 300, 0, 1))
        Assert.Equal(ControllerLine.Command5, buffer.Take(300).ToArray())
        Assert.Empty(m_errors)
    End Sub

    <Fact>
    Public Sub ReadMessage_FailsWhenTheBufferCannotTakeTheTable()
        Dim buffer(9) As Byte
        Assert.False(m_rnp.ReadMessage(buffer, 1, 5, 20, 0, 1))
    End Sub

    <Fact>
    Public Sub ReadMessage_AtAnOffsetBelowItsSizeKeepsBothBlocksInOrder()
        ' A history read of 20 bytes at 10 comes in two blocks (10 at 10, then 10 at 20).
        Dim buffer(20) As Byte
        Assert.True(m_rnp.ReadMessage(buffer, 1, 5, 20, 10, 1))
        Assert.Equal(ControllerLine.Command5.Skip(10).Take(20).ToArray(), buffer.Take(20).ToArray())
    End Sub

    <Fact>
    Public Sub TransmitMessage_IsKeptAndReadBack()
        Dim data As Byte() = Enumerable.Range(0, 200).Select(Function(i) CByte(255 - i)).ToArray()
        Assert.True(m_rnp.TransmitMessage(data, 1, 6, 200, 0, 1, True, 0))
        Dim buffer(200) As Byte
        Assert.True(m_rnp.ReadMessage(buffer, 1, 6, 200, 0, 1))
        Assert.Equal(data, buffer.Take(200).ToArray())
        Assert.Empty(m_errors)
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(m_line.FarmFolder, "1", "6.bin")))
    End Sub

    <Fact>
    Public Sub TransmitMessage_SendsABlockAgainWhenItsAcknowledgementIsSpoilt()
        ' A write's second answer acknowledges its block.
        m_serial.SpoilReceive = 2
        Dim data As Byte() = Enumerable.Range(1, 20).Select(Function(i) CByte(i)).ToArray()
        Assert.True(m_rnp.TransmitMessage(data, 1, 6, 20, 0, 1, True, 0))
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(m_line.FarmFolder, "1", "6.bin")).Take(20).ToArray())
    End Sub

    <Fact>
    Public Sub ReadMessage_SendsACallersRequestAgainWhenItIsLost()
        Dim buffer(20) As Byte
        Assert.True(m_rnp.ReadMessage(buffer, 1, 5, 20, 0, 1))
        Dim request As Byte() = m_serial.Sent(0)

        m_serial.DropSends = 1
        Dim answer As Byte() = Nothing
        Assert.True(m_rnp.ReadMessage(request, answer, 20))
        Assert.Equal(ControllerLine.Command5.Take(20).ToArray(), answer.Take(20).ToArray())
    End Sub

    <Fact>
    Public Sub GetCommandSize_ReturnsTheTableSize()
        Dim buffer(4) As Byte
        Assert.True(m_rnp.GetCommandSize(buffer, 1, 5, 4, 1))
        Assert.Equal(300, BitConverter.ToInt32(buffer, 0))
    End Sub

    <Fact>
    Public Sub ReadDBMessage_ReadsTheRecordAtTheIndex()
        Dim buffer(16) As Byte
        Assert.True(m_rnp.ReadDBMessage(buffer, 1, 9, 16, 2, 1))
        Assert.Equal(ControllerLine.Command9.Skip(32).Take(16).ToArray(), buffer.Take(16).ToArray())
    End Sub

    <Fact>
    Public Sub ReadCommunicator_ReadsTheCommunicatorsTable()
        Dim buffer(20) As Byte
        Assert.True(m_rnp.ReadCommunicator(buffer, 0, 0, 3, 20, 0, 1, 0))
        Assert.Equal(ControllerLine.Command9.Take(20).ToArray(), buffer.Take(20).ToArray())
    End Sub

    <Fact>
    Public Sub AbortProtoclProcess_StopsReadsUntilResumed()
        Dim buffer(300) As Byte
        m_rnp.AbortProtoclProcess()
        Assert.False(m_rnp.ReadMessage(buffer, 1, 5, 300, 0, 1))
        Assert.Equal(CByte(0), buffer(0))
        m_rnp.ResumeProtoclProcess()
        Assert.True(m_rnp.ReadMessage(buffer, 1, 5, 300, 0, 1))
    End Sub

    <Fact>
    Public Sub ReadMessage_NackEndsAtOnceWithTheCode()
        Dim buffer(10) As Byte
        Assert.False(m_rnp.ReadMessage(buffer, 1, 77, 10, 0, 1))
        Assert.Equal(CByte(&H74), m_rnp.RequestStatus)
        Dim nack As ProtocolErrorObject = Assert.Single(m_errors)
        Assert.Equal(&H74, nack.ErrorCode)
        Assert.Equal("CommNack.NackAdd", nack.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Ping_AbsentUnitTimesOutAfterThreeAttempts()
        Dim rnpVersion, unitType As Byte
        Dim bigEndian As Boolean
        Assert.False(m_rnp.Ping(9, rnpVersion, unitType, bigEndian))
        Assert.Equal(3, m_errors.Where(Function(e) e.ErrorCode = -999).Count())
    End Sub
End Class
