''' <summary>
''' Carries the outcome of a scan or update for one house number: its update type, result and
''' message. These are set together by the four-argument constructor or field by field.
''' </summary>
Public Class HouseScan
    Public intHouseNumber As Integer
    Public eScanUpdateType As eScanUpdateType
    Public eScanUpdateResult As eScanUpdateResult
    Public strScanUpdateMessage As String

    Public Sub New()
    End Sub

    Public Sub New(intHouseNumber As Integer, eScanUpdateType As eScanUpdateType, eScanUpdateResult As eScanUpdateResult, strScanUpdateMessage As String)
        Me.intHouseNumber = intHouseNumber
        Me.eScanUpdateType = eScanUpdateType
        Me.eScanUpdateResult = eScanUpdateResult
        Me.strScanUpdateMessage = strScanUpdateMessage
    End Sub
End Class
